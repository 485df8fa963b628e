''' <summary>
''' Reads an Intel HEX file and cuts its firmware image into the 448-byte packets that
''' BootloadWorker sends. The image runs from address 0 to the last data byte, gaps are &HFF.
''' Packet layout, 448 bytes each, unused bytes &HFF, numbers low byte first:
'''   InfoPacket:  byte 0 InfoPacketMark, bytes 1-2 TotalPacketsAmount, bytes 3-4 PagesAmount
'''   StartPacket: byte 0 EraseCommand, bytes 1-2 PagesAmount
'''   DataPackets: the image from FLASH 0x0000 on, one 448-byte slice a packet, the last padded with &HFF
''' </summary>
Public Class BootloadFileParser
    Public Const PacketSize As Integer = 448
    Public Const FlashPageSize As Integer = 1024
    Public Const InfoPacketMark As Byte = &H49
    Public Const EraseCommand As Byte = &H45

    Public InfoPacket(PacketSize - 1) As Byte
    Public StartPacket(PacketSize - 1) As Byte
    Public DataPackets(,) As Byte
    ''' <summary>
    ''' Info, start, data packets and the closing info packet.
    ''' </summary>
    Public TotalPacketsAmount As Integer = 0
    Public PagesAmount As Integer = 0

    '
    'Parse the hex file lines; throws on a malformed or corrupt line, or a file without data or end record
    Public Sub OpenHexFile(ByVal Lines As List(Of String))
        Dim Image As New Dictionary(Of Integer, Byte)
        Dim BaseAddress As Integer = 0
        Dim EndFound As Boolean = False
        Dim ImageLength As Integer = 0

        For Each Line As String In Lines
            Line = Line.Trim()
            If Not Line.StartsWith(":") Or Line.Length < 11 Or Line.Length Mod 2 = 0 Then
                Throw New FormatException("Malformed hex record: " + Line)
            End If
            Dim Record((Line.Length - 1) \ 2 - 1) As Byte
            Dim Checksum As Integer = 0
            For i As Integer = 0 To Record.Length - 1
                Record(i) = Convert.ToByte(Line.Substring(1 + i * 2, 2), 16)
                Checksum += Record(i)
            Next
            If Record.Length <> Record(0) + 5 Or (Checksum And &HFF) <> 0 Then
                Throw New FormatException("Corrupt hex record: " + Line)
            End If

            Select Case Record(3)
                Case 0
                    For i As Integer = 0 To Record(0) - 1
                        Image(BaseAddress + Record(1) * 256 + Record(2) + i) = Record(4 + i)
                    Next
                Case 1
                    EndFound = True
                    Exit For
                Case 2
                    BaseAddress = (Record(4) * 256 + Record(5)) * 16
                Case 4
                    BaseAddress = (Record(4) * 256 + Record(5)) * 65536
                Case 3, 5
                Case Else
                    Throw New FormatException("Unknown hex record type: " + Line)
            End Select
        Next
        If Image.Count = 0 Or Not EndFound Then
            Throw New FormatException("Hex file holds no data or no end record.")
        End If

        For Each Address As Integer In Image.Keys
            ImageLength = Math.Max(ImageLength, Address + 1)
        Next
        Dim DataPacketsAmount As Integer = (ImageLength + PacketSize - 1) \ PacketSize
        Dim NewDataPackets(DataPacketsAmount - 1, PacketSize - 1) As Byte
        For Address As Integer = 0 To DataPacketsAmount * PacketSize - 1
            NewDataPackets(Address \ PacketSize, Address Mod PacketSize) = If(Image.ContainsKey(Address), Image(Address), &HFF)
        Next

        DataPackets = NewDataPackets
        PagesAmount = (ImageLength + FlashPageSize - 1) \ FlashPageSize
        TotalPacketsAmount = DataPacketsAmount + 3
        For i As Integer = 0 To PacketSize - 1
            InfoPacket(i) = &HFF
            StartPacket(i) = &HFF
        Next
        InfoPacket(0) = InfoPacketMark
        InfoPacket(1) = TotalPacketsAmount And &HFF
        InfoPacket(2) = TotalPacketsAmount >> 8 And &HFF
        InfoPacket(3) = PagesAmount And &HFF
        InfoPacket(4) = PagesAmount >> 8 And &HFF
        StartPacket(0) = EraseCommand
        StartPacket(1) = PagesAmount And &HFF
        StartPacket(2) = PagesAmount >> 8 And &HFF
    End Sub
End Class
