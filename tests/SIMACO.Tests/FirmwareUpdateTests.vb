Imports System.IO
Imports System.Reflection

''' <summary>
''' Builds Intel HEX files in memory and checks the packets the parser builds from them, then runs
''' firmware updates through the form against the board file and checks its flash copy.
''' </summary>
Public Class FirmwareUpdateTests

    ''' <summary>
    ''' Builds one record as length, address high byte, address low byte, type, data and checksum.
    ''' Example: Record(1, 0) has bytes 0, 0, 0, 1, which sum to 1, so the checksum is 255 and the
    ''' line is ":00000001FF".
    ''' </summary>
    Private Shared Function Record(ByVal Type As Byte, ByVal Address As Integer, ByVal ParamArray Data As Byte()) As String
        Dim Bytes As New List(Of Byte) From {CByte(Data.Length), CByte(Address >> 8), CByte(Address And &HFF), Type}
        Bytes.AddRange(Data)
        ' Mod binds tighter than minus, so this is 256 minus (sum Mod 256); the outer Mod turns a
        ' sum of 0 into checksum 0 instead of 256.
        Bytes.Add(CByte((256 - Bytes.Sum(Function(b) CInt(b)) Mod 256) Mod 256))
        Return ":" & String.Concat(Bytes.Select(Function(b) b.ToString("X2")))
    End Function

    ''' <summary>
    ''' 1000 bytes from address 0 in 16-byte records, then 4 bytes at &H410 through a segment address.
    ''' </summary>
    Private Shared Function HexFile(ByRef Image As Byte()) As List(Of String)
        ' An extended linear address record of 0 leaves the parser's base address at 0.
        Dim Lines As New List(Of String) From {Record(4, 0, 0, 0)}
        ' The byte values change from one address to the next and stay under 251, so each value
        ' fits in a byte and any shifted byte shows up in the comparisons.
        Image = Enumerable.Range(0, 1000).Select(Function(i) CByte((i * 7 + 3) Mod 251)).ToArray()
        For Address As Integer = 0 To 999 Step 16
            ' The last record starts at 992 and takes Min(16, 8) = 8 bytes, ending at 999.
            Lines.Add(Record(0, Address, Image.Skip(Address).Take(Math.Min(16, 1000 - Address)).ToArray()))
        Next
        ' A segment address of &H0040 times 16 gives a base of &H400, so the record offset &H10
        ' that follows lands at &H410.
        Lines.Add(Record(2, 0, &H0, &H40))
        Lines.Add(Record(0, &H10, 1, 2, 3, 4))
        ' The parser accepts a type 5 record but stores nothing from it, so it must leave the
        ' image unchanged.
        Lines.Add(Record(5, 0, 0, 0, 0, 0))
        Lines.Add(Record(1, 0))
        Return Lines
    End Function

    <Fact>
    Public Sub ParserCutsTheImageIntoPackets()
        Dim Image As Byte() = Nothing
        Dim Parser As New SIMACO.BootloadFileParser
        Parser.OpenHexFile(HexFile(Image))

        ' Image 0 to &H413: 1044 bytes, 3 data packets, 2 pages of 1024 bytes.
        Assert.Equal(6, Parser.TotalPacketsAmount)
        Assert.Equal(2, Parser.PagesAmount)
        ' Packet 2 starts at address 2 * 448 = 896, so address 999 sits at index 103 of that
        ' packet.
        Assert.Equal(Image(999), Parser.DataPackets(2, 999 - 896))
        ' Addresses 1000 to &H40F are never written, so they read as the gap filler &HFF.
        Assert.Equal(&HFF, Parser.DataPackets(2, 1000 - 896))
        ' &H410 is 1040, which is index 144 in packet 2; bytes 1040 to 1043 hold 1 to 4, and 1044
        ' lies past the image end, so it is padding.
        Assert.Equal({1, 2, 3, 4, 255}, Enumerable.Range(&H410 - 896, 5).Select(Function(i) CInt(Parser.DataPackets(2, i))))
        ' The info packet holds the mark &H49, then the total of 3 data packets plus 3 = 6, low
        ' byte first, then 2 pages.
        Assert.Equal({&H49, 6, 0, 2, 0, 255}, Parser.InfoPacket.Take(6).Select(Function(b) CInt(b)))
        Assert.Equal({&H45, 2, 0, 255}, Parser.StartPacket.Take(4).Select(Function(b) CInt(b)))

        ' A new load replaces all that the last one built.
        Parser.OpenHexFile(New List(Of String) From {Record(0, 0, 9), Record(1, 0)})
        ' A single byte at address 0 gives an image length of 1, so one data packet and a total of
        ' 1 + 3 = 4.
        Assert.Equal(4, Parser.TotalPacketsAmount)
        Assert.Equal(1, Parser.DataPackets.GetLength(0))
    End Sub

    <Fact>
    Public Sub ParserRejectsCorruptAndIncompleteFiles()
        Dim Image As Byte() = Nothing
        Dim Parser As New SIMACO.BootloadFileParser
        Dim BadChecksum As List(Of String) = HexFile(Image)
        ' Overwrites the last two hex digits, which are the checksum, of the second data record
        ' with 00.
        BadChecksum(3) = BadChecksum(3).Substring(0, BadChecksum(3).Length - 2) & "00"
        Assert.ThrowsAny(Of Exception)(Sub() Parser.OpenHexFile(BadChecksum))
        Dim BadLength As List(Of String) = HexFile(Image)
        ' Eleven characters hold five bytes, but the length byte still says 16, so the length
        ' check fails because 5 <> 16 + 5.
        BadLength(3) = BadLength(3).Substring(0, 11)
        Assert.ThrowsAny(Of Exception)(Sub() Parser.OpenHexFile(BadLength))
        ' The first ten lines hold data but no end record.
        Assert.ThrowsAny(Of Exception)(Sub() Parser.OpenHexFile(HexFile(Image).Take(10).ToList()))
        ' An end record alone leaves the image empty.
        Assert.ThrowsAny(Of Exception)(Sub() Parser.OpenHexFile(New List(Of String) From {Record(1, 0)}))
    End Sub

    Private Shared Sub LoadIntoForm(ByVal Lines As List(Of String))
        ' Takes the form's private parser through reflection and loads it directly, without the
        ' file dialog; setting HexFileLoaded then lets the program button pass its load check.
        Dim Parser As SIMACO.BootloadFileParser = GetType(SIMACO.StartingForm).GetField("MyBootloadFileParser", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form())
        Parser.OpenHexFile(Lines)
        OnForm(Sub() Form().HexFileLoaded = True)
    End Sub

    ''' <summary>
    ''' Picks the file in the program's own open dialog, reached through the fields of Mono's dialog.
    ''' </summary>
    Private Shared Sub ChooseInForm(ByVal FileName As String)
        ' BeginInvoke, because the click handler stays blocked while the dialog is open.
        Form().BeginInvoke(Sub() Form().ButtonChooseHexFile_Click(Nothing, EventArgs.Empty))
        Dim Dialog As Object = Nothing
        WaitFor(Function()
                    Dim Shown As Form = OnForm(Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot Form()))
                    ' The dialog's window is the first open form other than the main one, and its
                    ' non-public "owner" field gives the FileDialog; the wait repeats until both
                    ' exist.
                    If Shown IsNot Nothing Then Dialog = Shown.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Shown)
                    Return Dialog IsNot Nothing
                End Function)
        Dim Field As Func(Of String, Object) = Function(Name) GetType(FileDialog).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialog)
        ' Into the file's folder first: the folder the dialog remembers from an earlier run may be gone.
        OnForm(Sub()
                   ' Types each text into the name box and confirms it with the open button: the
                   ' folder first, then the full file name.
                   For Each Text As String In {Path.GetDirectoryName(FileName), FileName}
                       CType(Field("fileNameComboBox"), ComboBox).Text = Text
                       CType(Field("openSaveButton"), Button).PerformClick()
                   Next
               End Sub)
        ' The label showing the file's name is the sign that the handler accepted the chosen file.
        WaitFor(Function() OnForm(Function() Form().LabelHexFileName.Text = Path.GetFileName(FileName)))
    End Sub

    <Fact>
    Public Sub ProgrammingWritesTheImageIntoTheBoardFlash()
        Dim Image As Byte() = Nothing
        ' The version line "45" is expected to show as v.4.5, which this update accepts.
        PlugBoard("mode bootloader", "bootloader_version 45")
        File.WriteAllLines(BoardFile & ".hex", HexFile(Image))
        ChooseInForm(BoardFile & ".hex")
        ' The chosen file has been closed again, so it can be opened alone.
        File.Open(BoardFile & ".hex", FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
        Dim Progress As New List(Of Integer)
        OnForm(Sub() Form().ButtonProgramFirmware_Click(Nothing, EventArgs.Empty))
        WaitFor(Function()
                    ' Samples the bar on each poll, so Progress holds the values seen while the
                    ' update ran.
                    Progress.Add(OnForm(Function() Form().ProgressBar.Value))
                    Return InfoText().Contains("Firmware update failed.") Or InfoText().Contains("Firmware was updated successfully.")
                End Function)

        Assert.Contains("Bootloader version: v.4.5", InfoText())
        Assert.Contains("Firmware was updated successfully.", InfoText())
        ' At least one sample strictly between 0 and 100 shows that the bar moved during the run,
        ' and was not seen only at its ends.
        Assert.Contains(Progress, Function(Value) Value > 0 And Value < 100)
        Dim Flash As Byte() = File.ReadAllBytes(BoardFile & ".flash")
        Assert.Equal(Image, Flash.Take(1000))
        ' Both the first record run and the segment-addressed bytes at &H410 must reach the flash
        ' at their image addresses.
        Assert.Equal({1, 2, 3, 4}, Flash.Skip(&H410).Take(4).Select(Function(b) CInt(b)))
    End Sub

    <Fact>
    Public Sub IncompatibleBootloaderFailsAfterThreeTries()
        Dim Image As Byte() = Nothing
        ' With version 52 the update must fail after its tries, and the info window names the
        ' version and the incompatibility.
        PlugBoard("mode bootloader", "bootloader_version 52")
        LoadIntoForm(HexFile(Image))
        OnForm(Sub() Form().ButtonProgramFirmware_Click(Nothing, EventArgs.Empty))
        WaitFor(Function() InfoText().Contains("Firmware update failed."))

        Assert.Contains("Bootloader version: v.5.2", InfoText())
        Assert.Contains("versions are incopatible", InfoText())
        ' PlugBoard deleted any earlier flash file, so its absence shows that nothing was written.
        Assert.False(File.Exists(BoardFile & ".flash"))
        ' An enabled choose button shows that the form left its busy state after the failure.
        WaitFor(Function() OnForm(Function() Form().ButtonChooseHexFile.Enabled))
    End Sub
End Class
