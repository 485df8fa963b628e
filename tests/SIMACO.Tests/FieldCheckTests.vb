Imports System.Reflection

''' <summary>
''' Each check shows its message box and sends nothing to the board.
''' </summary>
Public Class FieldCheckTests

    ''' <summary>
    ''' Runs the handler on the form's thread and closes the message box that it shows, returning the box's text.
    ''' </summary>
    Private Shared Function ShownMessage(ByVal Handler As Action) As String
        ' BeginInvoke rather than Invoke, because the handler stays inside MessageBox.Show until
        ' the box closes; the test thread looks for the box from outside while the handler waits.
        Form().BeginInvoke(Handler)
        Dim Box As Form = Nothing
        WaitFor(Function()
                    ' The box is taken to be the first open form other than the main window, so no
                    ' other window may be open while the handler runs.
                    Box = OnForm(Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot Form()))
                    Return Box IsNot Nothing
                End Function)
        ' The text comes from the box form's non-public field "msgbox_text" through reflection; if
        ' that type has no such field, GetField returns Nothing and this line throws.
        ShownMessage = Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box)
        OnForm(Sub() Box.Close())
        ' Waits until only the main form is left, so the next call cannot find the box that is
        ' still closing.
        WaitFor(Function() OnForm(Function() Application.OpenForms.Count = 1))
    End Function

    Private Shared Sub SetFields(ByVal StationName As String, ByVal StationPassword As String, ByVal APName As String, ByVal APPassword As String)
        OnForm(Sub()
                   Form().TextBoxStationName.Text = StationName
                   Form().TextBoxStationPassword.Text = StationPassword
                   Form().TextBoxAPName.Text = APName
                   Form().TextBoxAPPassword.Text = APPassword
               End Sub)
    End Sub

    <Fact>
    Public Sub EmptyOrTooLongFieldsShowTheirMessageAndSendNothing()
        ' The board must be plugged in, or each handler would stop at its cable check before
        ' reaching the field checks.
        PlugBoard("mode wifi")
        Dim Station As Action = Sub() Form().ButtonConfigureStationWifi_Click(Nothing, EventArgs.Empty)
        Dim AccessPoint As Action = Sub() Form().ButtonConfigureAPWifi_Click(Nothing, EventArgs.Empty)

        ' Empty station and access point names, with passwords long enough that only the name
        ' check can refuse.
        SetFields("", "secret123", "", "longenough")
        Assert.Equal("Select or enter the access point name.", ShownMessage(Station))
        Assert.Equal("Enter the SimACo name.", ShownMessage(AccessPoint))
        ' "short" has 5 characters, under the 8 that the access point password needs.
        SetFields("Net1", "", "SimACo", "short")
        Assert.Equal("Enter the access point password.", ShownMessage(Station))
        Assert.Equal("SimACo password must have at least 8 characters.", ShownMessage(AccessPoint))
        ' Worked numbers: "Net1" (4) plus 37 characters makes 41, and "SimACo" (6) plus 35 makes
        ' 41, each one over the 40-character limit.
        SetFields("Net1", New String("p"c, 37), "SimACo", New String("p"c, 35))
        Assert.StartsWith("Access point name and password together", ShownMessage(Station))
        Assert.StartsWith("SimACo name and password together", ShownMessage(AccessPoint))
        ' Clearing the flag makes programming stop at the load check, even though the board is
        ' plugged in.
        OnForm(Sub() Form().HexFileLoaded = False)
        Assert.Equal("Load a hex file before programming the firmware.", ShownMessage(Sub() Form().ButtonProgramFirmware_Click(Nothing, EventArgs.Empty)))
        ' An empty board log shows that none of the refused actions sent anything to the board.
        Assert.Equal("", BoardLog())
    End Sub

    <Fact>
    Public Sub ButtonsAskForTheCableWhenTheBoardIsUnplugged()
        PlugBoard("mode wifi")
        ' Plugged in first and then unplugged, so the cable check is what refuses each button.
        UnplugBoard()
        Assert.Contains("before programming", ShownMessage(Sub() Form().ButtonProgramFirmware_Click(Nothing, EventArgs.Empty)))
        Assert.Contains("before configuring WiFi", ShownMessage(Sub() Form().ButtonFindAP_Click(Nothing, EventArgs.Empty)))
        Assert.Contains("before configuring WiFi", ShownMessage(Sub() Form().ButtonConfigureStationWifi_Click(Nothing, EventArgs.Empty)))
        Assert.Contains("before configuring WiFi", ShownMessage(Sub() Form().ButtonConfigureAPWifi_Click(Nothing, EventArgs.Empty)))
    End Sub
End Class
