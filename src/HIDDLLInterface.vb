''' <summary>
''' The interface to mcHID.dll, the HID library that talks to the board. The library posts
''' WM_HID_EVENT to the window given to Connect; the listener on that window hands each event to
''' MyUSB.
''' </summary>
Public Module HIDDLLInterface

    Public MyUSB As USB = New USB

    Private Const WM_APP As Integer = &H8000
    Private Const WM_HID_EVENT As Integer = WM_APP + 200
    Private Const NOTIFY_PLUGGED As Integer = 1
    Private Const NOTIFY_UNPLUGGED As Integer = 2
    Private Const NOTIFY_CHANGED As Integer = 3
    Private Const NOTIFY_READ As Integer = 4

    Private HIDListener As HIDWindowListener

    '
    'mcHID.dll. The buffers are handed over as their first byte ByRef, so the library gets the whole buffer
    Private Declare Function Connect Lib "mcHID.dll" (ByVal pHostWin As IntPtr) As Boolean
    Private Declare Function Disconnect Lib "mcHID.dll" () As Boolean
    Public Declare Function hidGetHandle Lib "mcHID.dll" Alias "GetHandle" (ByVal pVendorID As Integer, ByVal pProductID As Integer) As Integer
    Public Declare Function hidGetVendorID Lib "mcHID.dll" Alias "GetVendorID" (ByVal pHandle As Integer) As Integer
    Public Declare Function hidGetProductID Lib "mcHID.dll" Alias "GetProductID" (ByVal pHandle As Integer) As Integer
    Public Declare Sub hidSetReadNotify Lib "mcHID.dll" Alias "SetReadNotify" (ByVal pHandle As Integer, ByVal pValue As Boolean)
    Public Declare Function hidRead Lib "mcHID.dll" Alias "Read" (ByVal pHandle As Integer, ByRef pData As Byte) As Boolean
    Public Declare Function hidWriteEx Lib "mcHID.dll" Alias "WriteEx" (ByVal pVendorID As Integer, ByVal pProductID As Integer, ByRef pData As Byte) As Boolean

    '
    'Connect to the HID library and listen to the messages it posts to the form
    Public Function ConnectToHID(ByVal pHostForm As Form) As Boolean
        HIDListener = New HIDWindowListener
        HIDListener.AssignHandle(pHostForm.Handle)
        Return Connect(pHostForm.Handle)
    End Function

    Public Function DisconnectFromHID() As Boolean
        DisconnectFromHID = Disconnect()
        HIDListener.ReleaseHandle()
    End Function

    Private Class HIDWindowListener
        Inherits NativeWindow

        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = WM_HID_EVENT Then
                Select Case m.WParam.ToInt32
                    Case NOTIFY_PLUGGED
                        MyUSB.OnPlugged(m.LParam.ToInt32)
                    Case NOTIFY_UNPLUGGED
                        MyUSB.OnUnplugged(m.LParam.ToInt32)
                    Case NOTIFY_CHANGED
                        MyUSB.OnChanged()
                    Case NOTIFY_READ
                        MyUSB.OnRead(m.LParam.ToInt32)
                End Select
            End If
            MyBase.WndProc(m)
        End Sub
    End Class
End Module
