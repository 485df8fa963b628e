Imports System.IO
Imports System.ComponentModel
''' <summary>
''' Runs one AT command sequence on a background worker, chosen by WiFiConfigState: 1 searches for
''' access points, 2 joins a router as station, 3 sets the device up as an access point.
''' </summary>
Public Class WiFiConfig
    Public WithEvents WiFiConfigWorker As New BackgroundWorker
    Public CopyWifiName As String
    Public CopyWifiPassword As String
    Public CopyWiFiChannel As Decimal
    Public CopyWiFiEncryption As Integer

    Private MyApplicationState As ApplicationState = New ApplicationState

    ''' <summary>
    ''' Bound 50 gives 51 slots; a reply with more pieces raises the bound. A slot's index is the
    ''' position of the piece in the split reply, so found names can have empty slots between them.
    ''' </summary>
    Private RoutersList(50) As String

    ''' <summary>
    ''' 0 is idle. It is set back to 0 only when a sequence completes; an early Exit Sub leaves it
    ''' unchanged.
    ''' </summary>
    Public WiFiConfigState As Integer = 0

    Private CurrentAPSimACoIp As String
    Private CurrentStationSimACoIp As String

    ''' <summary>
    ''' Handlers are attached here and no Handles clauses are used, so each event is handled once.
    ''' </summary>
    Public Sub New()
        WiFiConfigWorker.WorkerReportsProgress = True
        WiFiConfigWorker.WorkerSupportsCancellation = True
        AddHandler WiFiConfigWorker.DoWork, AddressOf WiFiConfigWorker_DoWork
        AddHandler WiFiConfigWorker.ProgressChanged, AddressOf WiFiConfigWorker_ProgressChanged
        AddHandler WiFiConfigWorker.RunWorkerCompleted, AddressOf WiFiConfigWorker_RunWorkerCompleted
    End Sub

    '
    'Escape the characters that have a special meaning inside a quoted AT command parameter
    Private Shared Function EscapeAtValue(ByVal Value As String) As String
        If Value Is Nothing Then
            Return Value
        End If
        ' Backslash is escaped first so the backslashes added for quotes and commas are not
        ' doubled. Example: a"b,c becomes a\"b\,c.
        Return Value.Replace("\", "\\").Replace("""", "\""").Replace(",", "\,")
    End Function

    '
    'Background thread operation. All the commands for AP searching or system configuration as station or access point are placed here. 
    'These commands take some time and must be moved into the separae thread so GUI doesn't lock until the end of operation.  
    Public Sub WiFiConfigWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        ' This runs off the UI thread, so it must not touch form controls and reports progress
        ' codes instead. Every step sends a command, waits a fixed time, then looks for OK
        ' anywhere in what arrived since that command was sent.
        Dim ResponseFromWifi As String
        Dim ResponseLine As String
        Dim CurrentAPs() As String

        Dim ParseIndex As Integer
        ' Splitting on "+" gives one piece per +CWLAP line; the echoed command and the trailing OK
        ' become pieces too and are skipped below for lacking CWLAP:(.
        Dim CurrentAPSeparator() As String = {"+"}
        Dim ResponseStringReader As StringReader
        Dim LineCounter As UInt16
        Dim Index As Integer

        '
        'Some info to UI
        WiFiConfigWorker.ReportProgress(0)

        '
        'If in router search mode
        If WiFiConfigState = 1 Then
            ResponseFromWifi = ""

            '
            'Clear the list of routers
            For Index = 0 To RoutersList.Length - 1
                ' Empty slots are skipped when the list is shown, so names from an earlier search
                ' must not survive.
                RoutersList(Index) = ""
            Next Index

            '
            'First, set current mode to station
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CWMODE_DEF=1" + vbCrLf)
            ' There is no retry; whatever has arrived after one second is taken as the reply.
            Threading.Thread.Sleep(1000)
            ResponseFromWifi = USB.DataFromUSBWiFiConfig
            If ResponseFromWifi.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(13)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(10)
            End If

            ' The scan is given five seconds before its reply is parsed.
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CWLAP" + vbCrLf)
            WiFiConfigWorker.ReportProgress(11)
            '
            'Delay for 5 seconds
            Threading.Thread.Sleep(5000)

            '
            'Then take the data out of the receive buffer
            ResponseFromWifi = USB.DataFromUSBWiFiConfig
            CurrentAPs = ResponseFromWifi.Split(CurrentAPSeparator, StringSplitOptions.RemoveEmptyEntries)
            ReDim Preserve RoutersList(Math.Max(50, CurrentAPs.Length - 1))

            '
            'For every entry from the CurrentAPs get access point name
            For Index = 0 To CurrentAPs.Length - 1
                '
                'Trim CRLF from AP name
                CurrentAPs(Index) = CurrentAPs(Index).Replace(vbCrLf, "")
                '
                'Get the first AP name. It has +CWLAP:(1, "SimAco below, and we only want SimAco
                ParseIndex = CurrentAPs(Index).IndexOf("CWLAP:(")
                If ParseIndex >= 0 Then
                    '
                    'Trim up to the +CWLAP:( 
                    CurrentAPs(Index) = Microsoft.VisualBasic.Right(CurrentAPs(Index), Microsoft.VisualBasic.Len(CurrentAPs(Index)) - ParseIndex)
                    ' The piece now starts with CWLAP:(; dropping 10 characters also removes a
                    ' one-digit encryption field, its comma and the quote. Example:
                    ' CWLAP:(3,"Net1",-60 becomes Net1",-60, then is cut at the quote to Net1.
                    CurrentAPs(Index) = Microsoft.VisualBasic.Right(CurrentAPs(Index), Math.Max(Microsoft.VisualBasic.Len(CurrentAPs(Index)) - 10, 0))
                    ParseIndex = CurrentAPs(Index).IndexOf("""")
                    ' A name containing a quote is cut at that quote. A piece with no closing quote (a
                    ' partly received line, or a name cut at a "+") gives no name.
                    CurrentAPs(Index) = Microsoft.VisualBasic.Left(CurrentAPs(Index), Math.Max(ParseIndex, 0))
                    RoutersList(Index) = CurrentAPs(Index)
                End If
            Next Index

            '
            'If OK was not received at the end of list, search for access points failed
            If ResponseFromWifi.IndexOf("OK") = -1 Then
                ' The search counts as failed if OK never arrived, even when names were parsed;
                ' the list is then not shown.
                WiFiConfigWorker.ReportProgress(13)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(12)
            End If
            '
            'If in configure Station mode, enables DHCP so router gives automatically an ip address to SimAco, change it to
            'non-volatile memory, so IP is the same after SimAco reboot, between other states
        ElseIf WiFiConfigState = 2 Then
            ' Order: mode 3, DHCP, mode 1, join, read IP, store IP, multiple connections, TCP
            ' server, echo off. Any failed step ends the sequence.
            ResponseFromWifi = ""
            ResponseLine = ""

            '
            'Set as AP + Station
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CWMODE_DEF=3" + vbCrLf)
            Threading.Thread.Sleep(1000)
            ResponseFromWifi = USB.DataFromUSBWiFiConfig
            If ResponseFromWifi.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(20)
            End If

            '
            'Enable DHCP
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CWDHCP_DEF=2,1" + vbCrLf)
            ' DHCP is set while both station and access point are enabled; the mode then goes back
            ' to station alone.
            Threading.Thread.Sleep(1000)
            ResponseFromWifi = USB.DataFromUSBWiFiConfig
            If ResponseFromWifi.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(21)
            End If

            '
            'Set as Station
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CWMODE_DEF=1" + vbCrLf)
            Threading.Thread.Sleep(1000)
            ResponseFromWifi = USB.DataFromUSBWiFiConfig
            If ResponseFromWifi.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(22)
            End If

            '
            'Connect to access point, use default settings for connection timeout
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CWJAP_DEF=""" + EscapeAtValue(CopyWifiName) + """,""" + EscapeAtValue(CopyWifiPassword) + """" + vbCrLf)
            '
            'Test for one minute if OK appeared
            For Index = 0 To 60
                ' Polls once a second for 61 iterations and leaves at the first OK, so joining may
                ' take about a minute.
                Threading.Thread.Sleep(1000)
                ResponseFromWifi = USB.DataFromUSBWiFiConfig
                If ResponseFromWifi.IndexOf("OK") <> -1 Then
                    Exit For
                End If
            Next

            If ResponseFromWifi.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(23)
                ' A failed join shows both its own message and the general failure message.
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(24)
            End If

            '
            'Get current ip address
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CIPSTA_CUR?" + vbCrLf)
            Threading.Thread.Sleep(1000)
            ResponseFromWifi = USB.DataFromUSBWiFiConfig
            If ResponseFromWifi.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            End If
            '
            'Parse this message to find its ip address
            ResponseStringReader = New StringReader(ResponseFromWifi)
            ' At most six lines are read. ReadLine returns Nothing at the end, and Nothing <> ""
            ' is False in VB, so lines past the end are skipped without error.
            For LineCounter = 0 To 5
                ResponseLine = ResponseStringReader.ReadLine()
                If (ResponseLine <> "") Then
                    If (ResponseLine.IndexOf("+CIPSTA_CUR:ip:") >= 0) Then
                        ResponseLine = Microsoft.VisualBasic.Right(ResponseLine, Microsoft.VisualBasic.Len(ResponseLine) - 16)
                        ResponseLine = Microsoft.VisualBasic.Left(ResponseLine, Microsoft.VisualBasic.Len(ResponseLine) - 1)
                        ' If no line matches, the address from an earlier run, or Nothing, is kept
                        ' and stored below.
                        CurrentStationSimACoIp = ResponseLine
                        Exit For
                    End If
                End If
            Next LineCounter

            WiFiConfigWorker.ReportProgress(25)

            '
            'Set current ip as default for future boots (set ip in non volatile memory)
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CIPSTA_DEF=""" + CurrentStationSimACoIp + """" + vbCrLf)
            Threading.Thread.Sleep(1000)
            ResponseFromWifi = USB.DataFromUSBWiFiConfig
            If ResponseFromWifi.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(26)
            End If

            '
            'Enable multiple connections
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CIPMUX=1" + vbCrLf)
            Threading.Thread.Sleep(1000)
            ResponseFromWifi = USB.DataFromUSBWiFiConfig
            If ResponseFromWifi.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(27)
            End If

            '
            'Start TCP server at port 55555,  use default settings for server timeout
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CIPSERVER=1,55555" + vbCrLf)
            Threading.Thread.Sleep(1000)
            ResponseFromWifi = USB.DataFromUSBWiFiConfig
            If ResponseFromWifi.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(28)
            End If

            '
            ' Turn off the echo
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("ATE0" + vbCrLf)
            Threading.Thread.Sleep(1000)
            ResponseFromWifi = USB.DataFromUSBWiFiConfig
            If ResponseFromWifi.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(29)
            End If

            '
            'If in configure SimACo access point mode, enables multiple connections, echo is off,  and TCP server is started
        ElseIf WiFiConfigState = 3 Then

            '
            'Set as access point
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CWMODE_DEF=2" + vbCrLf)
            Threading.Thread.Sleep(1000)
            If USB.DataFromUSBWiFiConfig.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(30)
            End If

            '
            'Set access point ip
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CIPAP_DEF=""192.168.4.5""" + vbCrLf)
            Threading.Thread.Sleep(1000)
            If USB.DataFromUSBWiFiConfig.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(31)
            End If

            '
            'Set SimACo access point name, password, channel and encryption type
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CWSAP_DEF=""" + EscapeAtValue(CopyWifiName) + """,""" + EscapeAtValue(CopyWifiPassword) + """," & CopyWiFiChannel & "," & CopyWiFiEncryption & vbCrLf)
            ' Channel and encryption are appended as plain numbers, so channel 6 and encryption 3
            ' end the command with ,6,3. This step waits 3 seconds instead of 1.
            Threading.Thread.Sleep(3000)
            If USB.DataFromUSBWiFiConfig.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(32)
            End If

            '
            'Enable multiple connections
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CIPMUX=1" + vbCrLf)
            Threading.Thread.Sleep(1000)
            If USB.DataFromUSBWiFiConfig.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(33)
            End If

            '
            'Start TCP server at port 55555,  use default settings for server timeout
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("AT+CIPSERVER=1,55555" + vbCrLf)
            Threading.Thread.Sleep(1000)
            If USB.DataFromUSBWiFiConfig.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(34)
            End If

            '
            ' Turn off the echo
            Call HIDDLLInterface.MyUSB.USBWriteWiFiConfig("ATE0" + vbCrLf)
            Threading.Thread.Sleep(1000)
            If USB.DataFromUSBWiFiConfig.IndexOf("OK") = -1 Then
                WiFiConfigWorker.ReportProgress(1)
                Exit Sub
            Else
                WiFiConfigWorker.ReportProgress(35)
            End If
        End If

        '
        'Reset the wifi config state to idle
        WiFiConfigState = 0

    End Sub

    '
    'Progress Changed event of background WiFi configuration thread. Shows messages in the info box
    Public Sub WiFiConfigWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        ' Runs on the UI thread, where form controls and InfoBox may be used. Codes: 0 separator,
        ' 1 general failure, 10 to 13 search, 20 to 29 station, 30 to 35 access point; keep them
        ' matched with DoWork.
        If e.ProgressPercentage = 0 Then
            Call InfoBox.WriteInfoText("-----------------------------------------------------------------------------------", False)
        ElseIf e.ProgressPercentage = 1 Then
            Call InfoBox.WriteInfoText("Failed to configure WiFi connection settings. Check If SimACo is in WiFi Configuration mode.", True)
        ElseIf e.ProgressPercentage = 10 Then
            Call InfoBox.WriteInfoText("Default mode was set as station.", True)
        ElseIf e.ProgressPercentage = 11 Then
            Call InfoBox.WriteInfoText("Searching for nearby access points...", True)
        ElseIf e.ProgressPercentage = 12 Then
            ' RoutersList was filled by DoWork before code 12 was reported. Items are added
            ' without clearing the list, so the count printed includes items already present.
            For Index As Integer = 0 To RoutersList.Length - 1
                If (RoutersList(Index) <> "") Then
                    StartingForm.ListBoxSelectAP.Items.Add(RoutersList(Index))
                End If
            Next Index
            Call InfoBox.WriteInfoText(StartingForm.ListBoxSelectAP.Items.Count & " access points found.", True)
            Call InfoBox.WriteInfoText("Select access point, enter password and press the button ""Configure WiFi"".", True)
        ElseIf e.ProgressPercentage = 13 Then
            Call InfoBox.WriteInfoText("Command to search for access points failed. Check if SimACo is in WiFi Configuration mode.", True)
        ElseIf e.ProgressPercentage = 20 Then
            Call InfoBox.WriteInfoText("Default mode was set as station + access point.", True)
        ElseIf e.ProgressPercentage = 21 Then
            Call InfoBox.WriteInfoText("DHCP enabled for both station and access point modes.", True)
        ElseIf e.ProgressPercentage = 22 Then
            Call InfoBox.WriteInfoText("Default mode was set as station. Please wait...", True)
        ElseIf e.ProgressPercentage = 23 Then
            Call InfoBox.WriteInfoText("Failed to connect to the access point " + CopyWifiName + ". Check if name and password are correct.", True)
        ElseIf e.ProgressPercentage = 24 Then
            Call InfoBox.WriteInfoText("Successfully connected to the access point " + CopyWifiName + ".", True)
        ElseIf e.ProgressPercentage = 25 Then
            Call InfoBox.WriteInfoText("WiFi module IP (station) address was found: " + CurrentStationSimACoIp + " .", True)
        ElseIf e.ProgressPercentage = 26 Then
            Call InfoBox.WriteInfoText("IP address " + CurrentStationSimACoIp + " was set as default.", True)
        ElseIf e.ProgressPercentage = 27 Then
            Call InfoBox.WriteInfoText("Multiple connections enabled.", True)
        ElseIf e.ProgressPercentage = 28 Then
            Call InfoBox.WriteInfoText("TCP server started, WiFi module port is 55555.", True)
        ElseIf e.ProgressPercentage = 29 Then
            Call InfoBox.WriteInfoText("Echo is turned off.", True)
            Call InfoBox.WriteInfoText("WiFi connection configured successfully. You can hold down encoder button for 10 seconds to reboot to the Main application.", True)
        ElseIf e.ProgressPercentage = 30 Then
            Call InfoBox.WriteInfoText("Default mode was set as access point.", True)
        ElseIf e.ProgressPercentage = 31 Then
            ' Repeats the address sent with AT+CIPAP_DEF; change both together.
            Call InfoBox.WriteInfoText("IP address 192.168.4.5 was set as default.", True)
        ElseIf e.ProgressPercentage = 32 Then
            Call InfoBox.WriteInfoText("SimACo name, password, channel and encryption type were set.", True)
        ElseIf e.ProgressPercentage = 33 Then
            Call InfoBox.WriteInfoText("Multiple connections enabled.", True)
        ElseIf e.ProgressPercentage = 34 Then
            Call InfoBox.WriteInfoText("TCP server started, WiFi module port is 55555.", True)
        ElseIf e.ProgressPercentage = 35 Then
            Call InfoBox.WriteInfoText("Echo is turned off.", True)
            Call InfoBox.WriteInfoText("WiFi connection configured successfully. You can hold down encoder button for 10 seconds to reboot to the Main application.", True)
        End If
    End Sub
    
    Public Sub WiFiConfigWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' Runs after success and after every early Exit Sub alike, so both flags are cleared and
        ' the buttons are enabled again in every case.
        MyApplicationState.RouterSearchActive = False
        MyApplicationState.WifiConfigUsbStationOrApActive = False
        If e.Error IsNot Nothing Then
            WiFiConfigWorker_ProgressChanged(sender, New ProgressChangedEventArgs(If(WiFiConfigState = 1, 13, 1), Nothing))
        End If
    End Sub

End Class
