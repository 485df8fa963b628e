' Drives the main window: it loads a hex firmware file through BootloadFileParser, sends its
' packets to a USB bootloader on a background worker, looks up the machine's public IP in the
' background, and passes WiFi station or access-point settings to WiFiConfig's worker. Programming
' needs a connected USB cable and a loaded file. The click handler then starts BootloadWorker:
' DoWork sends packets in order, ProgressChanged logs each stage, and RunWorkerCompleted either
' restarts the worker after a failure or resets the form. BootWorkerPacketsCount and TryCount
' carry the packet position and the consecutive failures between these three handlers, so a
' restart resumes at the packet that failed.
Imports System.Net
Imports System.IO.Ports
Imports System.Threading
Imports System.ComponentModel
Imports System.Text
Imports System.Drawing.Color
Imports System.Net.Mail
Imports Microsoft.Win32
Imports System.Text.RegularExpressions
Imports System.IO

Public Class StartingForm
    Dim MyBootloadFileParser As BootloadFileParser = New BootloadFileParser
    Dim MyUSB As USB = New USB
		Dim MyWiFiConfig As WiFiConfig = New WiFiConfig
		Dim MyApplicationState As ApplicationState = New ApplicationState

    Public Shared DebugMode As Boolean = False

    ''' <summary>
    ''' Compared with the bootloader version by the tens digit only: 41 \ 10 = 4, so a bootloader
    ''' reporting anything from 40 to 49 is accepted. The log shows it as v.4.1 (41 \ 10 and 41 Mod
    ''' 10).
    ''' </summary>
    Const SimacoConfiguratorVersion As Byte = 41
    ''' <summary>
    ''' Taken from byte 60 of the reply to the first info packet, so it is only meaningful once
    ''' packet 0 has succeeded.
    ''' </summary>
    Dim BootloaderVersion As Byte
    Dim MainBoardVersion As Byte
    ''' <summary>
    ''' Set only when the tens digits differ; it makes RunWorkerCompleted print the version
    ''' explanation instead of the generic failure message, and it is cleared when the form resets.
    ''' </summary>
    Dim VersionsIncopatible As Boolean = False

    ''' <summary>
    ''' Counts consecutive failures of the current packet; it is zeroed after every accepted packet,
    ''' so values 1 and 2 trigger a retry and 3 abandons the update.
    ''' </summary>
    Dim TryCount As Integer = 0
    ''' <summary>
    ''' Becomes True only after OpenHexFile has parsed a file without throwing;
    ''' ButtonProgramFirmware_Click refuses to start without it.
    ''' </summary>
    Public HexFileLoaded = False
    ''' <summary>
    ''' Index of the next packet to send; it survives worker restarts so a retry resends the failed
    ''' packet rather than starting over.
    ''' </summary>
    Dim BootWorkerPacketsCount As Integer = 0


#Region "Hex file loading section"

    Sub StartingForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

        ' Started before the USB connection so the web request runs in the background and does not
        ' hold up the form's load.
        GetExternalIPWorker.RunWorkerAsync()
        MyUSB.ConnectUsbDevice()
        ' Default encryption index 2, which ButtonConfigureAPWifi_Click sends as 3.
        ComboBoxWiFiEncryption.SelectedIndex = 2

    End Sub

    Sub StartingForm_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        MyUSB.DisconnectUsbDevice()
    End Sub

#End Region

#Region "BootloadWorker procedure"

    Sub BootloadWorker_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles BootloadWorker.DoWork
        'Loading 1st packet - info stored at FLASH[0x1F80]
        '   >info data indicates total packets amount to be send,erases flash and programm and startup paragraphes
        '   >check whether hex file version is compatible with SimacoConfigurator version
        'Loading 2nd packet -start command that erases flash programm and startup paragraphes  
        'Loading other packets - starts writing at [FLASH] 0x0000

        While BootWorkerPacketsCount < MyBootloadFileParser.TotalPacketsAmount
            ' Each pass sends one packet and waits for its reply; any timeout, mismatch or version
            ' conflict throws into the Catch, which leaves the loop so RunWorkerCompleted can
            ' decide whether to retry.
            Try
                Dim SinglePacket(BootloadFileParser.PacketSize - 1) As Byte
                ' Seeding bytes 62 and 63 with two different values means the equality check below
                ' cannot pass on a stale match left by an earlier packet.
                USB.DataFromUSBBootloader(62) = 251
                USB.DataFromUSBBootloader(63) = 250

                If BootWorkerPacketsCount = 0 Then
                    ' On the first packet 0% is reported before anything is sent, so
                    ' ProgressChanged writes the start-of-update header first.
                    BootloadWorker.ReportProgress(((BootWorkerPacketsCount * 100) / MyBootloadFileParser.TotalPacketsAmount))
                End If

                If BootWorkerPacketsCount = 0 Then  'load info packet with total packets amount, pages amount, etc.....
                    For i As UInteger = 0 To BootloadFileParser.PacketSize - 1
                        SinglePacket(i) = MyBootloadFileParser.InfoPacket(i)
                    Next
                    MyUSB.USBWriteBootload(SinglePacket)

                    ' Polls up to 81 times with 1 ms sleeps for bytes 62 and 63 to become equal;
                    ' every packet type uses this same wait.
                    For l = 0 To 80
                        Thread.Sleep(1)
                        If (USB.DataFromUSBBootloader(62) = USB.DataFromUSBBootloader(63)) Then
                            BootloaderVersion = USB.DataFromUSBBootloader(60)
                            Exit For
                        End If
                    Next
                    If USB.DataFromUSBBootloader(62) <> USB.DataFromUSBBootloader(63) Then
                        Throw New Exception("An exception has occurred.")
                    End If
                    ' Example: a bootloader version of 45 gives 4, which matches, while 52 gives
                    ' 5, which fails. The failure goes through the same Catch and retry path as
                    ' any other error.
                    If SimacoConfiguratorVersion \ 10 <> BootloaderVersion \ 10 Then
                        VersionsIncopatible = True
                        Throw New Exception("An exception has occurred.")
                    End If
                ElseIf BootWorkerPacketsCount = 1 Then 'start packet
                    For i As UInteger = 0 To BootloadFileParser.PacketSize - 1
                        SinglePacket(i) = MyBootloadFileParser.StartPacket(i)
                    Next
                    MyUSB.USBWriteBootload(SinglePacket)

                    For l = 0 To 80
                        Thread.Sleep(1)
                        If (USB.DataFromUSBBootloader(62) = USB.DataFromUSBBootloader(63)) Then
                            Exit For
                        End If
                    Next
                    If USB.DataFromUSBBootloader(62) <> USB.DataFromUSBBootloader(63) Then
                        Throw New Exception("An exception has occurred.")
                    End If
                    ' The wait grows with the page count: with 10 pages it is 5 + 10 * 40 = 405
                    ' ms.
                    Thread.Sleep(5 + (MyBootloadFileParser.PagesAmount * 40)) 'based on testing that how long does bootloader need to get ready

                ElseIf (BootWorkerPacketsCount > 1) And (BootWorkerPacketsCount <= (MyBootloadFileParser.TotalPacketsAmount - 2)) Then ' firmware data packets cycle
                    For i As UInteger = 0 To BootloadFileParser.PacketSize - 1
                        SinglePacket(i) = MyBootloadFileParser.DataPackets(BootWorkerPacketsCount - 2, i)
                    Next
                    MyUSB.USBWriteBootload(SinglePacket)
                    
                    For l = 0 To 80
                        Thread.Sleep(1)
                        If (USB.DataFromUSBBootloader(62) = USB.DataFromUSBBootloader(63)) Then
                            Exit For
                        End If
                    Next
                    If USB.DataFromUSBBootloader(62) <> USB.DataFromUSBBootloader(63) Then
                        Throw New Exception("An exception has occurred.")
                    End If
                    Thread.Sleep(2)
                    ' The last data packet gets an extra 5 ms on top of the usual 2 ms.
                    If BootWorkerPacketsCount = MyBootloadFileParser.TotalPacketsAmount - 2 Then
                        Thread.Sleep(5) 'based on testing how long does Bootloader needs to rewrite last page with firmware data
                    End If

                ElseIf BootWorkerPacketsCount = MyBootloadFileParser.TotalPacketsAmount - 1 Then    ' last, packet - just check if flash is not empty and packet with info was sent well
                    For i As UInteger = 0 To BootloadFileParser.PacketSize - 1
                        SinglePacket(i) = MyBootloadFileParser.InfoPacket(i)
                    Next
                    MyUSB.USBWriteBootload(SinglePacket)
                    
                    For l = 0 To 80
                        Thread.Sleep(1)
                        If (USB.DataFromUSBBootloader(62) = USB.DataFromUSBBootloader(63)) Then
                            Exit For
                        End If
                    Next
                    If USB.DataFromUSBBootloader(62) <> USB.DataFromUSBBootloader(63) Then
                        Throw New Exception("An exception has occurred.")
                    End If
                    If USB.DataFromUSBBootloader(61) <> 170 Then
                        Throw New Exception("An exception has occurred.")
                    End If
                End If

                ' Resetting here makes the retry budget per packet rather than per update.
                TryCount = 0
                BootWorkerPacketsCount += 1

                ' Example: after the 3rd of 8 packets, 3 * 100 / 8 = 37.5 is passed to the Integer
                ' parameter and rounded.
                BootloadWorker.ReportProgress(((BootWorkerPacketsCount * 100) / MyBootloadFileParser.TotalPacketsAmount)) 'write progressbar value: sent packets / total packets amount

            Catch ex As Exception

                     ' BootWorkerPacketsCount is not advanced, so the restarted worker resends
                     ' this packet. Because the exception is swallowed, DoWork ends normally and
                     ' the completion handler relies only on TryCount.
                     TryCount += 1

                Exit While
            End Try

        End While
    End Sub

    Sub BootloadWorker_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BootloadWorker.ProgressChanged
        ' Runs on the UI thread, so the progress bar and log can be updated directly.
        ProgressBar.Value = e.ProgressPercentage
        ' While a retry is pending, TryCount is above zero and stage messages are skipped; the
        ' header for packet 0 is therefore printed only on the first attempt.
        If TryCount = 0 Then
            ' Branches are keyed on packets already accepted: a count of 1 means the info packet
            ' succeeded and BootloaderVersion is known.
            If BootWorkerPacketsCount = 0 Then
                InfoBox.WriteInfoText("-----------------------------------------------------------------------------------", 0)
                InfoBox.WriteInfoText("Starting firmware update.", 1)
                InfoBox.WriteInfoText("Getting SimACo Configurator application and Bootloader versions...", 1)
            ElseIf BootWorkerPacketsCount = 1 Then
                InfoBox.WriteInfoText("SimACo Configurator application version: v." & SimacoConfiguratorVersion \ 10 & "." & SimacoConfiguratorVersion Mod 10, 1)
                InfoBox.WriteInfoText("Bootloader version: v." & BootloaderVersion \ 10 & "." & BootloaderVersion Mod 10, 1)
                InfoBox.WriteInfoText("Sending command to clear SimACo firmware...", 1)
            ElseIf BootWorkerPacketsCount = 2 Then
                InfoBox.WriteInfoText("Old SimACo firmware cleared.", 1)
                InfoBox.WriteInfoText("Writing new firmware...", 1)
            ElseIf BootWorkerPacketsCount = (MyBootloadFileParser.TotalPacketsAmount - 1) Then
                InfoBox.WriteInfoText("New firmware was written.", 1)
                InfoBox.WriteInfoText("Checking new firmware...", 1)
            ElseIf BootWorkerPacketsCount = MyBootloadFileParser.TotalPacketsAmount Then
                InfoBox.WriteInfoText("Firmware was updated successfully. You can hold down encoder button for 10 seconds to reboot to the Main application.", 1)
            End If

        End If
    End Sub

    Sub BootloadWorker_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BootloadWorker.RunWorkerCompleted

        Dim BootloadFailed As Boolean = False
        ' For a first or second failure it waits 1.5 s on the UI thread, then restarts the worker.
        ' This is allowed because the worker has already finished.
        If TryCount > 0 And TryCount < 3 Then
            Thread.Sleep(1500)
            BootloadWorker.RunWorkerAsync()
        ElseIf TryCount = 3 Then
            If VersionsIncopatible Then
                InfoBox.WriteInfoText("SimACo Configurator application version: v." & SimacoConfiguratorVersion \ 10 & "." & SimacoConfiguratorVersion Mod 10, 1)
                InfoBox.WriteInfoText("Bootloader version: v." & BootloaderVersion \ 10 & "." & BootloaderVersion Mod 10, 1)
                InfoBox.WriteInfoText("SimACo Configurator and Bootloader versions are incopatible. Versions first digits must be the same. Use correct SimACo Configurator version.", 1)
            End If
            InfoBox.WriteInfoText("Firmware update failed.", 1)
            InfoBox.WriteInfoText("-----------------------------------------------------------------------------------", 0)
            BootloadFailed = True
            TryCount = 0
        End If

        ' Reached after a full success (TryCount was zeroed by the last packet) or after giving
        ' up, but never when a retry has just been scheduled.
        If TryCount = 0 Then
            BootWorkerPacketsCount = 0
            ProgressBar.Value = 0
            ProgressBar.Visible = False
			    MyApplicationState.FirmwareUpdateActive = False
            ButtonChooseHexFile.Enabled = True
            ' The generic failure message is shown only when the cause was not a version mismatch,
            ' which has already been explained in the log.
            If BootloadFailed = True And VersionsIncopatible = False Then
                Messages.Message(27)
            End If
            BootloadFailed = False
            VersionsIncopatible = False
        End If
       
    End Sub

#End Region

#Region "Download public IP"

    Sub GetExternalIPWorker_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles GetExternalIPWorker.DoWork
        ' Shows a placeholder at once; the UserState text is what ProgressChanged puts in the
        ' label.
        GetExternalIPWorker.ReportProgress(0, "Acquiring...")
        Try
            Dim WebClientAPI As Net.WebClient = New System.Net.WebClient
            Dim Str As String
            Dim RegExpr As New Regex("\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}")

            Str = WebClientAPI.DownloadString("http://checkip.dyndns.org/")
            ' Keeps the first dotted-quad match in the page; if there is none, indexing Matches(0)
            ' throws and the Catch reports failure.
            Str = RegExpr.Matches(Str)(0).ToString
            GetExternalIPWorker.ReportProgress(0, Str)
        Catch
            GetExternalIPWorker.ReportProgress(0, "Could not get.")
        End Try
    End Sub

    Sub GetExternalIPWorker_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles GetExternalIPWorker.ProgressChanged
        ' ReportProgress carries the text in UserState so the label is set on the UI thread.
        LabelPublicIpAddress.Text = e.UserState
    End Sub
#End Region

    Sub ButtonChooseHexFile_Click(sender As System.Object, e As System.EventArgs) Handles ButtonChooseHexFile.Click

        Try
            Dim Lines As New List(Of String)()
            Dim CmdOpen As New OpenFileDialog
            CmdOpen.Filter = "hex files (*.hex)|*.hex"
            ' Cancelling the dialog leaves the previously loaded file and HexFileLoaded unchanged.
            If CmdOpen.ShowDialog() = DialogResult.OK Then
                LabelHexFileName.Text = "loading file..."
                LabelHexFileName.Refresh()        ' update text before loading file
                ' Cleared before parsing so that a failed load cannot leave the flag True for the
                ' earlier file.
                HexFileLoaded = False
                Dim strFilename As String = Path.GetFileName(CmdOpen.FileName)

                Using r As New StreamReader(CmdOpen.FileName)
                Dim Line As String
                Dim ListCount As Integer = 0        'placeholder just to automate for cycle require count var
                ' Past the end of the file ReadLine returns Nothing, which is skipped like empty
                ' lines; any lines after the first 30000 are ignored.
                For ListCount = 0 To 29999    'reading up to 30000 lines of the hex file, empty lines are skipped
                    Line = r.ReadLine
                    If Not String.IsNullOrEmpty(Line) Then
                        Lines.Add(Line)
                    End If
                Next
                End Using
                ' Any exception from parsing or from reading the file lands in the Catch, which
                ' marks nothing loaded.
                MyBootloadFileParser.OpenHexFile(Lines)

                InfoBox.WriteInfoText("Hex file loaded successfully.", 1)    ' Updating info on Bootload Info Windows

                LabelHexFileName.Text = strFilename
                LabelHexFileName.Refresh()        ' Update text after loading file
                HexFileLoaded = True         ' loaded file write on USB enabled
            End If

        Catch
            LabelHexFileName.Text = "no file selected."       ' Update text after loading file
            LabelHexFileName.Refresh()
            HexFileLoaded = False
            InfoBox.WriteInfoText("Wrong hex file selected or file is corrupted. Nothing was loaded.", 1)    ' Updating info on Bootload Info Windows
            Messages.Message(11)

        End Try
    End Sub

    Sub ButtonProgramFirmware_Click(sender As System.Object, e As System.EventArgs) Handles ButtonProgramFirmware.Click

        ' The cable is checked before the file, so with neither present only message 18 is shown.
        If Not MyApplicationState.USBCableConnected Then
            Messages.Message(18)      ' connect USB device, before writing
            Exit Sub
        End If
        If HexFileLoaded = False Then
            Messages.Message(14)      ' load hex file before programming
            Exit Sub
        End If

        ' Disabling the file chooser prevents a new load from replacing the parser's packets while
        ' the worker reads them; RunWorkerCompleted re-enables it.
        MyApplicationState.FirmwareUpdateActive = True
        ProgressBar.Visible = True
        ButtonChooseHexFile.Enabled = False
        BootloadWorker.RunWorkerAsync()

    End Sub

#Region "WiFi section"


    Sub ButtonFindAP_Click(sender As System.Object, e As System.EventArgs) Handles ButtonFindAP.Click
        If Not MyApplicationState.USBCableConnected Then
            Messages.Message(20)
            Exit Sub
        End If
        ' Clears earlier scan results and the chosen name before a new search.
        ListBoxSelectAP.Items.Clear()
        TextBoxStationName.Text = ""
        MyApplicationState.RouterSearchActive = True
        ' The state value is set before RunWorkerAsync so it is in place when the worker starts.
        MyWiFiConfig.WiFiConfigState = 1
        MyWiFiConfig.WiFiConfigWorker.RunWorkerAsync()

    End Sub

    Sub ButtonConfigureStationWifi_Click(sender As System.Object, e As System.EventArgs) Handles ButtonConfigureStationWifi.Click
        ' Name and password share one 40-character limit: a 25-character name plus a 16-character
        ' password (41) is rejected.
        Dim StationtTotalLength As Integer = TextBoxStationName.Text.Length + TextBoxStationPassword.Text.Length
        If Not MyApplicationState.USBCableConnected Then
            Messages.Message(20)
            Exit Sub
        End If
        If TextBoxStationName.Text = "" Then
            Messages.Message(8)
        ElseIf TextBoxStationPassword.Text = "" Then
            Messages.Message(23)
        ElseIf StationtTotalLength > 40 Then
            Messages.Message(28)
        Else
            MyWiFiConfig.CopyWifiName = TextBoxStationName.Text
            MyWiFiConfig.CopyWifiPassword = TextBoxStationPassword.Text
            If MyApplicationState.USBCableConnected = True Then
                MyApplicationState.WifiConfigUsbStationOrApActive = True
                MyWiFiConfig.WiFiConfigState = 2
                MyWiFiConfig.WiFiConfigWorker.RunWorkerAsync()
            End If
        End If
    End Sub


    Sub ButtonConfigureAPWifi_Click(sender As System.Object, e As System.EventArgs) Handles ButtonConfigureAPWifi.Click
        Dim APTotalLength As Integer = TextBoxAPName.Text.Length + TextBoxAPPassword.Text.Length

        If Not MyApplicationState.USBCableConnected Then
            Messages.Message(20)
            Exit Sub
        End If
        If TextBoxAPName.Text = "" Then
            Messages.Message(25)
        ElseIf TextBoxAPPassword.Text.Length < 8 Then
            Messages.Message(26)
        ElseIf APTotalLength > 40 Then
            Messages.Message(6)
        Else
            MyWiFiConfig.CopyWifiName = TextBoxAPName.Text
            MyWiFiConfig.CopyWifiPassword = TextBoxAPPassword.Text
            MyWiFiConfig.CopyWiFiChannel = NumericUpDownWiFiChannel.Value
            MyWiFiConfig.CopyWiFiEncryption = ComboBoxWiFiEncryption.SelectedIndex
            ' Index 0 is sent as 0 and any higher index n is sent as n + 1 (for example, 2 becomes
            ' 3), so the value 1 is never sent.
            If ComboBoxWiFiEncryption.SelectedIndex > 0 Then
                MyWiFiConfig.CopyWiFiEncryption = ComboBoxWiFiEncryption.SelectedIndex + 1
            End If
            If MyApplicationState.USBCableConnected = True Then
                MyApplicationState.WifiConfigUsbStationOrApActive = True
                MyWiFiConfig.WiFiConfigState = 3
                MyWiFiConfig.WiFiConfigWorker.RunWorkerAsync()
            End If
        End If

    End Sub

    Sub TextBoxStationPassword_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxStationPassword.KeyPress
        ' Typed characters are accepted only between '!' and '~' (printable ASCII without space),
        ' plus Backspace; all others are discarded by setting Handled.
        If (e.KeyChar <> ControlChars.Back) AndAlso (e.KeyChar < "!"c Or e.KeyChar > "~"c) Then
            e.Handled = True
        End If
    End Sub

    Sub TextBoxAPName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxAPName.KeyPress
        If (e.KeyChar <> ControlChars.Back) AndAlso (e.KeyChar < "!"c Or e.KeyChar > "~"c) Then
            e.Handled = True
        End If
    End Sub

    Sub TextBoxAPPassword_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxAPPassword.KeyPress
        If (e.KeyChar <> ControlChars.Back) AndAlso (e.KeyChar < "!"c Or e.KeyChar > "~"c) Then
            e.Handled = True
        End If
    End Sub

    Sub ListBoxSelectAP_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListBoxSelectAP.SelectedIndexChanged
        ' Update ssid or router name when user is picking different router from droplist.
        TextBoxStationName.Text = ListBoxSelectAP.GetItemText(ListBoxSelectAP.SelectedItem)
    End Sub

#End Region


End Class
