Public Class UsbConnectionTests

    <Fact>
    Public Sub BoardFileRunsTheCableStateAndTheIconOfTheShownWindow()
        ' The window on screen is the one that USB reaches as StartingForm, so it gets the icon.
        PlugBoard("mode wifi")
        Assert.NotNull(OnForm(Function() Form().PictureBoxUSBIcon.Image))

        UnplugBoard()
        Assert.Null(OnForm(Function() Form().PictureBoxUSBIcon.Image))
        PlugBoard("mode wifi")
        Assert.True(New SIMACO.ApplicationState().USBCableConnected)
    End Sub
End Class
