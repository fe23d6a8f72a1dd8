''' <summary>
''' What the program does with the board, through the board stand-in, and the rules under it, with a
''' board that answers as each test says.
''' </summary>
Public Class BoardTests

    ''' <summary>
    ''' Clears the registry so settings from earlier tests do not leak in, then expects Show alone
    ''' to find the board and go on line, so a board must exist before this is called.
    ''' </summary>
    Private Shared Sub StartOnLine()
        ClearRegistry()
        Forms.frmMain.Show()
        Assert.Equal("On Line", Forms.frmMain.tssOnLine.Text)
    End Sub

    <Fact>
    Sub StartFindsTheBoardAndGoesOnLine()
        Using board As New Board
            RunUi(Sub()
                      StartOnLine()
                      Assert.Equal("RCtrl unit found.", Forms.frmConnectRemoteCtrl.lblMessage.Text)
                      ' The identification command (":99") and the take-control command (":95")
                      ' are each sent once at start; polling with ":01 " comes later, which is why
                      ' it is awaited rather than counted at once.
                      Assert.Equal(1, board.Count(":99 "))
                      Assert.Equal(1, board.Count(":95 "))
                      Assert.True(WaitFor(Function() board.Count(":01 ") > 0))
                  End Sub)
        End Using
    End Sub

    <Fact>
    Sub StatusFramesPaintConfirmedSwitchesRed()
        Using board As New Board
            RunUi(Sub()
                      StartOnLine()
                      Dim heard As Boolean = False
                      ' Subscribed after the start, so only frames read from now on set heard.
                      AddHandler Forms.frmConnectRemoteCtrl.comm.readStatus, Sub(sender, buffer) heard = True
                      ' One status request and at least four polls are awaited, then Pump lets the
                      ' queued handlers run before the colours are checked.
                      Assert.True(WaitFor(Function() board.Count(":03 ") = 1 AndAlso board.Count(":01 ") >= 4))
                      Pump(200)
                      Assert.True(AllSwitches(Color.Red))
                      Assert.True(heard)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Sub AClickSwitchesTheRelayAndTheNextFramesConfirmIt()
        Using board As New Board
            RunUi(Sub()
                      StartOnLine()
                      Assert.True(WaitFor(Function() board.Count(":03 ") = 1))
                      Dim switch As PictureBox = Forms.frmMain.switchArray(0)
                      ' The click marks the switch ON and paints it yellow at once, before any
                      ' frame from the board has confirmed it.
                      Raise(switch, "OnClick")
                      Assert.Equal("ON", switch.Tag)
                      Assert.Equal(Color.Yellow.ToArgb, Colour(switch).ToArgb)

                      Assert.True(WaitFor(Function() board.Count(":0200000001 ") = 1))
                      ' Counting polls only after the relay command was seen, and waiting for
                      ' three more, makes the green come from frames read after the switch.
                      Dim polls As Integer = board.Count(":01 ")
                      Assert.True(WaitFor(Function() board.Count(":01 ") >= polls + 3))
                      Pump(200)
                      Assert.Equal("10000000", board.LastRelays)
                      Assert.Equal(Color.Green.ToArgb, Colour(switch).ToArgb)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Sub APulledBoardTurnsThePanelYellowAndOffLine()
        Using board As New Board, lines As New LogLines
            RunUi(Sub()
                      StartOnLine()
                      Dim told As Boolean = False
                      ' Attached before the unplug, so the event raised by the loss is seen.
                      AddHandler Forms.frmConnectRemoteCtrl.connectionLost, Sub(sender, status) told = True
                      Assert.True(WaitFor(Function() board.Count(":01 ") >= 3))
                      board.Unplug()
                      Assert.True(WaitFor(Function() Forms.frmMain.tssOnLine.Text = "Off Line"))
                      Assert.True(WaitFor(Function() lines.Has("RCtrl: unit NOT CONNECTED.")))
                      Assert.True(AllSwitches(Color.Yellow))
                      Assert.True(told)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Sub APluggedBoardConnectsAndPollingStarts()
        RunUi(Sub()
                  ClearRegistry()
                  Forms.frmMain.Show()
                  ' The form starts without a board, so the later On Line can only come from the
                  ' program noticing the board while it runs.
                  Assert.Equal("Off Line", Forms.frmMain.tssOnLine.Text)
                  Using board As New Board
                      Assert.True(WaitFor(Function() Forms.frmMain.tssOnLine.Text = "On Line"))
                      Assert.True(WaitFor(Function() board.Count(":03 ") = 1 AndAlso board.Count(":01 ") >= 2))
                      ' Polling is stopped inside the Using, before the board is disposed.
                      Forms.frmConnectRemoteCtrl.stopContinuosRxData()
                  End Using
              End Sub)
    End Sub

    <Fact>
    Sub TheTestCommandWindowConnectsSendsAndListsTheAnswer()
        RunUi(Sub()
                  ClearRegistry()
                  Forms.frmMain.Show()
                  Dim window As frmTestCommand = Forms.frmTestCommand
                  window.Show()
                  ' Picking an entry and clicking its button copies only the command code into
                  ' tbTx_1, whether the entry puts the code after the name or before it.
                  Assert.Equal(8, window.cbCommand_1.Items.Count)
                  Assert.Equal(8, window.cbCommand_2.Items.Count)
                  Assert.Equal("Port: HID", window.lblPort.Text)
                  Assert.Equal("Status: OFF LINE", window.lblStatus.Text)
                  window.cbCommand_1.Text = "CMD_ID               [:99]"
                  window.btnCommand_1.PerformClick()
                  Assert.Equal(":99", window.tbTx_1.Text)
                  window.cbCommand_2.Text = ":95 [CMD_TAKECONTROL]"
                  window.btnCommand_2.PerformClick()
                  Assert.Equal(":95", window.tbTx_1.Text)

                  Using board As New Board
                      window.btnConnect.PerformClick()
                      ' The status label is checked right after PerformClick, so connecting must
                      ' finish within the click.
                      Assert.Equal("Status: ON LINE", window.lblStatus.Text)
                      window.tbTx_1.Text = ":99"
                      window.btnSend.PerformClick()
                      Assert.Equal(":99 ID RCtrl-8REL 01.02 teltatix RCtrl", window.lbRx.Items(0))
                      window.btnClearRx.PerformClick()
                      Assert.Equal(0, window.lbRx.Items.Count)
                  End Using
              End Sub)
    End Sub

    ''' <summary>
    ''' Polls the board through a SerialHID and keeps the records it raises, as a form would:
    ''' the handlers run on the thread that pumps the messages.
    ''' </summary>
    Private Class Poller
        Inherits Control
        ''' <summary>
        ''' Filled by the handlers in the order records are raised; tests compare its first entries.
        ''' </summary>
        Public ReadOnly Raised As New List(Of String)
        Public ReadOnly Comm As SerialHID

        Sub New()
            ' Handle first, then a clean registry, then a SerialHID whose handlers are attached
            ' before polling resumes; FindTheHid must succeed, so a FakeBoard has to be running
            ' before a Poller is built.
            CreateHandle()
            ClearRegistry()
            Comm = New SerialHID
            AddHandler Comm.readStatus, AddressOf Status
            AddHandler Comm.readRelePosition, AddressOf Position
            Assert.True(Comm.FindTheHid())
            Comm.resumeRX()
        End Sub

        Private Sub Status(ByVal sender As Object, ByVal buffer() As Byte)
            ' Eight characters from offset 4 of the raised buffer, which the test below compares
            ' with the data given to Record.
            Raised.Add("status " & System.Text.Encoding.ASCII.GetString(buffer, 4, 8))
        End Sub

        Private Sub Position(ByVal sender As Object, ByVal buffer() As Byte)
            Raised.Add("position " & System.Text.Encoding.ASCII.GetString(buffer, 4, 8))
        End Sub
    End Class

    <Fact>
    Sub OnlyWellFramedRecordsOfType1And2AreRaised()
        ' Frame one starts with '!', frame two ends in '?' instead of CR, and frame three is of
        ' type 3; none of them is raised, so the first three raised are the type 2 frame, the type
        ' 1 frame and then the default answer.
        Dim frames As New Queue(Of String)({"!" & ChrW(1) & ChrW(9) & ChrW(0) & "00000000" & vbCr,
                                           ":" & ChrW(1) & ChrW(9) & ChrW(0) & "00000000" & "?",
                                           FakeBoard.Record(3, "00000000"),
                                           FakeBoard.Record(2, "01000000"),
                                           FakeBoard.Record(1, "10000000")})
        ' The queue is dequeued only on the board's server thread, and every command, whatever it
        ' is, takes the next frame.
        Using board As New FakeBoard(Function(command) If(frames.Count > 0, frames.Dequeue, FakeBoard.Record(1, "11111111")))
            RunUi(Sub()
                      Dim poller As New Poller
                      Assert.True(WaitFor(Function() poller.Raised.Count >= 3))
                      ' Polling is paused before the port closes, and both happen before the board
                      ' goes away at the end of the Using.
                      poller.Comm.pauseRX()
                      poller.Comm.ClosePort()
                      Assert.Equal({"position 01000000", "status 10000000", "status 11111111"}, poller.Raised.Take(3))
                  End Sub)
        End Using
    End Sub

    <Fact>
    Sub PollingResumesAfterAReadThatFailed()
        RunUi(Sub()
                  Dim poller As Poller
                  Using lines As New LogLines
                      ' The silent board takes the first poll and never answers; after it is
                      ' disposed the failed read is logged, and the same SerialHID must then find
                      ' the next board and poll it again after resumeRX.
                      Using silent As New FakeBoard(Function(command) Nothing)
                          poller = New Poller
                          ' FakeBoard records commands without the CR, so ":01" here has no
                          ' trailing space.
                          Assert.True(WaitFor(Function() silent.Count(":01") = 1))
                      End Using
                      Assert.True(WaitFor(Function() lines.Has("HID: collect data ERROR device not connected.")))
                  End Using
                  Using board As New FakeBoard(Function(command) FakeBoard.Record(1, "00000000"))
                      Assert.True(poller.Comm.FindTheHid())
                      poller.Comm.resumeRX()
                      Assert.True(WaitFor(Function() board.Count(":01") >= 2))
                      poller.Comm.pauseRX()
                      poller.Comm.ClosePort()
                  End Using
              End Sub)
    End Sub

    <Fact>
    Sub ARecordOfLengthZeroStopsPolling()
        ' The record declares a data length of zero; after it no further poll arrives in 1.5
        ' seconds of pumping.
        Using board As New FakeBoard(Function(command) ":" & ChrW(1) & ChrW(0) & ChrW(0) & vbCr)
            RunUi(Sub()
                      Dim poller As New Poller
                      Assert.True(WaitFor(Function() board.Count(":01") = 1))
                      Pump(1500)
                      Assert.Equal(1, board.Count(":01"))
                      poller.Comm.ClosePort()
                  End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' The dialog gets a fresh SerialHID and tryToConnect runs to its end, so status and label can
    ''' be read on return.
    ''' </summary>
    Private Shared Function Connect() As frmConnectRemoteCtrl
        ClearRegistry()
        Dim dialog As frmConnectRemoteCtrl = Forms.frmConnectRemoteCtrl
        dialog.comm = New SerialHID
        dialog.tryToConnect()
        Return dialog
    End Function

    <Fact>
    Sub TheIdAnswerMustNameTheBoardAndGivesTheFirmware()
        ' Every command other than ":99" gets ":ACK " so the later steps succeed; the version
        ' field "02.07" becomes versionFW, and the trailing name here differs in letter case from
        ' the test command window's answer yet is still found.
        Using board As New FakeBoard(Function(command) If(command = ":99", ":99 ID RCtrl-8REL 02.07 TELTATIX rctrl" & vbCr, ":ACK " & vbCr))
            RunUi(Sub()
                      Dim dialog As frmConnectRemoteCtrl = Connect()
                      Assert.Equal(2, dialog.status)
                      Assert.Equal("02.07", CommonRCtrl.versionFW)
                      Assert.Equal("RCtrl unit found.", dialog.lblMessage.Text)
                  End Sub)
        End Using
        ' Same model and version but another name after them: status 0 and not found.
        Using board As New FakeBoard(Function(command) ":99 ID RCtrl-8REL 01.02 another unit" & vbCr)
            RunUi(Sub()
                      Dim dialog As frmConnectRemoteCtrl = Connect()
                      Assert.Equal(0, dialog.status)
                      Assert.Equal("RCtrl unit not found.", dialog.lblMessage.Text)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Sub ABoardThatAnswersNothingIsAskedThreeTimesAndNotFound()
        ' An answer of only CR counts as no answer: the ID command is sent three times before
        ' status 0 is given.
        Using board As New FakeBoard(Function(command) vbCr)
            RunUi(Sub()
                      Dim dialog As frmConnectRemoteCtrl = Connect()
                      Assert.Equal(0, dialog.status)
                      Assert.Equal(3, board.Count(":99"))
                  End Sub)
        End Using
    End Sub

    <Fact>
    Sub OnlyTheExactAckIsTaken()
        ' ":ACK " with its trailing space is accepted; ":ACK" without it is refused, and sendAck
        ' then tries three times in all.
        Using board As New FakeBoard(Function(command) If(command = ":95", ":ACK " & vbCr, ":ACK" & vbCr))
            RunUi(Sub()
                      Dim dialog As frmConnectRemoteCtrl = Forms.frmConnectRemoteCtrl
                      ClearRegistry()
                      dialog.comm = New SerialHID
                      Assert.True(dialog.comm.FindTheHid())
                      Assert.True(dialog.sendAck(":95" & vbCr))
                      Assert.False(dialog.sendAck(":96" & vbCr))
                      ' The command passed to sendAck ends in CR, which FakeBoard drops when
                      ' recording, so it is counted as ":96".
                      Assert.Equal(3, board.Count(":96"))
                      dialog.comm.ClosePort()
                  End Sub)
        End Using
    End Sub

End Class
