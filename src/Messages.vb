''' <summary>
''' Shows the message box for each code that the form passes.
''' </summary>
Public Module Messages

    Public Sub Message(ByVal Code As Integer)
        Select Case Code
            Case 6
                MessageBox.Show("SimACo name and password together may have at most 40 characters.", "SimACo configurator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Case 8
                MessageBox.Show("Select or enter the access point name.", "SimACo configurator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Case 11
                MessageBox.Show("Wrong hex file selected or file is corrupted. Nothing was loaded.", "SimACo configurator", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Case 14
                MessageBox.Show("Load a hex file before programming the firmware.", "SimACo configurator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Case 18
                MessageBox.Show("Connect SimACo with the USB cable before programming the firmware.", "SimACo configurator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Case 20
                MessageBox.Show("Connect SimACo with the USB cable before configuring WiFi.", "SimACo configurator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Case 23
                MessageBox.Show("Enter the access point password.", "SimACo configurator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Case 25
                MessageBox.Show("Enter the SimACo name.", "SimACo configurator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Case 26
                MessageBox.Show("SimACo password must have at least 8 characters.", "SimACo configurator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Case 27
                MessageBox.Show("Firmware update failed. Check if SimACo is in firmware update mode and try again.", "SimACo configurator", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Case 28
                MessageBox.Show("Access point name and password together may have at most 40 characters.", "SimACo configurator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Select
    End Sub
End Module
