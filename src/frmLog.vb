' A debug log window that subscribes to the Log message event and shows each incoming message in a
' list box, which can be paused, cleared or annotated. Messages raised on other threads are
' marshalled to the UI thread before SetDisplayText touches the list. The Start/Stop button
' caption is the only pause state, and displayMsg checks it. Load wires the handler, loads the
' remote command table used for verbose annotation and logs a block of system details. FormClosing
' saves the window position and unhooks the handler.
Imports System.IO

Public Class frmLog

    ' --- Remote Command table ---
    Private msg As String
    Private portList As New ArrayList
    ''' <summary>
    ''' Remote command lookup filled in Load. findCMD looks up three-character slices that begin
    ''' with a colon in it.
    ''' </summary>
    Dim CMDtable As Hashtable
    Public Shared lockFile As New Object()

    ''' <summary>
    ''' Saved window position, kept in fields so Load can apply it again. It stays 0 if the registry
    ''' read fails before assignment.
    ''' </summary>
    Private frmX As Integer
    Private frmY As Integer

    ' --- Log Form ---
    Public Sub New()

        ' --- This call is required by the designer. ---
        InitializeComponent()

        ' Any registry or conversion failure leaves the default position rather than stopping
        ' construction.
        Try
            frmX = CType(RegistryHelper.registryRead("Main", "DebugPosX", 0), Integer)
            frmY = CType(RegistryHelper.registryRead("Main", "DebugPosY", 0), Integer)
            Me.Location = New Point(frmX, frmY)
        Catch
        End Try

    End Sub

    Private Sub frmLog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim appName = Path.GetFileName(Application.ExecutablePath)

        Me.Location = New Point(frmX, frmY)
        Me.Text = "Debug Log " & STR_ID & " [" & appName & "]"

        ' --- Connect the events to the debug window
        AddHandler Log.logMsgEvt, AddressOf displayMsg

        ' --- Remote Command table ---
        CMDtable = CommonRCtrl.GetCMDTable()

        ' --- Message list ---
        Dim fieldInfos As System.Reflection.FieldInfo() = GetType(Log.MessageType).GetFields
        ' An enum's GetFields also returns its instance value__ field, and IsLiteral keeps only
        ' the named members. A member FOO with value 1 therefore adds the line "1: FOO".
        For Each fi As System.Reflection.FieldInfo In fieldInfos
            If fi.IsLiteral Then
                msg &= CType(fi.GetValue(Nothing), Integer) & ": " & fi.Name & vbNewLine
            End If
        Next
        Me.tbMessageType.Text = msg

        CommonFunctions.flagAliveMsg = CType(RegistryHelper.registryRead("Main", "DebugAliveMsg", True), Boolean)
        ' --- Logging to ---
        chbMsgAlive.Checked = CommonFunctions.flagAliveMsg
        lblLogFile.Text = "Logging to: [" & Log.debugLogFileName & "]."

        Dim msgLog = "LOG: Running on [" & My.Computer.Info.OSFullName
        If IntPtr.Size = 8 Then
            msgLog &= " x64"
        ElseIf IntPtr.Size = 4 Then
            msgLog &= "x32"
        End If

        Log.logTitle("-----")

        ' --- Logging ---
        Log.logMsg(Log.MessageType.INFO, "===> " & appName)
        Log.logTitle("System")
        Log.logMsg(Log.MessageType.INFO, msgLog & " v" & My.Computer.Info.OSVersion & "].")

        Log.logMsg(Log.MessageType.INFO, "LOG: Stopwacth high resolution [" & System.Diagnostics.Stopwatch.IsHighResolution.ToString() & "].")
        Log.logMsg(Log.MessageType.INFO, "LOG: " & lblLogFile.Text)
        Log.logMsg(Log.MessageType.INFO, "LOG: Windows path [" & DetectFramework.WindowsPath & "].")
        Log.logMsg(Log.MessageType.INFO, "LOG: .Net Framework [" & DetectFramework.FrameworkVersion & "].")
        Log.logMsg(Log.MessageType.INFO, "LOG: S/W [" & appName & "] vers. [" & CURRENT_SW & "].")
        Log.logMsg(Log.MessageType.INFO, "LOG: Logging alive messages [" & CommonFunctions.flagAliveMsg.ToString & "]")
        Log.logMsg(Log.MessageType.INFO, "LOG: Application messaging: [" & RegistryHelper.registryRead("Net", "EnableMessaging", False).ToString() & "].")
        Log.logMsg(Log.MessageType.INFO, "LOG: Application caption: [" + RegistryHelper.registryRead("Net", "ApplicationWindowText", "FC3 ReceiveMsg") + "].")

    End Sub

    Private Sub frmLog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        saveLog()
        Log.logTitle("Log window closed")
        ' Unhooking keeps the Log event from calling into a closed form.
        RemoveHandler Log.logMsgEvt, AddressOf displayMsg

    End Sub

    Private Sub displayMsg(ByVal msg As String, ByVal messageType As Integer)

        ' The caption reads "Start" only while updates are paused, so messages arriving then are
        ' dropped, not queued.
        If btnStartStop.Text = "Start" Then
            Exit Sub
        End If

        ' Log events may come from worker threads. Invoke runs SetDisplayText on the thread that
        ' owns the list box and blocks until it returns. A failure is signalled only by two beeps.
        If lbHex.InvokeRequired Then
            Try
                lbHex.Invoke(New ChangeTextControlDelegate(AddressOf SetDisplayText), New Object() {msg, messageType})
            Catch exp As Exception
                Beep()
                Beep()
            End Try
        Else
            SetDisplayText(msg, messageType)
        End If

    End Sub

    Public Delegate Sub ChangeTextControlDelegate(ByVal newText As String,
                                           ByVal messageType As Integer)

    Private Sub SetDisplayText(ByVal newText As String, ByVal messageType As Integer)

        ' FATAL turns the whole list red, not just this line, and the colour stays for later
        ' messages. The message box is modal, so a thread waiting in Invoke waits for it too.
        If messageType = Log.MessageType.FATAL Then
            lbHex.ForeColor = Color.Red
            MsgBox(newText, MsgBoxStyle.OkOnly, "FATAL ERROR")
        End If

        If chbMsgVerbose.Checked Then
            newText = findCMD(newText)
        End If
        ' Mid counts from 1, so this drops the first 11 characters of every message. For example,
        ' a 30-character message is shown from its 12th character on.
        newText = Mid(newText, 12)
        lbHex.Items.Add(newText)
        ' Selecting the newest item scrolls the list to it.
        lbHex.SelectedIndex = lbHex.Items.Count - 1

    End Sub

    Public Sub updatePortList(ByVal portList As ArrayList)

        ' --- COM Port list display ---
        Dim myStr = ""
        lbPort.Items.Clear()
        ' The parameter shadows the portList field, which this method leaves unchanged.
        For Each pName As String In portList
            lbPort.Items.Add(pName)
            myStr = myStr & pName & " "
        Next
        Log.logMsg(Log.MessageType.INFO, "LOG: Port list [" & myStr & "].")

    End Sub

    Private Sub btnStartStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartStop.Click

        ' The stop notice is logged before the caption changes and the restart notice after it.
        ' That way both are sent while the caption reads "Stop".
        If btnStartStop.Text = "Stop" Then
            Log.logMsg(Log.MessageType.INFO, "LOG: Log window update stopped.")
            btnStartStop.Text = "Start"
        Else
            btnStartStop.Text = "Stop"
            Log.logMsg(Log.MessageType.INFO, "LOG: Log window update restarted.")
        End If

    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click

        lbHex.Items.Clear()
        Log.logMsg(Log.MessageType.INFO, "LOG: Log window cleared.")

    End Sub

    Private Sub btnTestCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestCmd.Click

        frmTestCommand.Show()

    End Sub

    Private Sub chbAliveMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbMsgAlive.Click

        CommonFunctions.flagAliveMsg = chbMsgAlive.Checked
        RegistryHelper.registryWrite("Main", "DebugAliveMsg", CommonFunctions.flagAliveMsg)
        Log.logMsg(Log.MessageType.INFO, "LOG: Logging alive messages [" & CommonFunctions.flagAliveMsg.ToString & "]")

    End Sub

    ''' <summary>
    ''' Scans the text after its first 23 characters for each colon and takes the colon plus the
    ''' next two characters as a key. On the first key found in CMDtable, it returns the text up to
    ''' that colon followed by the table entry and "].". Otherwise the text comes back unchanged.
    ''' </summary>
    Private Function findCMD(ByVal newText As String) As String
        Dim retVal As String
        Dim searchText As String

        searchText = newText.Substring(23)
        Dim sPos = 0
        Dim ePos = 0
        Dim [cStr] As String

        Do
            ePos = searchText.IndexOf(":", ePos)
            If ePos <> -1 Then
                sPos += 1
                ePos += 1
                ' Trace: for searchText "ab:X1z" the colon is at index 2, so ePos becomes 3.
                ' Mid(searchText, 3, 3) is then ":X1", because Mid counts from 1.
                [cStr] = Mid(searchText, ePos, 3)
                If CMDtable.ContainsKey([cStr]) = True Then
                    Try
                        ' ePos + 22 equals the colon's index in newText (23 plus its index in
                        ' searchText), so the kept prefix ends just before the colon.
                        searchText = newText.Substring(0, ePos + 22) + CMDtable.Item([cStr]) + "]."
                        retVal = searchText
                    Catch ex As Exception
                        ' Continue Do jumps to the Until test, and the search resumes after this
                        ' colon.
                        Continue Do
                    End Try
                    Return retVal
                End If
            End If
        Loop Until ePos = -1
        Return newText ' --- NOT FOUND ---
    End Function

    Public Sub saveLog()

        ' A minimized window reports an off-screen position, which would otherwise be restored on
        ' the next open.
        If Me.WindowState <> FormWindowState.Minimized Then
            RegistryHelper.registryWrite("Main", "DebugPosX", Me.Location.X)
            RegistryHelper.registryWrite("Main", "DebugPosY", Me.Location.Y)
        End If

    End Sub

    Private Delegate Sub MarshalToForm(ByVal text As String, ByVal textType As Integer)
    ''' <summary>
    ''' Marshals a message to displayMsg on the form's thread. Any failure, such as the form's
    ''' handle not existing yet, is ignored.
    ''' </summary>
    Public Sub MyMarshalToForm(ByVal message As String, ByVal messageType As Integer)

        Dim theArgs(1) As Object
        theArgs(0) = message
        theArgs(1) = messageType
        Try
            Dim marshaller As New MarshalToForm(AddressOf displayMsg)
            Me.Invoke(marshaller, theArgs)
        Catch exp As Exception
            ' Marshalling to the application form failed.
        End Try

    End Sub

End Class
