Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program once through its own entry point, on a thread of its own, with the stand-in
''' board of stubs/ (BOARD_FILE) and the IP lookup stand-in as its proxy. Test code touches the
''' form on the form's thread.
''' </summary>
Public Module TestProgram
    ''' <summary>
    ''' Named after the process id, so separate test runs do not share files; the ".log", ".flash"
    ''' and ".hex" files sit beside BoardFile.
    ''' </summary>
    Public ReadOnly BoardFile As String = Path.Combine(Path.GetTempPath(), "simaco-tests-" & Process.GetCurrentProcess().Id)
    Public ReadOnly StubsFolder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/bin"))
    Private MainForm As SIMACO.StartingForm

    Public Function Form() As SIMACO.StartingForm
        ' Started only on the first call; the environment variables are set before the entry point
        ' runs, so the program sees them from its start.
        If MainForm Is Nothing Then
            Environment.SetEnvironmentVariable("BOARD_FILE", BoardFile)
            Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & StartCheckIp())
            ' Runs the program's own entry point with no arguments on an STA thread, as Windows
            ' Forms needs; as a background thread it does not keep the test process alive.
            Dim UIThread As New Thread(Sub() GetType(SIMACO.StartingForm).Assembly.EntryPoint.Invoke(Nothing, {New String() {}}))
            UIThread.SetApartmentState(ApartmentState.STA)
            UIThread.IsBackground = True
            UIThread.Start()
            ' Invoke needs a window handle, so the wait lasts until the form exists and its handle
            ' is created.
            WaitFor(Function() Application.OpenForms("StartingForm") IsNot Nothing AndAlso Application.OpenForms("StartingForm").IsHandleCreated)
            MainForm = Application.OpenForms("StartingForm")
        End If
        Return MainForm
    End Function

    Public Function FreePort() As Integer
        ' Port 0 lets the system pick a free port; the listener is stopped at once, so the port is
        ' only free at that moment.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
    End Function

    Private Function StartCheckIp() As Integer
        Dim Port As Integer = FreePort()
        ' Runs checkip's entry point inside this process on a background thread; the wait retries
        ' a TCP connect until the listener accepts, so the proxy is up before the program starts.
        Dim CheckIp As New Thread(Sub() Reflection.Assembly.LoadFrom(Path.Combine(StubsFolder, "checkip/checkip.exe")).EntryPoint.Invoke(Nothing, {New String() {Port.ToString()}}))
        CheckIp.IsBackground = True
        CheckIp.Start()
        WaitFor(Function()
                    Try
                        Using Client As New TcpClient("127.0.0.1", Port)
                        End Using
                        Return True
                    Catch
                        Return False
                    End Try
                End Function)
        Return Port
    End Function

    Public Function OnForm(Of T)(ByVal Action As Func(Of T)) As T
        ' Invoke runs the function on the form's thread and waits for it; the result comes back as
        ' Object and is cast to T.
        Return CType(Form().Invoke(Action), T)
    End Function

    Public Sub OnForm(ByVal Action As Action)
        Form().Invoke(Action)
    End Sub

    ''' <summary>
    ''' Checks every 50 ms until the deadline (30 s by default) and throws TimeoutException after
    ''' it.
    ''' </summary>
    Public Sub WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 30)
        Dim Deadline As DateTime = DateTime.Now.AddSeconds(Seconds)
        Do Until Condition()
            If DateTime.Now > Deadline Then
                Throw New TimeoutException("Condition not met in " & Seconds & " s.")
            End If
            Thread.Sleep(50)
        Loop
    End Sub

    Public Function InfoText() As String
        Return OnForm(Function() Form().TextBoxBootloadInfo.Text)
    End Function

    ''' <summary>
    ''' Plugs the stand-in board in with these lines, clears its log and the info window.
    ''' </summary>
    Public Sub PlugBoard(ByVal ParamArray Lines As String())
        ' Starts the program first, so BOARD_FILE is set before the board file appears.
        Form()
        ' Deletes the previous test's log and flash, so the checks see only this test's traffic.
        File.Delete(BoardFile & ".log")
        File.Delete(BoardFile & ".flash")
        File.WriteAllLines(BoardFile, Lines)
        ' Polls a new ApplicationState until it reports the cable, and only then clears the info
        ' window, so lines written at plug-in are gone.
        WaitFor(Function() New SIMACO.ApplicationState().USBCableConnected)
        OnForm(Sub() Form().TextBoxBootloadInfo.Clear())
    End Sub

    Public Sub UnplugBoard()
        ' Removing the board file is what unplugs the board.
        File.Delete(BoardFile)
        WaitFor(Function() Not New SIMACO.ApplicationState().USBCableConnected)
    End Sub

    Public Function BoardLog() As String
        ' Returns an empty string when the board wrote no log, which is what the "sends nothing"
        ' check compares against.
        Return If(File.Exists(BoardFile & ".log"), File.ReadAllText(BoardFile & ".log"), "")
    End Function
End Module
