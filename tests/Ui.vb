Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's forms the way the program does, on a thread with its own default forms,
''' and starts or plays the relay board.
''' </summary>
Module Ui

    Public ReadOnly StubDir As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/bin"))
    Public ReadOnly BoardPath As String = Environment.GetEnvironmentVariable("RCTRL_BOARD")

    Public ReadOnly Property Forms() As Remote_Ctrl.My.MyProject.MyForms
        Get
            Return Remote_Ctrl.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>
    ''' Runs body on a new thread, whose default forms are its own, then closes what it opened.
    ''' </summary>
    Sub RunUi(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim worker As New Thread(Sub()
                                     Try
                                         body()
                                     Catch ex As Exception
                                         failure = ex
                                     Finally
                                         CloseProgram()
                                     End Try
                                 End Sub)
        worker.SetApartmentState(ApartmentState.STA)
        worker.Start()
        If Not worker.Join(60000) Then Throw New TimeoutException("the forms did not finish")
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Sub ClearRegistry()
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\BrareVik\RCtrl", False)
        registryKeyValue = REGISTRY_KEY
        Log.flagDebug = False
    End Sub

    Private Sub CloseProgram()
        Dim connect As frmConnectRemoteCtrl = Forms.m_frmConnectRemoteCtrl
        If connect IsNot Nothing AndAlso connect.comm IsNot Nothing Then
            ' A poll under way when polling stops starts the timer again at its end.
            For i As Integer = 1 To 2
                connect.stopContinuosRxData()
                Pump(100)
            Next
            connect.comm.ClosePort()
        End If
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not f.InvokeRequired Then f.Close()
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Pumps the forms' messages until condition holds; False after the given seconds.
    ''' </summary>
    Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > deadline Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    Sub Pump(ByVal milliseconds As Integer)
        Dim deadline As Date = Date.Now.AddMilliseconds(milliseconds)
        Do While Date.Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' What a user's mouse does to a control: OnClick, OnDoubleClick or OnMouseLeave.
    ''' </summary>
    Sub Raise(ByVal target As Control, ByVal handler As String)
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {EventArgs.Empty})
    End Sub

    Function Colour(ByVal switch As PictureBox) As Color
        Return Color.FromArgb(CType(switch.Image, Bitmap).GetPixel(0, 0).ToArgb)
    End Function

    Function AllSwitches(ByVal expected As Color) As Boolean
        Return Forms.frmMain.switchArray.All(Function(p) Colour(p).ToArgb = expected.ToArgb)
    End Function

    ''' <summary>
    ''' Lines that the program logs while it runs.
    ''' </summary>
    Class LogLines
        Implements IDisposable
        Public ReadOnly Lines As New List(Of String)

        Sub New()
            AddHandler Log.logMsgEvt, AddressOf Add
        End Sub

        Private Sub Add(ByVal line As String, ByVal messageType As Integer)
            SyncLock Lines
                Lines.Add(line)
            End SyncLock
        End Sub

        Function Has(ByVal text As String) As Boolean
            SyncLock Lines
                Return Lines.Any(Function(l) l.EndsWith(" " & text))
            End SyncLock
        End Function

        Sub Dispose() Implements IDisposable.Dispose
            RemoveHandler Log.logMsgEvt, AddressOf Add
        End Sub
    End Class

    <DllImport("libc")> Private Function kill(ByVal pid As Integer, ByVal signal As Integer) As Integer
    End Function

    ''' <summary>
    ''' The board stand-in of stubs/, plugged in while this runs, with the lines it prints.
    ''' </summary>
    Class Board
        Implements IDisposable
        Private ReadOnly Lines As New List(Of String)
        Private ReadOnly process As Process

        Sub New()
            process = New Process With {.StartInfo = New ProcessStartInfo(IO.Path.Combine(StubDir, "rctrl-board")) With {.UseShellExecute = False, .RedirectStandardOutput = True}}
            AddHandler process.OutputDataReceived, Sub(s, e)
                                                       If e.Data IsNot Nothing Then SyncLock Lines : Lines.Add(e.Data) : End SyncLock
                                                   End Sub
            process.Start()
            process.BeginOutputReadLine()
            Dim deadline As Date = Date.Now.AddSeconds(10)
            Do Until Count("board plugged in") > 0 OrElse Date.Now > deadline
                Thread.Sleep(20)
            Loop
        End Sub

        ''' <summary>
        ''' How many printed lines start with text (a command, or "board ...").
        ''' </summary>
        Function Count(ByVal text As String) As Integer
            SyncLock Lines
                Return Lines.Where(Function(l) l.StartsWith(text)).Count
            End SyncLock
        End Function

        Function LastRelays() As String
            SyncLock Lines
                Return Lines.Last.Substring(Lines.Last.Length - 8)
            End SyncLock
        End Function

        Sub Unplug()
            If process.HasExited Then Exit Sub
            kill(process.Id, 15)
            process.WaitForExit(5000)
        End Sub

        Sub Dispose() Implements IDisposable.Dispose
            Unplug()
        End Sub
    End Class

End Module
