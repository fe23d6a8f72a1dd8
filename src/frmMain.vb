' Main window for a board of eight remote switches reached through the frmConnectRemoteCtrl
' connection. On load it restores window geometry from the registry, builds a row of editable
' labels above switch images, connects, and subscribes to the connection's status, relay-position
' and connection-lost events. Each switch image's Tag holds the wanted state, "ON" or "OFF". A
' click toggles that Tag and sends all eight positions, and each status frame recolors the images
' by whether the board's byte for that switch agrees. The switchInit flag makes the first status
' frame after startup or a reconnect trigger a full synchronous reread, and WndProc watches device
' changes to connect or drop the unit.
Imports System.Threading

Public Class frmMain

    ''' <summary>
    ''' Signature used with Invoke in MyMarshalToForm so that AccessForm runs on the form's UI
    ''' thread.
    ''' </summary>
    Private Delegate Sub MarshalToForm(ByVal action As String, ByVal textToAdd As String)

    ''' <summary>
    ''' Highest switch index, not the count: arrays declared with (SWITCH_NUMBER) have indices 0 to
    ''' 7, so there are eight switches, matching the eight table columns in createSwitch and bytes 4
    ''' to 11 of a board frame.
    ''' </summary>
    Public Const SWITCH_NUMBER As Integer = 7
    Public switchArray(SWITCH_NUMBER) As PictureBox
    Public switchLabel(SWITCH_NUMBER) As TextBox
    ''' <summary>
    ''' When True, the next status frame goes to initSwitchStatus for a full reread instead of a
    ''' plain recolor. createSwitch and a reconnect in WndProc set it, and readSwitchStatus clears
    ''' it.
    ''' </summary>
    Dim switchInit As Boolean = False

    Private Sub frmMain_FormClosing(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Position is saved only when both coordinates are non-negative, so a window left partly
        ' past the left or top screen edge reopens at the last position saved without that.
        If Not (Me.Location.X < 0 Or Me.Location.Y < 0) Then
            registryWrite("Status", "MainPosX", Me.Location.X)
            registryWrite("Status", "MainPosY", Me.Location.Y)
        End If
        registryWrite("Status", "MainWidth", Me.Size.Width)
        registryWrite("Status", "MainHeight", Me.Size.Height)
        If Log.flagDebug Then
            Log.logTitle("RCtrl program exit.")
            Log.logMsg(Log.MessageType.INFO, "DELAY 2 sec.")
            Thread.Sleep(1000)
        End If
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs) Handles MyBase.Load
        registryKeyValue = REGISTRY_KEY
        ' End stops the whole application before any settings or controls load when an
        ' earlier-started copy exists.
        If AlreadyRunning() Then End
        Log.flagDebug = CBool(registryRead("Main", "Debug", False))
        updateRegistry()

        Log.debugLogFileName = registryRead("Main", "DebugLogPath", getdataDir()) + "\" + DEBUG_LOG_FILENAME
        ' The log window opens only when both the Debug and EnableDebugLog registry values are
        ' true.
        If flagDebug And registryRead("Main", "EnableDebugLog", False) Then
            frmLog.Show()
        End If

        Dim pos As Point
        Dim mySize As Size

        ' Defaults of 0,0 and 500 by 200 apply when the registry holds no saved geometry.
        pos.X = CInt(registryRead("Status", "MainPosX", 0))
        pos.Y = CInt(registryRead("Status", "MainPosY", 0))
        mySize.Width = CInt(registryRead("Status", "MainWidth", 500))
        mySize.Height = CInt(registryRead("Status", "MainHeight", 200))

        Me.Location = pos
        Me.Size = mySize

        ' The switch controls must exist before connecting, because the status handlers below
        ' iterate switchArray; createSwitch also sets switchInit so the first frame triggers a
        ' full reread.
        createSwitch()
        Log.logTitle("Connect USB")
        ' ShowDialog blocks until the connect dialog closes, after which its status field tells
        ' whether the unit came online.
        frmConnectRemoteCtrl.ShowDialog()
        ' Mono leaves the other forms disabled when a modal dialog ends by hiding itself.
        For Each openForm As Form In Application.OpenForms
            openForm.Enabled = True
        Next
        ' onLine means connected. Any other value leaves the panel offline until a device change
        ' in WndProc connects it.
        If frmConnectRemoteCtrl.status = onLineStatus.onLine Then
            setOnLineLed(onLineStatus.onLine)
            frmConnectRemoteCtrl.startContinuosRxData()
            Log.logMsg(Log.MessageType.INFO, "RCtrl: unit CONNECTED.")
        Else
            setOnLineLed(onLineStatus.offLine)
            Log.logMsg(Log.MessageType.WARNING, "RCtrl: unit NOT CONNECTED.")
        End If
        ' readStatus frames go to updateSwitchStatus, relay-position frames to initSwitch, and a
        ' lost connection to connectionOff.
        AddHandler frmConnectRemoteCtrl.comm.readStatus, AddressOf updateSwitchStatus
        AddHandler frmConnectRemoteCtrl.comm.readRelePosition, AddressOf initSwitch
        AddHandler frmConnectRemoteCtrl.connectionLost, AddressOf connectionOff
        Log.logTitle("Start Connection executed")
    End Sub

    ''' <summary>
    ''' Resets the firmware fields to placeholders and shows every switch yellow while keeping its
    ''' Tag, since the board can no longer confirm any state.
    ''' </summary>
    Private Sub connectionOff(ByVal sender As Object, ByVal status As String)
        versionFW = "--.--"
        descrFW = ""
        clearSwitchStatus()
        setOnLineLed(onLineStatus.offLine)
        Log.logMsg(Log.MessageType.WARNING, "RCtrl: unit NOT CONNECTED.")

    End Sub

    Private Sub updateSwitchStatus(ByVal sender As Object, ByVal bufferRX() As Byte)
        readSwitchStatus(bufferRX)
    End Sub


    ''' <summary>
    ''' Handles a relay-position frame whose bytes 4 to 11 hold one ASCII character per switch in
    ''' array order. The first pass adopts them as Tags, with &amp;H30 ("0") meaning OFF and any
    ''' other byte ON. Because the Tags were just copied from the same bytes, "0" gives red OFF and
    ''' "1" gives green ON, and any other byte sets ON but shows yellow. Example: byte 6 = &amp;H31
    ''' makes switch 2 Tag ON and green.
    ''' </summary>
    Private Sub initSwitch(ByVal sender As Object, ByVal bufferRX() As Byte)

        Dim idx As Integer = 4
        For Each row As PictureBox In switchArray
            If bufferRX(idx) = &H30 Then
                row.Tag = "OFF"
            Else
                row.Tag = "ON"
            End If
            idx += 1
        Next

        idx = 4
        For Each row As PictureBox In switchArray
            If row.Tag = "OFF" Then
                If bufferRX(idx) = &H30 Then
                    row.Image = My.Resources.Switch_OFF_Red
                Else
                    row.Image = My.Resources.Switch_OFF_Yellow
                End If
            Else
                If bufferRX(idx) = &H31 Then
                    row.Image = My.Resources.Switch_ON_Green
                Else
                    row.Image = My.Resources.Switch_ON_Yellow
                End If
            End If
            idx += 1
            row.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' Ignored while offline. The toggled switch shows the yellow image of its new state until a
    ''' status frame confirms it, and all eight positions are sent, not only this one.
    ''' </summary>
    Private Sub switchArray_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If frmConnectRemoteCtrl.status = onLineStatus.offLine Then Exit Sub
        Dim p As PictureBox
        p = sender
        If p.Tag = "OFF" Then
            p.Image = My.Resources.Switch_ON_Yellow
            p.Tag = "ON"
        Else
            p.Image = My.Resources.Switch_OFF_Yellow
            p.Tag = "OFF"
        End If
        sendSwitchStatus()
    End Sub

    ''' <summary>
    ''' A double-click unlocks the label for editing and shows the edit notice in the status strip.
    ''' </summary>
    Private Sub switchLabel_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim p As TextBox
        p = sender
        p.ReadOnly = False
        tssEdit.Text = " EDIT SWITCH LABEL "
    End Sub

    ''' <summary>
    ''' Moving the mouse off an unlocked label commits the edit. Its Name is its index, so the text
    ''' is stored under the same "Main" key that createSwitch reads at the next start. Locked labels
    ''' exit at once, so ordinary hovering writes nothing.
    ''' </summary>
    Private Sub switchLabel_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim p As TextBox
        p = sender
        If p.ReadOnly Then Exit Sub
        registryWrite("Main", p.Name, p.Text)
        p.ReadOnly = True
        tssEdit.Text = ""
    End Sub

    ''' <summary>
    ''' Maps an onLineStatus value to the status strip text and icon. A value outside these cases
    ''' leaves the text unchanged and sets the icon to Nothing, and Refresh repaints at once.
    ''' </summary>
    Private Sub setOnLineLed(ByVal status As Integer)
        Dim imageFileName As Bitmap = Nothing
        Select Case status
            Case onLineStatus.offLine
                tssOnLine.Text = "Off Line"
                imageFileName = My.Resources.red_off
            Case onLineStatus.inProgress
                tssOnLine.Text = "Connecting"
                imageFileName = My.Resources.red_on
            Case onLineStatus.onLine
                tssOnLine.Text = "On Line"
                imageFileName = My.Resources.green_blink
            Case onLineStatus.onLineLogging
                tssOnLine.Text = "Collecting Data"
                imageFileName = My.Resources.yellow_blink
            Case onLineStatus.onHold
                tssOnLine.Text = "On Hold"
                imageFileName = My.Resources.red_on
            Case onLineStatus.wait
                tssOnLine.Text = "WAIT..."
                imageFileName = My.Resources.red_on
        End Select
        tssOnLine.Image = imageFileName
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' On first run the default equals CURRENT_SW, so nothing is deleted. When a different stored
    ''' version is found, registryDelete(Nothing, Nothing) runs before the new version is written.
    ''' Load calls this before reading geometry and label names, so those reads see the registry
    ''' after any deletion.
    ''' </summary>
    Private Sub updateRegistry()
        Dim progVersion As String = registryRead("Main", "Version", CURRENT_SW)
        If progVersion = CURRENT_SW Then Exit Sub
        registryDelete(Nothing, Nothing)
        progVersion = CURRENT_SW
        registryWrite("Main", "Version", progVersion)
    End Sub

    ''' <summary>
    ''' Returns True only if a process with the same name started strictly earlier, so of two copies
    ''' only the later one warns and quits.
    ''' </summary>
    Private Function AlreadyRunning() As Boolean
        Dim curProc As Process = Process.GetCurrentProcess()
        Dim modName As String = curProc.ProcessName

        ' get count of processes by that name that are running
        Dim procs() As Process = Process.GetProcessesByName(modName)

        ' if there was only 1, ours, then return False
        If procs.Length = 1 Then
            Return False
        Else
            ' Otherwise look for an older instance
            For ndx As Integer = 0 To procs.Length - 1
                ' The current process is also in the list, but its StartTime is never less than
                ' itself.
                If procs(ndx).StartTime < curProc.StartTime Then
                    ' prevent 2nd form instance from loading
                    MessageBox.Show("Another instance is already running.", _
                         "Already Running [" & modName & "]", _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return True
                End If
            Next
            Return False
        End If
    End Function


    ''' <summary>
    ''' Builds an 8 by 2 TableLayoutPanel filling the client area above the status strip, anchored
    ''' on all sides so it resizes with the form.
    ''' </summary>
    Private Sub createSwitch()

        Dim tmpTLPanel As TableLayoutPanel = New TableLayoutPanel
        With tmpTLPanel
            .Location = New Point(0, 0)
            .Name = "TableLayoutPanel1"
            .Size = New Size(Me.ClientSize.Width, Me.ClientSize.Height - StatusStrip1.Height)
            .BackColor = Color.LightBlue
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        End With

        tmpTLPanel.ColumnCount = 8
        tmpTLPanel.RowCount = 2

        ' Add column styles. There are eight columns.
        Dim style As ColumnStyle
        For i As Integer = 0 To 7
            ' 8 columns times 12.5 percent gives 100 percent.
            style = New ColumnStyle(SizeType.Percent, 12.5)
            tmpTLPanel.ColumnStyles.Add(style)
        Next i

        ' Add row styles. There are two rows.
        tmpTLPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 40))
        ' Row 0 (40 percent) holds the labels and row 1 (60 percent) the switch images.
        tmpTLPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 60))

        Me.Controls.Add(tmpTLPanel)

        Dim pictureName As String
        For idx As Integer = 0 To SWITCH_NUMBER
            switchArray(idx) = New PictureBox
            switchLabel(idx) = New TextBox

            ' Label text comes from the "Main" key named by the index, defaulting to "REMOTE n",
            ' for example "REMOTE 3".
            pictureName = registryRead("Main", idx.ToString, "REMOTE " & idx.ToString)
            With switchLabel(idx)
                ' The index as Name is the registry key that switchLabel_MouseLeave writes to.
                .Name = idx
                .Multiline = 1
                .BorderStyle = BorderStyle.FixedSingle
                .Text = pictureName
                .ReadOnly = True
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                .TabIndex = idx + 1
            End With
            With switchArray(idx)
                .Name = idx
                .SizeMode = PictureBoxSizeMode.StretchImage
                ' Each switch starts OFF and yellow, unconfirmed until the first board frame
                ' arrives.
                .Image = My.Resources.Switch_OFF_Yellow
                .Visible = True
                .BackColor = System.Drawing.Color.White
                .Tag = "OFF"
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            End With
            ' Column idx holds switch idx: the label in row 0 and the image in row 1.
            tmpTLPanel.Controls.Add(switchLabel(idx), idx, 0)
            tmpTLPanel.Controls.Add(switchArray(idx), idx, 1)

            AddHandler switchLabel(idx).DoubleClick, AddressOf switchLabel_DoubleClick
            AddHandler switchLabel(idx).MouseLeave, AddressOf switchLabel_MouseLeave
            AddHandler switchArray(idx).Click, AddressOf switchArray_Click
        Next
        TextBox1.SendToBack()
        TextBox1.Focus()
        switchInit = True

    End Sub

    ''' <summary>
    ''' Shows every switch in its yellow image for its current Tag, keeping the wanted states but
    ''' marking all of them unconfirmed.
    ''' </summary>
    Private Sub clearSwitchStatus()
        For Each row As PictureBox In switchArray
            If row.Tag = "OFF" Then
                row.Image = My.Resources.Switch_OFF_Yellow
            Else
                row.Image = My.Resources.Switch_ON_Yellow
            End If
        Next
    End Sub

    ''' <summary>
    ''' Full synchronous reread. It exits while offline and stops continuous receive around the two
    ''' request/response exchanges. It reads relay positions into the Tags, then reads status and
    ''' recolors, and restarts continuous receive at the end.
    ''' </summary>
    Private Sub initSwitchStatus()
        If frmConnectRemoteCtrl.status = onLineStatus.offLine Then Exit Sub

        Dim bufferRX(128) As Byte

        frmConnectRemoteCtrl.stopContinuosRxData()

        bufferRX = frmConnectRemoteCtrl.sendAndReceiveBuffer(CMD_ReadRelePosition, 13)
        Dim idx As Integer = 4
        ' Tags are overwritten only while switchInit is True; when called from readSwitchStatus it
        ' always is, because the flag is cleared only after this returns.
        If switchInit Then
            For Each row As PictureBox In switchArray
                If bufferRX(idx) = &H30 Then
                    row.Tag = "OFF"
                Else
                    row.Tag = "ON"
                End If
                idx += 1
            Next
        End If

        'Read dati dalla scheda
        bufferRX = frmConnectRemoteCtrl.sendAndReceiveBuffer(CMD_ReadStatus, 13)

        ' Same coloring as initSwitch: red means confirmed OFF, green confirmed ON, yellow that
        ' the board's byte disagrees with the Tag.
        idx = 4
        For Each row As PictureBox In switchArray
            If row.Tag = "OFF" Then
                If bufferRX(idx) = &H30 Then
                    row.Image = My.Resources.Switch_OFF_Red
                Else
                    row.Image = My.Resources.Switch_OFF_Yellow
                End If
            Else
                If bufferRX(idx) = &H31 Then
                    row.Image = My.Resources.Switch_ON_Green
                Else
                    row.Image = My.Resources.Switch_ON_Yellow
                End If
            End If
            idx += 1
            row.Refresh()
        Next
        frmConnectRemoteCtrl.startContinuosRxData()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Each switch is prepended, so switch 7 comes first and switch 0 last. Example: only switches
    ''' 0 and 2 ON gives "00000101", sent after CMD_SendRelePosition and ending in a carriage
    ''' return.
    ''' </summary>
    Private Sub sendSwitchStatus()
        Dim mybuffer As String = ""
        For Each row As PictureBox In switchArray
            If row.Tag = "OFF" Then
                mybuffer = "0" & mybuffer
            Else
                mybuffer = "1" & mybuffer
            End If
        Next
        frmConnectRemoteCtrl.sendCMD(CMD_SendRelePosition & mybuffer & vbCr)

    End Sub

    ''' <summary>
    ''' The first frame after startup or a reconnect is replaced by initSwitchStatus, which also
    ''' takes Tags from the board. Later frames only recolor against the current Tags, so a clicked
    ''' switch stays yellow until the board's byte matches.
    ''' </summary>
    Private Sub readSwitchStatus(ByVal buffer() As Byte)

        If switchInit Then
            initSwitchStatus()
            switchInit = False
            Exit Sub
        End If

        Dim idx As Integer = 4

        'Read dati dalla scheda
        For Each row As PictureBox In switchArray
            ' As in initSwitchStatus, "0" confirms OFF and "1" confirms ON.
            If row.Tag = "OFF" Then
                If buffer(idx) = &H30 Then
                    row.Image = My.Resources.Switch_OFF_Red
                Else
                    row.Image = My.Resources.Switch_OFF_Yellow
                End If
            Else
                If buffer(idx) = &H31 Then
                    row.Image = My.Resources.Switch_ON_Green
                Else
                    row.Image = My.Resources.Switch_ON_Yellow
                End If
            End If
            idx += 1
            row.Refresh()
        Next

    End Sub

    Private Sub drawV()

        Dim elm As New System.Drawing.Drawing2D.GraphicsPath(System.Drawing.Drawing2D.FillMode.Winding)
        elm.AddString("Hello", New FontFamily("Times New Roman"), FontStyle.Bold, 40, New Point(150, 150), StringFormat.GenericDefault)

        'Rotate element
        Dim ElModifyMatrix As New System.Drawing.Drawing2D.Matrix
        Static count As Long
        count += 20
        ElModifyMatrix.RotateAt(270, New PointF(200, 250)) 'PointF

        'Apply changes
        elm.Transform(ElModifyMatrix)

        With CreateGraphics()
            .Clear(MyBase.BackColor)
            .FillPath(Brushes.Black, elm)
        End With
    End Sub

    ''' <summary>
    ''' Invoke blocks the calling thread until AccessForm finishes on the UI thread; the array order
    ''' matches the delegate's parameters.
    ''' </summary>
    Public Sub MyMarshalToForm(ByVal action As String, ByVal textToDisplay As String)

        Dim m() As Object = New Object() {action, textToDisplay}
        Dim del As New MarshalToForm(AddressOf AccessForm)

        Invoke(del, m)
    End Sub

    ''' <summary>
    ''' Any exception is shown in a message box and then rethrown, which carries it back through
    ''' Invoke to the caller of MyMarshalToForm.
    ''' </summary>
    Private Sub AccessForm(ByVal action As String, ByVal formText As String)

        Try

            Select Case action
                Case "AddItemToListBox"

            End Select
        Catch ex As Exception

            DisplayException(Name, ex)
            Throw
        End Try
    End Sub

    Public Shared Sub DisplayException(ByVal moduleName As String, ByVal e As Exception)
        ' The message names the module passed in and the method where the exception was raised.
        Dim strText As String = "Exception: " & e.Message & vbCrLf & "Module: " & _
                                moduleName & vbCrLf & "Method: " & e.TargetSite.Name
        Dim strCaption As String = "Unexpected Exception"

        MessageBox.Show(strText, strCaption, MessageBoxButtons.OK)
    End Sub

    '****************************************************************
    ' Method "WndProc" intercepts incoming messages for a form. 
    ' Check for a message specific to a particular device interface. 
    ' If found, try to connect to the device.
    '****************************************************************

    Protected Overrides Sub WndProc(ByRef m As Message)
        Const WM_DEVICECHANGE As Integer = &H219
        Const DBT_DEVNODES_CHANGED As Integer = &H7            ' device tree has changed

        Select Case m.Msg
            Case WM_DEVICECHANGE
                Try
                    ' A connection is attempted only on a device-tree change while not online. Any
                    ' other device-change notification, or one arriving while online, falls to the
                    ' device presence check, which marks the unit offline once it is gone.
                    If (m.WParam.ToInt32 = DBT_DEVNODES_CHANGED) And (frmConnectRemoteCtrl.status <> onLineStatus.onLine) Then

                        ' Find out if it's one of the devices this program 
                        ' is looking for.
                        Log.logMsg(Log.MessageType.INFO, "MAIN: RCtrl unit board searching...")
                        frmConnectRemoteCtrl.tryToConnect()
                        If frmConnectRemoteCtrl.status = onLineStatus.onLine Then
                            setOnLineLed(onLineStatus.onLine)
                            ' A reconnect forces the same full reread on the next status frame as
                            ' startup does.
                            switchInit = True
                            frmConnectRemoteCtrl.startContinuosRxData()
                            Log.logMsg(Log.MessageType.INFO, "MAIN: RCtrl unit CONNECTED.")
                            Log.logTitle("Start Connection executed")
                        Else
                            setOnLineLed(onLineStatus.offLine)
                            Log.logMsg(Log.MessageType.ERRORS, "MAIN: RCtrl unit Connection failed")
                        End If
                    ElseIf Not frmConnectRemoteCtrl.comm.FindTheHid() Then
                        frmConnectRemoteCtrl.status = onLineStatus.offLine
                        setOnLineLed(onLineStatus.offLine)
                        Log.logMsg(Log.MessageType.INFO, "MAIN: RCtrl unit OFF LINE.")
                    End If

                Catch ex As Exception
                    DisplayException(Me.Name, ex)
                    Throw
                End Try

            Case Else
                ' Let the base form process the message.
                Try
                    ' Every message other than WM_DEVICECHANGE goes to the base form.
                    MyBase.WndProc(m)
                Catch ex As Exception

                End Try
        End Select

    End Sub

    Private Sub frmMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

    End Sub

End Class
