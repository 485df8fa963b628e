''' <summary>
''' Exchanges data with one HID device, selected by vendor and product ID, through HIDDLLInterface.
''' The plug and unplug callbacks act only for that device: they update the form's USB icon and the
''' connected flag, and unplugging also turns read notification off. OnChanged turns read
''' notification on. Each successful OnRead then appends a 64-byte report to a shared string and
''' copies the same bytes into a shared byte array. Both write methods split outgoing data into
''' 64-byte reports in BufferOut, keeping byte 0 at zero, and send each one with hidWriteEx.
''' ApplicationState keeps four shared flags, and setting three of them refreshes whether the form's
''' four buttons are enabled.
''' </summary>
Public Class USB

    ''' <summary>
    ''' A bound of 64 gives 65 bytes. Index 0 is the leading byte, and data sits in indexes 1 to 64.
    ''' </summary>
    Public Shared BufferIn(64) As Byte
    Public Shared BufferOut(64) As Byte

    Private Const VendorID% = &H1236
    Private Const ProductID% = &H1
    Private Const BufferInSize% = 64
    Private Const BufferOutSize% = 64
    ''' <summary>
    ''' Holds only the data bytes of the latest report, so each read overwrites it.
    ''' </summary>
    Public Shared DataFromUSBBootloader(63) As Byte
    ''' <summary>
    ''' Grows by 64 characters on every read, and only USBWriteWiFiConfig clears it. Callers
    ''' therefore read the reply some time after sending.
    ''' </summary>
    Public Shared DataFromUSBWiFiConfig As String

    ''' <summary>
    ''' The ApplicationState flags are Shared, so this instance sees the same values as every other
    ''' instance.
    ''' </summary>
    Public MyApplicationState As ApplicationState = New ApplicationState

    Public Sub ConnectUsbDevice()
        Call HIDDLLInterface.ConnectToHID(StartingForm)
    End Sub

    Public Sub DisconnectUsbDevice()
        Call HIDDLLInterface.DisconnectFromHID()
    End Sub

    Public Sub OnPlugged(ByVal pHandle As Integer)
        ' And does not short-circuit, so both ID queries always run.
        If (HIDDLLInterface.hidGetVendorID(pHandle) = VendorID And HIDDLLInterface.hidGetProductID(pHandle) = ProductID) Then
            StartingForm.PictureBoxUSBIcon.Image = My.Resources.other_usb_symbol
            MyApplicationState.USBCableConnected = True
        End If
    End Sub

    Public Sub OnUnplugged(ByVal pHandle As Integer)
        If (HIDDLLInterface.hidGetVendorID(pHandle) = VendorID And HIDDLLInterface.hidGetProductID(pHandle) = ProductID) Then
            HIDDLLInterface.hidSetReadNotify(HIDDLLInterface.hidGetHandle(VendorID, ProductID), False)
            StartingForm.PictureBoxUSBIcon.Image = Nothing
            MyApplicationState.USBCableConnected = False
        End If
    End Sub

    Public Sub OnChanged()
        ' Called on any device change. Read notification is enabled for whatever handle the ID
        ' lookup returns.
        HIDDLLInterface.hidSetReadNotify(HIDDLLInterface.hidGetHandle(VendorID, ProductID), True)
    End Sub

    Public Sub OnRead(ByVal pHandle As Integer)
        Dim index As UInteger

        ' Bytes are copied only when hidRead returns True. Byte 0 of the report is skipped.
        If (HIDDLLInterface.hidRead(pHandle, BufferIn(0))) Then
            For index = 1 To BufferInSize
                ' Every byte becomes one character, zero padding included, so a short reply still
                ' adds 64 characters.
                DataFromUSBWiFiConfig = DataFromUSBWiFiConfig + Convert.ToChar(BufferIn(index))
                DataFromUSBBootloader(index - 1) = BufferIn(index)
            Next
        End If
    End Sub

    '
    'Arrange data to be sent into USB OUT buffer, send it to HID layer
    Public Sub USBWriteWiFiConfig(ByVal DataToUSB As String)

        Dim DataLengthLocal As UInteger
        Dim NumberOfFramesInput As Decimal
        Dim DataAmountToSend As UInteger
        Dim Index As UInteger
        Dim DataToUSBVar As UInteger
        Dim InputDataCounter As UInteger

        '
        'Clear the receive string
        DataFromUSBWiFiConfig = ""

        '
        'Calculate the data length and number of frames to be sent into USB
        DataLengthLocal = DataToUSB.Length
        ' For example, 150 characters gives 150 / 64 = 2.34, rounded up to 3 frames. An empty
        ' string gives 0 frames, so nothing is sent.
        NumberOfFramesInput = Math.Ceiling((DataLengthLocal / BufferOutSize))

        '
        'For every frame prepare the USBBuffer and send it into USB
        For Index = 1 To Convert.ToUInt32(NumberOfFramesInput)

            '
            'Prepare the increment for data to be sent
            DataToUSBVar = ((Index - 1) * BufferOutSize)

            '
            'Calculate how much data is to be sent in this frame
            If (NumberOfFramesInput > Index) Then
                ' Every frame before the last one is full.
                DataAmountToSend = BufferOutSize
            Else
                ' A length that is an exact multiple, such as 128, makes the last frame a full 64
                ' bytes.
                If (DataLengthLocal Mod BufferOutSize = 0) Then
                    DataAmountToSend = BufferOutSize
                Else
                    ' With 150 characters, the third frame carries 150 mod 64 = 22 bytes.
                    DataAmountToSend = DataLengthLocal Mod BufferOutSize
                End If
            End If

            '
            'Clear the USB Buffer
            BufferOut(0) = 0
            ' Zeroing first makes a short last frame carry zero padding after its data.
            For InputDataCounter = 1 To BufferOutSize
                BufferOut(InputDataCounter) = 0
            Next InputDataCounter

            '
            'Fill the Uart 2 Rx Buffer
            For InputDataCounter = 1 To DataAmountToSend
                ' Frame 3 starts at character 128. A character above 255 makes Convert.ToByte
                ' throw OverflowException.
                BufferOut(InputDataCounter) = Convert.ToByte(DataToUSB.Chars(DataToUSBVar + InputDataCounter - 1))
            Next InputDataCounter

            Call HIDDLLInterface.hidWriteEx(VendorID, ProductID, BufferOut(0))
        Next Index
    End Sub

    '
    'Arrange data to be sent into USB OUT buffer and send it to HID layer
    Public Sub USBWriteBootload(ByVal DataToUSB As Byte())
        ' The loop runs from 0 to 6, which is 7 transactions of 64 bytes. DataToUSB must therefore
        ' hold at least 448 bytes.
        Dim NumberOfHidTransactions As UInteger = 6
        Dim HidTransactionsCounter As UInteger
        Dim BootFuncWriteLength As UInteger = &H40
        Dim InputDataCounter As UInteger

        '
        'For every HID transaction
        For HidTransactionsCounter = 0 To NumberOfHidTransactions

            '
            'Zero outh the USB Buffer
            BufferOut(0) = 0
            '
            'Fill the input buffer with data
            For InputDataCounter = 1 To BootFuncWriteLength
                ' For example, transaction 2 with counter 1 reads DataToUSB(128). All 64 data
                ' bytes are overwritten, so no clearing is needed.
                BufferOut(InputDataCounter) = DataToUSB(InputDataCounter - 1 + (HidTransactionsCounter * BootFuncWriteLength))
            Next InputDataCounter

            '
            'then call write
            Call HIDDLLInterface.hidWriteEx(VendorID, ProductID, BufferOut(0))
        Next HidTransactionsCounter
    End Sub
End Class

Public Class ApplicationState
    Public Shared VarFirmwareUpdateActive As Boolean = False
    Public Shared VarRouterSearchActive As Boolean = False
    Public Shared VarWifiConfigUsbStationOrApActive As Boolean = False
    Public Shared VarUSBCableConnected As Boolean = False

    Public Sub UpdateVisualElements()
        ' If any of the three activity flags is set, all four buttons are disabled. The cable flag
        ' is not checked.
        If VarFirmwareUpdateActive Or VarRouterSearchActive Or VarWifiConfigUsbStationOrApActive Then
            StartingForm.ButtonProgramFirmware.Enabled = False
        Else
            StartingForm.ButtonProgramFirmware.Enabled = True
        End If
        If VarFirmwareUpdateActive Or VarRouterSearchActive Or VarWifiConfigUsbStationOrApActive Then
            StartingForm.ButtonFindAP.Enabled = False
        Else
            StartingForm.ButtonFindAP.Enabled = True
        End If
        If VarFirmwareUpdateActive Or VarRouterSearchActive Or VarWifiConfigUsbStationOrApActive Then
            StartingForm.ButtonConfigureStationWifi.Enabled = False
        Else
            StartingForm.ButtonConfigureStationWifi.Enabled = True
        End If
        If VarFirmwareUpdateActive Or VarRouterSearchActive Or VarWifiConfigUsbStationOrApActive Then
            StartingForm.ButtonConfigureAPWifi.Enabled = False
        Else
            StartingForm.ButtonConfigureAPWifi.Enabled = True
        End If
    End Sub

    Public Property FirmwareUpdateActive As Boolean
        Get
            Return VarFirmwareUpdateActive
        End Get
        Set(ByVal value As Boolean)
            VarFirmwareUpdateActive = value
            Call UpdateVisualElements()
        End Set
    End Property

    Public Property WifiConfigUsbStationOrApActive As Boolean
        Get
            Return VarWifiConfigUsbStationOrApActive
        End Get
        Set(ByVal value As Boolean)
            VarWifiConfigUsbStationOrApActive = value
            Call UpdateVisualElements()
        End Set
    End Property

    Public Property RouterSearchActive As Boolean
        Get
            Return VarRouterSearchActive
        End Get
        Set(ByVal value As Boolean)
            VarRouterSearchActive = value
            Call UpdateVisualElements()
        End Set
    End Property

    Public Property USBCableConnected As Boolean
        Get
            Return VarUSBCableConnected
        End Get
        Set(ByVal value As Boolean)
            ' Unlike the other setters, this one does not refresh the buttons.
            VarUSBCableConnected = value
        End Set
    End Property
End Class
