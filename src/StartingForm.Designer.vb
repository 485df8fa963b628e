<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StartingForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StartingForm))
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.Panel25 = New System.Windows.Forms.Panel()
        Me.TabControlWiFiConnection = New System.Windows.Forms.TabControl()
        Me.ConnectionThroughAP = New System.Windows.Forms.TabPage()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TextBoxStationName = New System.Windows.Forms.TextBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.ListBoxSelectAP = New System.Windows.Forms.ListBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.LabelPublicIpAddress = New System.Windows.Forms.Label()
        Me.TextBoxStationPassword = New System.Windows.Forms.TextBox()
        Me.ButtonFindAP = New System.Windows.Forms.Button()
        Me.ButtonConfigureStationWifi = New System.Windows.Forms.Button()
        Me.ConnectionDirect = New System.Windows.Forms.TabPage()
        Me.ButtonConfigureAPWifi = New System.Windows.Forms.Button()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.NumericUpDownWiFiChannel = New System.Windows.Forms.NumericUpDown()
        Me.Label83 = New System.Windows.Forms.Label()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.TextBoxAPName = New System.Windows.Forms.TextBox()
        Me.ComboBoxWiFiEncryption = New System.Windows.Forms.ComboBox()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.TextBoxAPPassword = New System.Windows.Forms.TextBox()
        Me.TextBoxBootloadInfo = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.LabelHexFileName = New System.Windows.Forms.Label()
        Me.ButtonChooseHexFile = New System.Windows.Forms.Button()
        Me.ButtonProgramFirmware = New System.Windows.Forms.Button()
        Me.Write = New System.Windows.Forms.Button()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.LinkLabelManualUrl = New System.Windows.Forms.LinkLabel()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.BootloadWorker = New System.ComponentModel.BackgroundWorker()
        Me.GetExternalIPWorker = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.PictureBoxUSBIcon = New System.Windows.Forms.PictureBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.GroupBox12.SuspendLayout()
        Me.Panel25.SuspendLayout()
        Me.TabControlWiFiConnection.SuspendLayout()
        Me.ConnectionThroughAP.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConnectionDirect.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownWiFiChannel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel15.SuspendLayout()
        CType(Me.PictureBoxUSBIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox12
        '
        Me.GroupBox12.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.GroupBox12.Controls.Add(Me.Panel25)
        Me.GroupBox12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.GroupBox12.Location = New System.Drawing.Point(12, 48)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(403, 246)
        Me.GroupBox12.TabIndex = 91
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "WiFi connection configuration"
        '
        'Panel25
        '
        Me.Panel25.BackColor = System.Drawing.Color.LightBlue
        Me.Panel25.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel25.Controls.Add(Me.TabControlWiFiConnection)
        Me.Panel25.Location = New System.Drawing.Point(6, 19)
        Me.Panel25.Name = "Panel25"
        Me.Panel25.Size = New System.Drawing.Size(391, 220)
        Me.Panel25.TabIndex = 133
        '
        'TabControlWiFiConnection
        '
        Me.TabControlWiFiConnection.Controls.Add(Me.ConnectionThroughAP)
        Me.TabControlWiFiConnection.Controls.Add(Me.ConnectionDirect)
        Me.TabControlWiFiConnection.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.TabControlWiFiConnection.Location = New System.Drawing.Point(3, 3)
        Me.TabControlWiFiConnection.Multiline = True
        Me.TabControlWiFiConnection.Name = "TabControlWiFiConnection"
        Me.TabControlWiFiConnection.SelectedIndex = 0
        Me.TabControlWiFiConnection.Size = New System.Drawing.Size(383, 212)
        Me.TabControlWiFiConnection.TabIndex = 92
        '
        'ConnectionThroughAP
        '
        Me.ConnectionThroughAP.BackColor = System.Drawing.Color.FromArgb(CType(CType(179, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(163, Byte), Integer))
        Me.ConnectionThroughAP.Controls.Add(Me.Label14)
        Me.ConnectionThroughAP.Controls.Add(Me.TextBoxStationName)
        Me.ConnectionThroughAP.Controls.Add(Me.PictureBox3)
        Me.ConnectionThroughAP.Controls.Add(Me.ListBoxSelectAP)
        Me.ConnectionThroughAP.Controls.Add(Me.Label58)
        Me.ConnectionThroughAP.Controls.Add(Me.Label74)
        Me.ConnectionThroughAP.Controls.Add(Me.Label76)
        Me.ConnectionThroughAP.Controls.Add(Me.LabelPublicIpAddress)
        Me.ConnectionThroughAP.Controls.Add(Me.TextBoxStationPassword)
        Me.ConnectionThroughAP.Controls.Add(Me.ButtonFindAP)
        Me.ConnectionThroughAP.Controls.Add(Me.ButtonConfigureStationWifi)
        Me.ConnectionThroughAP.Location = New System.Drawing.Point(4, 22)
        Me.ConnectionThroughAP.Name = "ConnectionThroughAP"
        Me.ConnectionThroughAP.Padding = New System.Windows.Forms.Padding(3)
        Me.ConnectionThroughAP.Size = New System.Drawing.Size(375, 186)
        Me.ConnectionThroughAP.TabIndex = 0
        Me.ConnectionThroughAP.Text = "SimACo as station"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label14.Location = New System.Drawing.Point(6, 105)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(100, 13)
        Me.Label14.TabIndex = 151
        Me.Label14.Text = "Access point name:"
        '
        'TextBoxStationName
        '
        Me.TextBoxStationName.Location = New System.Drawing.Point(113, 102)
        Me.TextBoxStationName.Name = "TextBoxStationName"
        Me.TextBoxStationName.Size = New System.Drawing.Size(160, 20)
        Me.TextBoxStationName.TabIndex = 150
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = My.Resources.Resources.other_connection_through_a_router_diagram
        Me.PictureBox3.Location = New System.Drawing.Point(6, 6)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(180, 40)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox3.TabIndex = 136
        Me.PictureBox3.TabStop = False
        '
        'ListBoxSelectAP
        '
        Me.ListBoxSelectAP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.ListBoxSelectAP.FormattingEnabled = True
        Me.ListBoxSelectAP.Location = New System.Drawing.Point(112, 66)
        Me.ListBoxSelectAP.Name = "ListBoxSelectAP"
        Me.ListBoxSelectAP.Size = New System.Drawing.Size(161, 30)
        Me.ListBoxSelectAP.TabIndex = 133
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label58.Location = New System.Drawing.Point(3, 162)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(102, 13)
        Me.Label58.TabIndex = 136
        Me.Label58.Text = "Public IP address is:"
        '
        'Label74
        '
        Me.Label74.AutoSize = True
        Me.Label74.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label74.Location = New System.Drawing.Point(2, 71)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(103, 13)
        Me.Label74.TabIndex = 134
        Me.Label74.Text = "Select access point:"
        '
        'Label76
        '
        Me.Label76.AutoSize = True
        Me.Label76.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label76.Location = New System.Drawing.Point(2, 131)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(146, 13)
        Me.Label76.TabIndex = 135
        Me.Label76.Text = "Enter access point password:"
        '
        'LabelPublicIpAddress
        '
        Me.LabelPublicIpAddress.AutoSize = True
        Me.LabelPublicIpAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.LabelPublicIpAddress.Location = New System.Drawing.Point(106, 162)
        Me.LabelPublicIpAddress.Name = "LabelPublicIpAddress"
        Me.LabelPublicIpAddress.Size = New System.Drawing.Size(88, 13)
        Me.LabelPublicIpAddress.TabIndex = 149
        Me.LabelPublicIpAddress.Text = "255.255.255.255"
        '
        'TextBoxStationPassword
        '
        Me.TextBoxStationPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.TextBoxStationPassword.Location = New System.Drawing.Point(153, 128)
        Me.TextBoxStationPassword.MaxLength = 39
        Me.TextBoxStationPassword.Name = "TextBoxStationPassword"
        Me.TextBoxStationPassword.Size = New System.Drawing.Size(120, 20)
        Me.TextBoxStationPassword.TabIndex = 136
        '
        'ButtonFindAP
        '
        Me.ButtonFindAP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ButtonFindAP.Location = New System.Drawing.Point(279, 64)
        Me.ButtonFindAP.Name = "ButtonFindAP"
        Me.ButtonFindAP.Size = New System.Drawing.Size(89, 35)
        Me.ButtonFindAP.TabIndex = 138
        Me.ButtonFindAP.Text = "Find nearby access points"
        Me.ButtonFindAP.UseVisualStyleBackColor = True
        '
        'ButtonConfigureStationWifi
        '
        Me.ButtonConfigureStationWifi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ButtonConfigureStationWifi.Location = New System.Drawing.Point(279, 125)
        Me.ButtonConfigureStationWifi.Name = "ButtonConfigureStationWifi"
        Me.ButtonConfigureStationWifi.Size = New System.Drawing.Size(89, 25)
        Me.ButtonConfigureStationWifi.TabIndex = 137
        Me.ButtonConfigureStationWifi.Text = "Configure WiFi"
        Me.ButtonConfigureStationWifi.UseVisualStyleBackColor = True
        '
        'ConnectionDirect
        '
        Me.ConnectionDirect.BackColor = System.Drawing.Color.FromArgb(CType(CType(179, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(163, Byte), Integer))
        Me.ConnectionDirect.Controls.Add(Me.ButtonConfigureAPWifi)
        Me.ConnectionDirect.Controls.Add(Me.PictureBox4)
        Me.ConnectionDirect.Controls.Add(Me.NumericUpDownWiFiChannel)
        Me.ConnectionDirect.Controls.Add(Me.Label83)
        Me.ConnectionDirect.Controls.Add(Me.Label72)
        Me.ConnectionDirect.Controls.Add(Me.Label81)
        Me.ConnectionDirect.Controls.Add(Me.TextBoxAPName)
        Me.ConnectionDirect.Controls.Add(Me.ComboBoxWiFiEncryption)
        Me.ConnectionDirect.Controls.Add(Me.Label70)
        Me.ConnectionDirect.Controls.Add(Me.TextBoxAPPassword)
        Me.ConnectionDirect.Location = New System.Drawing.Point(4, 22)
        Me.ConnectionDirect.Name = "ConnectionDirect"
        Me.ConnectionDirect.Padding = New System.Windows.Forms.Padding(3)
        Me.ConnectionDirect.Size = New System.Drawing.Size(375, 186)
        Me.ConnectionDirect.TabIndex = 1
        Me.ConnectionDirect.Text = "SimACo as access point"
        '
        'ButtonConfigureAPWifi
        '
        Me.ButtonConfigureAPWifi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ButtonConfigureAPWifi.Location = New System.Drawing.Point(184, 145)
        Me.ButtonConfigureAPWifi.Name = "ButtonConfigureAPWifi"
        Me.ButtonConfigureAPWifi.Size = New System.Drawing.Size(89, 25)
        Me.ButtonConfigureAPWifi.TabIndex = 159
        Me.ButtonConfigureAPWifi.Text = "Configure WiFi"
        Me.ButtonConfigureAPWifi.UseVisualStyleBackColor = True
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = My.Resources.Resources.other_connection_direct_diagram
        Me.PictureBox4.Location = New System.Drawing.Point(6, 6)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(111, 40)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox4.TabIndex = 137
        Me.PictureBox4.TabStop = False
        '
        'NumericUpDownWiFiChannel
        '
        Me.NumericUpDownWiFiChannel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.NumericUpDownWiFiChannel.Location = New System.Drawing.Point(71, 123)
        Me.NumericUpDownWiFiChannel.Maximum = New Decimal(New Integer() {13, 0, 0, 0})
        Me.NumericUpDownWiFiChannel.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownWiFiChannel.Name = "NumericUpDownWiFiChannel"
        Me.NumericUpDownWiFiChannel.Size = New System.Drawing.Size(39, 20)
        Me.NumericUpDownWiFiChannel.TabIndex = 158
        Me.NumericUpDownWiFiChannel.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'Label83
        '
        Me.Label83.AutoSize = True
        Me.Label83.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label83.Location = New System.Drawing.Point(2, 125)
        Me.Label83.Name = "Label83"
        Me.Label83.Size = New System.Drawing.Size(63, 13)
        Me.Label83.TabIndex = 157
        Me.Label83.Text = "Channel ID:"
        '
        'Label72
        '
        Me.Label72.AutoSize = True
        Me.Label72.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label72.Location = New System.Drawing.Point(2, 71)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(104, 13)
        Me.Label72.TabIndex = 148
        Me.Label72.Text = "Enter SimACo name:"
        '
        'Label81
        '
        Me.Label81.AutoSize = True
        Me.Label81.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label81.Location = New System.Drawing.Point(2, 152)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(60, 13)
        Me.Label81.TabIndex = 155
        Me.Label81.Text = "Encryption:"
        '
        'TextBoxAPName
        '
        Me.TextBoxAPName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.TextBoxAPName.Location = New System.Drawing.Point(113, 69)
        Me.TextBoxAPName.MaxLength = 32
        Me.TextBoxAPName.Name = "TextBoxAPName"
        Me.TextBoxAPName.Size = New System.Drawing.Size(160, 20)
        Me.TextBoxAPName.TabIndex = 149
        Me.TextBoxAPName.Text = "SimACo"
        '
        'ComboBoxWiFiEncryption
        '
        Me.ComboBoxWiFiEncryption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxWiFiEncryption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.ComboBoxWiFiEncryption.FormattingEnabled = True
        Me.ComboBoxWiFiEncryption.Items.AddRange(New Object() {"OPEN", "WPA PSK", "WPA2 PSK", "WPA WPA2 PSK"})
        Me.ComboBoxWiFiEncryption.Location = New System.Drawing.Point(64, 149)
        Me.ComboBoxWiFiEncryption.Name = "ComboBoxWiFiEncryption"
        Me.ComboBoxWiFiEncryption.Size = New System.Drawing.Size(114, 21)
        Me.ComboBoxWiFiEncryption.TabIndex = 154
        '
        'Label70
        '
        Me.Label70.AutoSize = True
        Me.Label70.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label70.Location = New System.Drawing.Point(2, 97)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(123, 13)
        Me.Label70.TabIndex = 150
        Me.Label70.Text = "Enter SimACo password:"
        '
        'TextBoxAPPassword
        '
        Me.TextBoxAPPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.TextBoxAPPassword.Location = New System.Drawing.Point(130, 95)
        Me.TextBoxAPPassword.MaxLength = 39
        Me.TextBoxAPPassword.Name = "TextBoxAPPassword"
        Me.TextBoxAPPassword.Size = New System.Drawing.Size(143, 20)
        Me.TextBoxAPPassword.TabIndex = 151
        Me.TextBoxAPPassword.Text = "MyHappyAquarium"
        '
        'TextBoxBootloadInfo
        '
        Me.TextBoxBootloadInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(179, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(163, Byte), Integer))
        Me.TextBoxBootloadInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TextBoxBootloadInfo.Location = New System.Drawing.Point(3, 3)
        Me.TextBoxBootloadInfo.Multiline = True
        Me.TextBoxBootloadInfo.Name = "TextBoxBootloadInfo"
        Me.TextBoxBootloadInfo.ReadOnly = True
        Me.TextBoxBootloadInfo.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBoxBootloadInfo.Size = New System.Drawing.Size(756, 312)
        Me.TextBoxBootloadInfo.TabIndex = 53
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label22.Location = New System.Drawing.Point(3, 30)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(80, 13)
        Me.Label22.TabIndex = 176
        Me.Label22.Text = "Hex file loaded:"
        '
        'LabelHexFileName
        '
        Me.LabelHexFileName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelHexFileName.ForeColor = System.Drawing.Color.Indigo
        Me.LabelHexFileName.Location = New System.Drawing.Point(85, 30)
        Me.LabelHexFileName.Name = "LabelHexFileName"
        Me.LabelHexFileName.Size = New System.Drawing.Size(264, 13)
        Me.LabelHexFileName.TabIndex = 175
        Me.LabelHexFileName.Text = "no file selected."
        '
        'ButtonChooseHexFile
        '
        Me.ButtonChooseHexFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ButtonChooseHexFile.Location = New System.Drawing.Point(3, 4)
        Me.ButtonChooseHexFile.Name = "ButtonChooseHexFile"
        Me.ButtonChooseHexFile.Size = New System.Drawing.Size(113, 23)
        Me.ButtonChooseHexFile.TabIndex = 49
        Me.ButtonChooseHexFile.Text = "Choose hex file"
        Me.ButtonChooseHexFile.UseVisualStyleBackColor = True
        '
        'ButtonProgramFirmware
        '
        Me.ButtonProgramFirmware.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ButtonProgramFirmware.Location = New System.Drawing.Point(3, 60)
        Me.ButtonProgramFirmware.Name = "ButtonProgramFirmware"
        Me.ButtonProgramFirmware.Size = New System.Drawing.Size(113, 23)
        Me.ButtonProgramFirmware.TabIndex = 50
        Me.ButtonProgramFirmware.Text = "Program firmware"
        Me.ButtonProgramFirmware.UseVisualStyleBackColor = True
        '
        'Write
        '
        Me.Write.Location = New System.Drawing.Point(441, 67)
        Me.Write.Name = "Write"
        Me.Write.Size = New System.Drawing.Size(57, 23)
        Me.Write.TabIndex = 90
        Me.Write.Text = "Button1"
        Me.Write.UseVisualStyleBackColor = True
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(674, 11)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(84, 20)
        Me.ProgressBar.TabIndex = 17
        Me.ProgressBar.Visible = False
        '
        'LinkLabelManualUrl
        '
        Me.LinkLabelManualUrl.AutoSize = True
        Me.LinkLabelManualUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LinkLabelManualUrl.Location = New System.Drawing.Point(285, 31)
        Me.LinkLabelManualUrl.Name = "LinkLabelManualUrl"
        Me.LinkLabelManualUrl.Size = New System.Drawing.Size(328, 15)
        Me.LinkLabelManualUrl.TabIndex = 1
        Me.LinkLabelManualUrl.TabStop = True
        Me.LinkLabelManualUrl.Text = "http://www.product-vendor.example/simaco-user-manual/"
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog"
        '
        'BootloadWorker
        '
        Me.BootloadWorker.WorkerReportsProgress = True
        Me.BootloadWorker.WorkerSupportsCancellation = True
        '
        'GetExternalIPWorker
        '
        Me.GetExternalIPWorker.WorkerReportsProgress = True
        '
        'Panel15
        '
        Me.Panel15.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(160, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.Panel15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel15.Controls.Add(Me.PictureBoxUSBIcon)
        Me.Panel15.Controls.Add(Me.ProgressBar)
        Me.Panel15.Location = New System.Drawing.Point(0, 0)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(799, 42)
        Me.Panel15.TabIndex = 104
        '
        'PictureBoxUSBIcon
        '
        Me.PictureBoxUSBIcon.Location = New System.Drawing.Point(764, 7)
        Me.PictureBoxUSBIcon.Name = "PictureBoxUSBIcon"
        Me.PictureBoxUSBIcon.Size = New System.Drawing.Size(28, 28)
        Me.PictureBoxUSBIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBoxUSBIcon.TabIndex = 134
        Me.PictureBoxUSBIcon.TabStop = False
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.GroupBox4.Controls.Add(Me.Panel1)
        Me.GroupBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(421, 48)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(366, 246)
        Me.GroupBox4.TabIndex = 55
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Firmware update"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.LightBlue
        Me.Panel1.Controls.Add(Me.Label22)
        Me.Panel1.Controls.Add(Me.ButtonChooseHexFile)
        Me.Panel1.Controls.Add(Me.LabelHexFileName)
        Me.Panel1.Controls.Add(Me.ButtonProgramFirmware)
        Me.Panel1.Location = New System.Drawing.Point(6, 19)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(354, 221)
        Me.Panel1.TabIndex = 105
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Panel2)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 301)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(775, 344)
        Me.GroupBox1.TabIndex = 105
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Info window"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.LightBlue
        Me.Panel2.Controls.Add(Me.TextBoxBootloadInfo)
        Me.Panel2.Location = New System.Drawing.Point(7, 20)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(762, 318)
        Me.Panel2.TabIndex = 0
        '
        'StartingForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(799, 657)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel15)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox12)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "StartingForm"
        Me.Text = "SimACo configurator v.4.1"
        Me.GroupBox12.ResumeLayout(False)
        Me.Panel25.ResumeLayout(False)
        Me.TabControlWiFiConnection.ResumeLayout(False)
        Me.ConnectionThroughAP.ResumeLayout(False)
        Me.ConnectionThroughAP.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConnectionDirect.ResumeLayout(False)
        Me.ConnectionDirect.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownWiFiChannel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel15.ResumeLayout(False)
        CType(Me.PictureBoxUSBIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents TimerData As System.Windows.Forms.Timer
    Friend WithEvents LinkLabelManualUrl As System.Windows.Forms.LinkLabel
    Friend WithEvents TimerReadAllSettingsEnable As System.Windows.Forms.Timer
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BootloadWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents TextBoxBootloadInfo As System.Windows.Forms.TextBox
    Friend WithEvents ButtonChooseHexFile As System.Windows.Forms.Button
    Friend WithEvents ButtonProgramFirmware As System.Windows.Forms.Button
    Friend WithEvents Write As System.Windows.Forms.Button
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents GetExternalIPWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents LabelHexFileName As System.Windows.Forms.Label
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents PictureBoxUSBIcon As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents TabControlWiFiConnection As System.Windows.Forms.TabControl
    Friend WithEvents ConnectionThroughAP As System.Windows.Forms.TabPage
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TextBoxStationName As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents ListBoxSelectAP As System.Windows.Forms.ListBox
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents Label74 As System.Windows.Forms.Label
    Friend WithEvents Label76 As System.Windows.Forms.Label
    Friend WithEvents LabelPublicIpAddress As System.Windows.Forms.Label
    Friend WithEvents TextBoxStationPassword As System.Windows.Forms.TextBox
    Friend WithEvents ButtonFindAP As System.Windows.Forms.Button
    Friend WithEvents ButtonConfigureStationWifi As System.Windows.Forms.Button
    Friend WithEvents ConnectionDirect As System.Windows.Forms.TabPage
    Friend WithEvents ButtonConfigureAPWifi As System.Windows.Forms.Button
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents NumericUpDownWiFiChannel As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label83 As System.Windows.Forms.Label
    Friend WithEvents Label72 As System.Windows.Forms.Label
    Friend WithEvents Label81 As System.Windows.Forms.Label
    Friend WithEvents TextBoxAPName As System.Windows.Forms.TextBox
    Friend WithEvents ComboBoxWiFiEncryption As System.Windows.Forms.ComboBox
    Friend WithEvents Label70 As System.Windows.Forms.Label
    Friend WithEvents TextBoxAPPassword As System.Windows.Forms.TextBox
    Friend WithEvents Panel25 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel

End Class
