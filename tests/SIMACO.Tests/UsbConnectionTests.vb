Public Class UsbConnectionTests

    <Fact>
    Public Sub BoardFileRunsTheCableStateAndTheIconOfTheShownWindow()
        PlugBoard("mode wifi")
        Assert.NotNull(OnForm(Function() Form().PictureBoxUSBIcon.Image))
        ' The window on screen is the one that USB and WiFiConfig reach as StartingForm.
        Assert.Same(Form(), Application.OpenForms("StartingForm"))

        UnplugBoard()
        Assert.Null(OnForm(Function() Form().PictureBoxUSBIcon.Image))
        PlugBoard("mode wifi")
        Assert.True(New SIMACO.ApplicationState().USBCableConnected)
    End Sub
End Class
