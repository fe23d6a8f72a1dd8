Imports Microsoft.Win32

''' <summary>
''' What the program does with no board: start, naming a switch, the window's place, the debug log.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' Reads a value under the current user's key REGISTRY_KEY &amp; section; the section key must
    ''' exist, and a missing value gives Nothing.
    ''' </summary>
    Private Shared Function Stored(ByVal section As String, ByVal key As String) As Object
        Return Registry.CurrentUser.OpenSubKey(REGISTRY_KEY & section).GetValue(key)
    End Function

    <Fact>
    Sub StartShowsEightSwitchesLabelledAndPlacedFromTheRegistry()
        RunUi(Sub()
                  ClearRegistry()
                  ' Only switch 3 gets a stored name, so the others keep the default "REMOTE n"
                  ' label; position and size come from the Status section.
                  registryWrite("Main", "3", "PUMP")
                  registryWrite("Status", "MainPosX", 40)
                  registryWrite("Status", "MainPosY", 30)
                  registryWrite("Status", "MainWidth", 600)
                  registryWrite("Status", "MainHeight", 250)
                  Forms.frmMain.Show()

                  Assert.Equal("Remote Control Unit", Forms.frmMain.Text)
                  Assert.Equal({"REMOTE 0", "REMOTE 1", "REMOTE 2", "PUMP", "REMOTE 4", "REMOTE 5", "REMOTE 6", "REMOTE 7"}, Forms.frmMain.switchLabel.Select(Function(l) l.Text))
                  Assert.Equal(New Point(40, 30), Forms.frmMain.Location)
                  Assert.Equal(New Size(600, 250), Forms.frmMain.Size)
                  ' With no board, the start ends not found and off line, with every switch
                  ' yellow.
                  Assert.Equal("RCtrl unit not found.", Forms.frmConnectRemoteCtrl.lblMessage.Text)
                  Assert.Equal("Off Line", Forms.frmMain.tssOnLine.Text)
                  Assert.True(AllSwitches(Color.Yellow))
              End Sub)
    End Sub

    <Fact>
    Sub AnotherStoredVersionWipesTheSettings()
        RunUi(Sub()
                  ClearRegistry()
                  registryWrite("Main", "0", "OLD NAME")
                  ' A stored Version other than the program's wipes the stored settings, so switch
                  ' 0 falls back to its default label and "01.02" is written as the new Version.
                  registryWrite("Main", "Version", "01.01")
                  Forms.frmMain.Show()

                  Assert.Equal("REMOTE 0", Forms.frmMain.switchLabel(0).Text)
                  Assert.Equal("01.02", Stored("Main", "Version"))
              End Sub)
    End Sub

    <Fact>
    Sub AClickOffLineDoesNothing()
        RunUi(Sub()
                  ClearRegistry()
                  Forms.frmMain.Show()
                  Raise(Forms.frmMain.switchArray(0), "OnClick")

                  Assert.Equal("OFF", Forms.frmMain.switchArray(0).Tag)
              End Sub)
    End Sub

    <Fact>
    Sub ANamedSwitchIsSavedAndReadBackAtTheNextStart()
        RunUi(Sub()
                  ClearRegistry()
                  Forms.frmMain.Show()
                  Dim label As TextBox = Forms.frmMain.switchLabel(2)
                  ' A double click makes the label editable and shows the edit marker; leaving it
                  ' with the mouse makes it read-only again and stores the text.
                  Raise(label, "OnDoubleClick")
                  Assert.False(label.ReadOnly)
                  Assert.Equal(" EDIT SWITCH LABEL ", Forms.frmMain.tssEdit.Text)
                  label.Text = "FAN"
                  Raise(label, "OnMouseLeave")

                  Assert.True(label.ReadOnly)
                  Assert.Equal("", Forms.frmMain.tssEdit.Text)
              End Sub)
        ' The second RunUi does not clear the registry, so a fresh main form reads back the name
        ' saved in the first.
        RunUi(Sub()
                  Forms.frmMain.Show()
                  Assert.Equal("FAN", Forms.frmMain.switchLabel(2).Text)
              End Sub)
    End Sub

    <Fact>
    Sub ClosingSavesThePlaceAndTheNextStartRestoresIt()
        RunUi(Sub()
                  ClearRegistry()
                  Forms.frmMain.Show()
                  Forms.frmMain.Location = New Point(70, 45)
                  Forms.frmMain.Size = New Size(640, 260)
                  ' Closing stores location and size; the next start, again without clearing the
                  ' registry, restores both.
                  Forms.frmMain.Close()
              End Sub)
        RunUi(Sub()
                  Forms.frmMain.Show()
                  Assert.Equal(New Point(70, 45), Forms.frmMain.Location)
                  Assert.Equal(New Size(640, 260), Forms.frmMain.Size)
              End Sub)
    End Sub

    <Fact>
    Sub ANegativePositionIsNotSavedButTheSizeIs()
        RunUi(Sub()
                  ClearRegistry()
                  Forms.frmMain.Show()
                  ' X is negative, so X and Y are both stored as 0 even though Y was 45, while the
                  ' width is stored as set.
                  Forms.frmMain.Location = New Point(-10, 45)
                  Forms.frmMain.Size = New Size(640, 260)
                  Forms.frmMain.Close()

                  Assert.Equal(0, Stored("Status", "MainPosX"))
                  Assert.Equal(0, Stored("Status", "MainPosY"))
                  Assert.Equal(640, Stored("Status", "MainWidth"))
              End Sub)
    End Sub

    ''' <summary>
    ''' Debug and EnableDebugLog are both set and the log path is the given folder, so Show also
    ''' opens the log window.
    ''' </summary>
    Private Shared Sub StartWithDebugLog(ByVal logFolder As String)
        ClearRegistry()
        registryWrite("Main", "Debug", True)
        registryWrite("Main", "EnableDebugLog", True)
        registryWrite("Main", "DebugLogPath", logFolder)
        Forms.frmMain.Show()
    End Sub

    <Fact>
    Sub TheDebugLogWindowListsSavesAndNamesCommands()
        ' A fresh folder per run, so RCtrlDebug.log holds only this test's lines.
        Dim folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString)).FullName
        RunUi(Sub()
                  StartWithDebugLog(folder)
                  Dim window As frmLog = Forms.frmLog
                  Assert.True(window.Visible)
                  Assert.Contains("5: FATAL", window.tbMessageType.Text)

                  Log.logMsg(2, "CON: Send&Receive [:99")
                  ' The list shows only the "HH:mm:ss.fff" time before the message, while the file
                  ' receives the message followed by CRLF.
                  Assert.Matches("^\d\d:\d\d:\d\d\.\d{3} CON: Send&Receive \[:99$", window.lbHex.Items(window.lbHex.Items.Count - 1))
                  Assert.Contains(" CON: Send&Receive [:99" & vbCrLf, IO.File.ReadAllText(IO.Path.Combine(folder, "RCtrlDebug.log")))

                  ' With verbose on, the command code ":99" is replaced by its name, "[CMD_ID]."
                  window.chbMsgVerbose.Checked = True
                  Log.logMsg(2, "CON: Send&Receive [:99")
                  Assert.EndsWith(" CON: Send&Receive [CMD_ID].", window.lbHex.Items(window.lbHex.Items.Count - 1))

                  CType(window.Controls("btnClear"), Button).PerformClick()
                  Assert.Equal(1, window.lbHex.Items.Count)
                  CType(window.Controls("btnStartStop"), Button).PerformClick()
                  Log.logMsg(0, "not listed")
                  Assert.Equal(2, window.lbHex.Items.Count)

                  ' Clicking the alive-message box stores the setting as the string "False", and
                  ' closing the window stores its X position.
                  Raise(window.chbMsgAlive, "OnClick")
                  Assert.Equal("False", Stored("Main", "DebugAliveMsg"))

                  window.Location = New Point(300, 20)
                  window.Close()
                  Assert.Equal(300, Stored("Main", "DebugPosX"))
              End Sub)
    End Sub

    <Fact>
    Sub VerboseNamesOnlyTheCommandCodesItKnows()
        Dim folder As String = IO.Path.GetTempPath
        RunUi(Sub()
                  StartWithDebugLog(folder)
                  Dim window As frmLog = Forms.frmLog
                  window.chbMsgVerbose.Checked = True
                  Dim shown = Function(text As String)
                                  Log.logMsg(0, text)
                                  ' Substring(13) drops the 12-character "HH:mm:ss.fff" stamp and
                                  ' its space, leaving just the message text.
                                  Return CStr(window.lbHex.Items(window.lbHex.Items.Count - 1)).Substring(13)
                              End Function

                  Assert.Equal("CON: SendACK [CMD_TAKECONTROL].", shown("CON: SendACK [:95]."))
                  ' "Main: 7" is not a command code, so verbose leaves that text unchanged.
                  Assert.Equal("REG: created key [Main: 7].", shown("REG: created key [Main: 7]."))
              End Sub)
    End Sub

    <Fact>
    Sub TheRegistryKeepsReadsBackAndDeletesSettings()
        ClearRegistry()
        ' registryRead returns the default when the value is missing and also stores it; a later
        ' write replaces it.
        Assert.Equal(500, registryRead("UsbPort", "DataCollect", 500))
        Assert.Equal(500, Stored("UsbPort", "DataCollect"))
        registryWrite("UsbPort", "DataCollect", 250)
        Assert.Equal(250, registryRead("UsbPort", "DataCollect", 500))

        registryDelete("UsbPort", "DataCollect")
        Assert.Null(Stored("UsbPort", "DataCollect"))
        ' Passing Nothing for both removes more than one value: the UsbPort section key is gone
        ' afterwards.
        registryDelete(Nothing, Nothing)
        Assert.Null(Registry.CurrentUser.OpenSubKey(REGISTRY_KEY & "UsbPort"))
    End Sub

    <Fact>
    Sub ALogLineIsStampedAndWrittenToTheFileOnlyWhileDebugging()
        Dim file As String = IO.Path.GetTempFileName
        Using lines As New LogLines
            Log.debugLogFileName = file
            ' With flagDebug False the line is still raised to listeners but not written;
            ' GetTempFileName made the file empty, so it ends holding exactly the second line and
            ' its CRLF.
            Log.flagDebug = False
            Log.logMsg(0, "not in the file")
            Log.flagDebug = True
            Log.logMsg(3, "RCtrl: unit NOT CONNECTED.")
            ' Reset so later tests do not append to this file.
            Log.flagDebug = False

            ' Raised lines carry the full "dd/MM/yyyy HH:mm:ss.fff" stamp, unlike the log window's
            ' list.
            Assert.Matches("^\d\d/\d\d/\d{4} \d\d:\d\d:\d\d\.\d{3} not in the file$", lines.Lines(0))
            Assert.Equal(lines.Lines(1) & vbCrLf, IO.File.ReadAllText(file))
        End Using
    End Sub

End Class
