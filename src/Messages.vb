''' <summary>
''' Shows the message box for each code that the form passes.
''' </summary>
Public Module Messages

    ''' <summary>
    ''' Looks up the text and icon for the code and shows a modal box titled "SimACo configurator".
    ''' The icon is Exclamation unless a case sets it, and only codes 11 and 27 use Error.
    ''' </summary>
    Public Sub Message(ByVal Code As Integer)
        Dim Text As String
        Dim Icon As MessageBoxIcon = MessageBoxIcon.Exclamation

        Select Case Code
            Case 6
                Text = "SimACo name and password together may have at most 40 characters."
            Case 8
                Text = "Select or enter the access point name."
            Case 11
                Text = "Wrong hex file selected or file is corrupted. Nothing was loaded."
                Icon = MessageBoxIcon.Error
            Case 14
                Text = "Load a hex file before programming the firmware."
            Case 18
                Text = "Connect SimACo with the USB cable before programming the firmware."
            Case 20
                Text = "Connect SimACo with the USB cable before configuring WiFi."
            Case 23
                Text = "Enter the access point password."
            Case 25
                Text = "Enter the SimACo name."
            Case 26
                Text = "SimACo password must have at least 8 characters."
            Case 27
                Text = "Firmware update failed. Check if SimACo is in firmware update mode and try again."
                Icon = MessageBoxIcon.Error
            Case 28
                Text = "Access point name and password together may have at most 40 characters."
            ' An unlisted code returns before the box is shown, so Text is only read after one of
            ' the cases above has set it.
            Case Else
                Exit Sub
        End Select
        MessageBox.Show(Text, "SimACo configurator", MessageBoxButtons.OK, Icon)
    End Sub
End Module
