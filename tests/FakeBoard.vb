Imports System.Runtime.InteropServices
Imports System.Threading

''' <summary>
''' A board that answers each command as the test says, published where the board stand-in
''' would be, so that the Windows API stand-in lists it. It records the commands it gets.
''' </summary>
Class FakeBoard
    Implements IDisposable

    ''' <summary>
    ''' libc pseudo-terminal calls: the test keeps the master side, and the slave side is linked at
    ''' BoardPath for the code under test to open.
    ''' </summary>
    <DllImport("libc")> Private Shared Function posix_openpt(ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function grantpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function unlockpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function ptsname(ByVal fd As Integer) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function open(ByVal path As String, ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function tcgetattr(ByVal fd As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Shared Sub cfmakeraw(ByVal termios As Byte())
    End Sub
    <DllImport("libc")> Private Shared Function tcsetattr(ByVal fd As Integer, ByVal action As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Shared Function read(ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function write(ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function close(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function symlink(ByVal target As String, ByVal link As String) As Integer
    End Function
    <DllImport("libc")> Private Shared Function unlink(ByVal path As String) As Integer
    End Function

    ''' <summary>
    ''' O_NONBLOCK on the master makes read return at once when no bytes wait, which Serve handles
    ''' by sleeping.
    ''' </summary>
    Private Const O_RDWR As Integer = 2, O_NOCTTY As Integer = &H100, O_NONBLOCK As Integer = &H800
    ''' <summary>
    ''' Written by the Serve thread and read through Count, both under a lock on this list.
    ''' </summary>
    Public ReadOnly Commands As New List(Of String)
    Private ReadOnly answer As Func(Of String, String)
    Private ReadOnly master, slave As Integer
    Private ReadOnly server As Thread
    Private running As Boolean = True

    ''' <summary>
    ''' answer gives the text sent back for a command (CR included), or Nothing for no answer.
    ''' </summary>
    Sub New(ByVal answer As Func(Of String, String))
        Me.answer = answer
        master = posix_openpt(O_RDWR Or O_NOCTTY Or O_NONBLOCK)
        grantpt(master)
        unlockpt(master)
        Dim terminal As String = Marshal.PtrToStringAnsi(ptsname(master))
        Dim termios(63) As Byte
        ' grantpt and unlockpt must come before the slave is opened; the slave is made raw so CR
        ' and control bytes pass through unaltered.
        slave = open(terminal, O_RDWR Or O_NOCTTY)
        tcgetattr(slave, termios)
        cfmakeraw(termios)
        tcsetattr(slave, 0, termios)
        ' The old link is removed first because symlink fails when the name already exists.
        unlink(BoardPath)
        symlink(terminal, BoardPath)
        server = New Thread(AddressOf Serve) With {.IsBackground = True}
        server.Start()
    End Sub

    ''' <summary>
    ''' A record as the board frames it: ':', type, length (little-endian), data, CR.
    ''' </summary>
    Shared Function Record(ByVal type As Integer, ByVal data As String) As String
        ' Record(1, "10000000") gives ":", ChrW(1), ChrW(9), ChrW(0), "10000000", CR: the low
        ' length byte is the data length plus one, the high byte always zero.
        Return ":" & ChrW(type) & ChrW(data.Length + 1) & ChrW(0) & data & vbCr
    End Function

    Function Count(ByVal command As String) As Integer
        SyncLock Commands
            Return Commands.Where(Function(c) c = command).Count
        End SyncLock
    End Function

    ''' <summary>
    ''' Works in 65-byte reports: byte 0 is skipped and the command is the text of bytes 1 to 64 up
    ''' to the first CR or NUL, so ":99" &amp; vbCr is recorded as ":99".
    ''' </summary>
    Private Sub Serve()
        Dim report(64) As Byte, chunk(64) As Byte, got As Integer = 0
        Do While running
            ' Asking for 65 - got bytes keeps a read from running into the next report; partial
            ' reads accumulate until the report is full.
            Dim n As Integer = read(master, chunk, New IntPtr(65 - got)).ToInt32
            If n <= 0 Then
                Thread.Sleep(5)
                Continue Do
            End If
            Array.Copy(chunk, 0, report, got, n)
            got += n
            If got < 65 Then Continue Do
            got = 0
            Dim command As String = Text.Encoding.ASCII.GetString(report, 1, 64).Split(ChrW(13), ChrW(0))(0)
            SyncLock Commands
                Commands.Add(command)
            End SyncLock
            ' The reply goes out as one 65-byte report with byte 0 zero and the text from byte 1;
            ' code page 28591 turns each character below 256, such as ChrW(9), into one byte, and
            ' a reply must fit in 64 characters.
            Dim reply As String = answer(command)
            If reply IsNot Nothing Then
                Dim output(64) As Byte
                Text.Encoding.GetEncoding(28591).GetBytes(reply, 0, reply.Length, output, 1)
                write(master, output, New IntPtr(65))
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Serve is joined before the descriptors close, so its loop never reads a closed descriptor;
    ''' it stops after its current read or 5 ms sleep.
    ''' </summary>
    Sub Dispose() Implements IDisposable.Dispose
        running = False
        server.Join()
        unlink(BoardPath)
        close(slave)
        close(master)
    End Sub

End Class
