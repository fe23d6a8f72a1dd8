''' <summary>
''' Levels that SerialHID gives its messages; the numbers are those of Log.MessageType.
''' </summary>
Public Enum LogMsg
    DEBUG = 0
    WARNING = 3
    ERRORS = 4
End Enum

''' <summary>
''' The debug log: every line is stamped "dd/MM/yyyy HH:mm:ss.fff", raised to the log window
''' through logMsgEvt and, while flagDebug is set, appended to debugLogFileName.
''' </summary>
Module Log

    Public flagDebug As Boolean = False
    Public debugLogFileName As String = DEBUG_LOG_FILENAME

    ''' <summary>
    ''' The legend of the log window. Type 5 is fatal.
    ''' </summary>
    Public Enum MessageType
        INFO = 0
        RECEIVED = 1
        SENT = 2
        WARNING = 3
        ERRORS = 4
        FATAL = 5
    End Enum

    Public Event logMsgEvt(ByVal msg As String, ByVal messageType As Integer)

    Public Sub logMsg(ByVal level As Integer, ByVal msg As String)
        Dim line As String = Date.Now.ToString("dd/MM/yyyy HH:mm:ss.fff") & " " & msg

        RaiseEvent logMsgEvt(line, level)
        If flagDebug Then
            SyncLock frmLog.lockFile
                IO.File.AppendAllText(debugLogFileName, line & vbCrLf)
            End SyncLock
        End If
    End Sub

    Public Sub logTitle(ByVal title As String)
        logMsg(MessageType.INFO, "----- " & title & " -----")
    End Sub

End Module
