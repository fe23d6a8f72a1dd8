' Manages the connection to an RCtrl board over HID and shows its progress in a small form. Load
' creates the SerialHID link and starts a one-shot timer, and the timer's tick makes the first
' call to tryToConnect. tryToConnect uses testHid, which sends the ID command and parses the
' reply, then requests control with an acknowledged command. myStatus is shared by these paths,
' the Retry loop and the connection-lost handler, which sets it offline and forwards the notice to
' subscribers of connectionLost. The send and receive helpers are the public way other code
' exchanges text and byte reports with the board.
Imports System.Windows.Forms

Public Class frmConnectRemoteCtrl

    ' local constants
    Const CONNECT_RETRIES As Integer = 5

    ' serial port constants 
    Public Const PURGE_RX As Integer = 1
    Public Const PURGE_TX As Integer = 2

    ' local variables
    Private myStatus As Integer        ' 0 = port is closed
    ' 1 = port has been opened
    ' 2 = port is in use

    Public WithEvents comm As SerialHID
    Event connectionLost(ByVal sender As Object, ByVal myStatusStr As Object)    ' comunication with board lost

    Private Sub frmConnect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.Resources.serialPort
        lblAuthor.Text = STR_ID & " v" & CURRENT_SW
        ProgressBar1.Visible = False

        'show correct info
        Log.logMsg(Log.MessageType.INFO, "CON: loading drive: [HID].")
        ' The handler is attached right after creating the link, so a lost connection reported by
        ' SerialHID always reaches myThreadConnectionLost.
        comm = New SerialHID
        AddHandler comm.ThreadConnectionLost, AddressOf myThreadConnectionLost
        ' The timer is enabled instead of connecting here, so the first attempt runs from the
        ' message loop after Load has returned.
        tmrConnect.Enabled = True

    End Sub

    Public Sub tryToConnect()
        Me.Cursor = Cursors.WaitCursor

        '  test HID
        If Not testHid() Then
            lblMessage.Text = "RCtrl unit not found."
            myStatus = onLineStatus.offLine
            ' On failure the UI thread blocks for one second, which spaces out the attempts made
            ' by the Retry loop.
            Beep()
            System.Threading.Thread.Sleep(1000)

        Else
            ' found R.Ctrl retrieve version
            If testFwVersion() Then
                lblMessage.Text = "RCtrl unit found."
                ' Once the board is identified, the take-control command is sent with an ACK
                ' handshake, and tmrVisible later hides the form so the message stays visible for
                ' a moment.
                sendAck(CMD_TAKECONTROL)
                tmrVisible.Enabled = True

            Else
                lblMessage.Text = "RCtrl firmware is incompatible."
                tmrVisible.Enabled = True

            End If
            ' onLine is set even when the firmware is incompatible, so Retry stops looping in
            ' that case too.
            myStatus = onLineStatus.onLine

        End If

        Me.Cursor = Cursors.Default

    End Sub

    Private Function testHid() As Boolean
        Dim rxStr As String

        ' inProgress lasts only during this call, because every path below ends by setting either
        ' onLine or offLine.
        myStatus = onLineStatus.inProgress

        ' port into able to open
        Try
            If comm.FindTheHid() Then
                ' board found
                Log.logMsg(Log.MessageType.INFO, "CON: read ID msg on port " & "[HID" & "].")
                ' sendAndReceive returns "" after its retries, and that fails the STR_ID check
                ' below.
                rxStr = sendAndReceive(CMD_ID)

                If InStr(rxStr, STR_ID, CompareMethod.Text) > 0 Then
                    ' The reply has a fixed layout: the firmware version is characters 19 to 23
                    ' and the board name, logged below, is characters 8 to 17.
                    CommonRCtrl.versionFW = Mid(rxStr, 19, 5)
                    CommonRCtrl.descrFW = DESC_ID
                    Log.logMsg(Log.MessageType.INFO, "CON: board [" & Mid(rxStr, 8, 10) & "] [" & CommonRCtrl.versionFW & "] FOUND on port [HID].")
                    myStatus = onLineStatus.onLine
                    Return True
                Else
                    Log.logMsg(Log.MessageType.WARNING, "CON: board not recognized, got [" & rxStr & "].")
                    myStatus = onLineStatus.offLine
                    Return False
                End If
            Else
                Log.logMsg(Log.MessageType.INFO, "CON: *** NO board FOUND ***.")
                CommonRCtrl.descrFW = ""
                myStatus = onLineStatus.offLine
                Return False
            End If

        Catch ex As Exception
            ' Any exception thrown while finding or talking to the device counts as offline.
            ' descrFW is cleared here and when no board is found, but not when a board replies
            ' with an unrecognized ID.
            myStatus = onLineStatus.offLine
            Log.logMsg(Log.MessageType.INFO, "CON: testHid exception [" & ex.Message & "].")
            CommonRCtrl.descrFW = ""
            Return False
        End Try

    End Function

    Private Function testFwVersion() As Boolean
        ' check if this is the correct version
        Return True
    End Function

    ''' <summary>
    ''' Marks the link offline first, so status already reads offline when subscribers of
    ''' connectionLost run.
    ''' </summary>
    Private Sub myThreadConnectionLost(ByVal sender As Object, ByVal status As String)
        myStatus = onLineStatus.offLine

        ' connectionLostEvent is the backing delegate VB creates for connectionLost, and it is
        ' Nothing when there are no subscribers.
        Raise(connectionLostEvent, New Object() {sender, status})
    End Sub

    ''' <summary>
    ''' Calls each handler separately. If a handler's target is an ISynchronizeInvoke, such as a
    ''' form, and needs marshalling, the call is queued to that target's thread with BeginInvoke and
    ''' does not wait. Otherwise it runs at once on the calling thread.
    ''' </summary>
    Public Shared Sub Raise(ByVal [event] As [Delegate], ByVal data() As Object)
        If Not [event] Is Nothing Then
            For Each handler As [Delegate] In [event].GetInvocationList()
                Dim syncInvoke As System.ComponentModel.ISynchronizeInvoke = _
                    TryCast(handler.Target, System.ComponentModel.ISynchronizeInvoke)
                If (Not (syncInvoke) Is Nothing AndAlso syncInvoke.InvokeRequired) Then
                    syncInvoke.BeginInvoke(handler, data)
                Else
                    handler.DynamicInvoke(data)
                End If
            Next
        End If
    End Sub

    Public Function sendAck(ByVal msg As String) As Boolean
        ' the board must respond with the same char sent (if OK) - ACK
        Dim rxStr As String = ""
        Dim retryN As Integer

        Log.logMsg(Log.MessageType.SENT, "CON: SendACK [" & msg & "].")

        ' Each attempt sends and then reads one report. A failed send skips the read, and success
        ' requires the decoded reply to equal ":ACK " exactly, trailing space included.
        For retryN = 1 To RETRY_MAX
            If comm.SendOutputReports(CommonFunctions.StrToByteArray(msg)) Then
                rxStr = CommonFunctions.BufferToMsg(comm.ReadInputReports(False))
                If rxStr = ":ACK " Then
                    Log.logMsg(Log.MessageType.RECEIVED, "CON: SendACK received [" & rxStr & "].")
                    Return True
                End If
            End If
            Log.logMsg(Log.MessageType.WARNING, "CON: SendACK retry [" & retryN.ToString & "].")
        Next

        Log.logMsg(Log.MessageType.WARNING, "CON: SendACK missed ACK.")
        Return False

    End Function

    Public Function sendCMD(ByVal msg As String) As Boolean
        ' just send command
        Log.logMsg(Log.MessageType.SENT, "CON: SendCMD [" & msg & "].")
        Return comm.SendOutputReports(CommonFunctions.StrToByteArray(msg))
    End Function

    Public Function sendAndReceive(ByVal msg As String) As String
        Dim rxStr As String = ""
        Dim retryN As Integer

        Log.logMsg(Log.MessageType.SENT, "CON: Send&Receive [" & msg & "].")

        ' Any non-empty reply ends the loop, whatever its content, so checking the reply is left
        ' to the caller.
        For retryN = 1 To RETRY_MAX
            comm.SendOutputReports(CommonFunctions.StrToByteArray(msg))
            rxStr = CommonFunctions.BufferToMsg(comm.ReadInputReports(False))
            ' check if we got something
            If rxStr <> "" Then
                ' some message has arrived
                Log.logMsg(Log.MessageType.RECEIVED, "CON: Send&Receive received [" & rxStr & "].")
                Return rxStr
            End If
            Log.logMsg(Log.MessageType.WARNING, "CON: Send&Receive retry [" & retryN.ToString & "].")
        Next

        Log.logMsg(Log.MessageType.RECEIVED, "CON: [HID] Send&Receive timeout, no msg received.")
        Return ""

    End Function

    Public Function sendBuffer(ByVal cmd As String, ByVal buffer As Byte()) As Boolean
        ' send a buffer
        Dim buffTX As Byte()

        ' now create a buffer
        buffTX = CommonFunctions.StrToByteArray(cmd)
        ' Pads the report to 64 bytes (indices 0 to 63). For example, a 2-character command and 10
        ' data bytes give the command at 0 and 1, the data at 2 to 11 and a carriage return at 12.
        ' The command length plus the data length must stay at most 63 so the carriage return
        ' fits.
        ReDim Preserve buffTX(63)
        System.Array.ConstrainedCopy(buffer, 0, buffTX, cmd.Length, buffer.Length)
        buffTX(cmd.Length + buffer.Length) = &HD

        Return comm.SendOutputReports(buffTX)

    End Function

    Public Function sendAndReceiveBuffer(ByVal msg As String, ByVal bytesNr As Integer) As System.Array
        ' receives bytesNr before the <cr> 
        Dim bufferRX(65) As Byte
        ' rxBuff holds bytesNr+1 elements, and only the first bytesNr are filled.
        Dim rxBuff(bytesNr) As Byte

        Log.logMsg(Log.MessageType.SENT, "CON: Send&ReceiveBuffer [" & msg & "].")

        comm.SendOutputReports(CommonFunctions.StrToByteArray(msg))
        bufferRX = CType(comm.ReadInputReports(False), Byte())

        ' Byte 0 of the input report is skipped, so data is taken from index 1 onward.
        System.Array.Copy(bufferRX, 1, rxBuff, 0, bytesNr)

        Return rxBuff

    End Function

    Public Function receiveBuffer(ByVal bytesNr As Integer) As System.Array
        ' receives bytesNr, used to receive more than 63 bytes
        Dim bufferRX(65) As Byte
        Dim rxBuff(bytesNr) As Byte

        Log.logMsg(Log.MessageType.SENT, "CON: ReceiveBuffer.")

        ' this will wait for data from console
        bufferRX = CType(comm.ReadInputReports(False), Byte())

        ' transfer data from bufferRX to rxBuff (skipping the first index)...
        Array.Copy(bufferRX, 1, rxBuff, 0, bytesNr)

        Return rxBuff

    End Function

    Public Function receive() As String
        ' use only if nothing was sent before ...
        Dim rxStr As String = ""

        ' Reads one report without sending anything first, so a reply to an earlier command would
        ' be returned here.
        rxStr = CommonFunctions.BufferToMsg(comm.ReadInputReports(False))

        Log.logMsg(Log.MessageType.RECEIVED, "CON: Receive [" & rxStr & "].")

        Return rxStr

    End Function

    Sub startContinuosRxData()
        ' start receiving data continuosly
        Log.logMsg(Log.MessageType.RECEIVED, "CON: start RX events.")
        ' Continuous reception is switched on and off entirely by SerialHID's resumeRX and
        ' pauseRX.
        comm.resumeRX()
        Log.logMsg(Log.MessageType.RECEIVED, "CON: enabled RX events.")
    End Sub

    Sub stopContinuosRxData()
        ' stop receiving data continuosly
        Log.logMsg(Log.MessageType.RECEIVED, "CON: stop RX events")
        comm.pauseRX()
        Log.logMsg(Log.MessageType.RECEIVED, "CON: disabled RX events.")
    End Sub

    ''' <summary>
    ''' The setter lets other code override the connection state directly.
    ''' </summary>
    Public Property status() As Integer
        Get
            Return myStatus
        End Get
        Set(ByVal value As Integer)
            myStatus = value
        End Set
    End Property

    ReadOnly Property portInUse() As String
        Get
            Return "HID"
        End Get
    End Property

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' drop the comm port
        comm.ClosePort()
        Log.logMsg(Log.MessageType.INFO, "CON: exit")
        End
    End Sub

    Private Sub btnRetry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRetry.Click
        Dim retries As Integer = CONNECT_RETRIES
        btnRetry.Enabled = False
        btnContinue.Enabled = False

        ProgressBar1.Value = ProgressBar1.Minimum
        ' The step splits the bar range evenly across the attempts. With the default range of 0 to
        ' 100 and 5 retries the step is 20, so five steps fill the bar.
        ProgressBar1.Step = CInt((ProgressBar1.Maximum - ProgressBar1.Minimum) / retries)
        ProgressBar1.Visible = True

        For i As Integer = 1 To retries
            ' Exit is disabled during each attempt and enabled again only while waiting between
            ' attempts.
            btnExit.Enabled = False
            ProgressBar1.PerformStep()
            Me.Refresh()
            tryToConnect()
            If myStatus = onLineStatus.onLine Then Exit For

            btnExit.Enabled = True
            System.Threading.Thread.Sleep(2000)
            ' DoEvents processes queued UI messages after the 2-second pause, so clicks such as
            ' Exit can be handled between attempts.
            Application.DoEvents()

        Next
        btnRetry.Enabled = True
        btnContinue.Enabled = True

    End Sub

    Private Sub btnContinue_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        ' The form is only hidden, so the rest of the program runs without a board while status
        ' keeps its last value.
        Me.Visible = False
        Log.logMsg(Log.MessageType.INFO, "CON: continue OFF LINE")
    End Sub

    Private Sub tmrVisible_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrVisible.Tick
        ' tryToConnect re-enables this timer on each successful attempt, so the form hides once
        ' after each success.
        tmrVisible.Enabled = False      ' one shot
        Me.Visible = False

    End Sub

    Private Sub tmrConnect_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrConnect.Tick
        tmrConnect.Enabled = False   ' one shot = off
        tryToConnect()
        ' Only the first try hides the form when it fails; Retry keeps it shown.
        If myStatus <> onLineStatus.onLine Then Me.Visible = False
    End Sub
End Class
