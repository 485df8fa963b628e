Imports System.Text.RegularExpressions

Public Class WiFiConfigTests
    ''' <summary>
    ''' The last line of each successful configuration; the waits also accept a failure line, so a
    ''' failing run ends the wait early.
    ''' </summary>
    Private Const Done As String = "WiFi connection configured successfully."

    ''' <summary>
    ''' The order is program, find access point, station, access point.
    ''' </summary>
    Private Function ButtonsEnabled() As Boolean()
        Return OnForm(Function() New Boolean() {Form().ButtonProgramFirmware.Enabled, Form().ButtonFindAP.Enabled,
                                                Form().ButtonConfigureStationWifi.Enabled, Form().ButtonConfigureAPWifi.Enabled})
    End Function

    <Fact>
    Public Sub SearchListsTheNetworksWithTimedInfoLines()
        ' A "+" in a name cuts its reply line, so that name is left out and the search goes on.
        PlugBoard("mode wifi", "network Net1 secret123", "network Net+2 pass", "network Home pass4567")
        ' The handler returns at once on the form's thread; all four buttons being disabled just
        ' after it shows that the search runs on after the handler has returned.
        OnForm(Sub() Form().ButtonFindAP_Click(Nothing, EventArgs.Empty))
        Assert.Equal({False, False, False, False}, ButtonsEnabled())
        WaitFor(Function() InfoText().Contains("access points found."))

        ' "Net+2" is missing, and the other names keep the order of the board lines.
        Assert.Equal({"Net1", "Home"}, OnForm(Function() Form().ListBoxSelectAP.Items.Cast(Of String)().ToArray()))
        ' WriteInfoText ends each line with CRLF, so splitting on it gives the lines in order.
        Dim Lines As String() = InfoText().Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Matches("^-+$", Lines(0))
        Assert.Matches("^\d\d:\d\d:\d\d  Default mode was set as station\.$", Lines(1))
        Assert.Matches("^\d\d:\d\d:\d\d  2 access points found\.$", Lines(3))
        WaitFor(Function() ButtonsEnabled().All(Function(Enabled) Enabled))

        OnForm(Sub() Form().ListBoxSelectAP.SelectedIndex = 1)
        ' Selecting the second entry fills the station name field with "Home".
        Assert.Equal("Home", OnForm(Function() Form().TextBoxStationName.Text))
    End Sub

    <Fact>
    Public Sub StationSetupJoinsTheNetworkAndStoresItsAddress()
        ' The network name holds a comma and the password a quote and a backslash, so the escaping
        ' can be checked in the log.
        PlugBoard("mode wifi", "network Net1 secret123", "network My,Net pa""ss\word", "station_ip 192.168.1.77")
        OnForm(Sub()
                   Form().TextBoxStationName.Text = "My,Net"
                   Form().TextBoxStationPassword.Text = "pa""ss\word"
                   Form().ButtonConfigureStationWifi_Click(Nothing, EventArgs.Empty)
               End Sub)
        ' The station setup gets 60 s, twice the default wait.
        WaitFor(Function() InfoText().Contains(Done) Or InfoText().Contains("Failed"), 60)

        Assert.Contains("Successfully connected to the access point My,Net.", InfoText())
        Assert.Contains("WiFi module IP (station) address was found: 192.168.1.77 .", InfoText())
        Assert.Contains(Done, InfoText())
        ' Each comma, quote and backslash is sent with a backslash before it; the address is then
        ' read with CIPSTA_CUR and stored with CIPSTA_DEF, on consecutive lines of the log.
        Assert.Contains("AT+CWJAP_DEF=""My\,Net"",""pa\""ss\\word""" & vbLf & "AT+CIPSTA_CUR?" & vbLf & "AT+CIPSTA_DEF=""192.168.1.77""", BoardLog())
    End Sub

    <Fact>
    Public Sub AccessPointSetupSendsEscapedNameChannelAndEncryption()
        PlugBoard("mode wifi")
        OnForm(Sub()
                   Form().TextBoxAPName.Text = "My""AP"
                   Form().TextBoxAPPassword.Text = "longenough"
                   Form().NumericUpDownWiFiChannel.Value = 6
                   ' Channel 6 and encryption index 2 are expected as ",6,3" in the command, so
                   ' index 2 is sent as 3.
                   Form().ComboBoxWiFiEncryption.SelectedIndex = 2
                   Form().ButtonConfigureAPWifi_Click(Nothing, EventArgs.Empty)
               End Sub)
        WaitFor(Function() InfoText().Contains(Done) Or InfoText().Contains("Failed"))

        Assert.Contains("AT+CWSAP_DEF=""My\""AP"",""longenough"",6,3", BoardLog())
        Assert.Contains(Done, InfoText())
    End Sub

    <Fact>
    Public Sub SequenceEndsInItsFailureLineWhenTheBoardIsInBootloaderMode()
        ' In bootloader mode the search must end with its failure line, the buttons must come
        ' back, and the list must stay empty.
        PlugBoard("mode bootloader")
        OnForm(Sub() Form().ButtonFindAP_Click(Nothing, EventArgs.Empty))
        WaitFor(Function() InfoText().Contains("Command to search for access points failed."))
        WaitFor(Function() ButtonsEnabled().All(Function(Enabled) Enabled))
        Assert.Empty(OnForm(Function() Form().ListBoxSelectAP.Items))
    End Sub
End Class
