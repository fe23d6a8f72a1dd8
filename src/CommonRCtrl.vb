' Identity constants for the remote control program and its device, the command strings it
' exchanges with the micro, a debug lookup from command code to name, and a restart routine. Each
' command starts with ":" and, except CMD_SendRelePosition, ends with a carriage return.
Imports System.Math
Imports System.IO.Path
Imports System.Reflection

Module CommonRCtrl

    Public Const REGISTRY_KEY As String = "Software\BrareVik\RCtrl\"
    Public Const DEBUG_LOG_FILENAME = "RCtrlDebug.log"

    Public Const VENDOR_ID As UShort = &H4D8 ' identificativo produttore, registrato su usb.org
    Public Const PRODUCT_ID As UShort = &HFE07 ' rev dell'applicazione
    ''' <summary>
    ''' The product code wrapped in an Integer array and held as Object.
    ''' </summary>
    Public ProductID As Object = New Integer() {PRODUCT_ID} ' rev dell'applicazione
    Public Const STR_ID As String = "teltatix RCtrl" ' identificativo breve
    Public Const DESC_ID As String = "teltatix Remote Control" ' descrizione
    Public Const CURRENT_SW As String = "01.02" ' current software release

    Public versionFW As String = "--.--" ' default value until connection
    Public descrFW As String = ""

    Public eventNr As Short

    ' re-testo comando : /0 comando, lunghezza, spec1, spec2 (//24 è il codice di Checksum)
    Public Const CMD_SYNC As String = ":" & vbCr
    Public Const CMD_ReadStatus As String = ":01" & vbCr
    Public Const CMD_SendRelePosition As String = ":02"
    Public Const CMD_ReadRelePosition As String = ":03" & vbCr
    Public Const CMD_TAKECONTROL As String = ":95" & vbCr
    Public Const CMD_EXITCONTROL As String = ":96" & vbCr
    Public Const CMD_ALIVE As String = ":98" & vbCr
    Public Const CMD_ID As String = ":99" & vbCr
    Public Const CMD_RESETPIC As String = ":*" & vbCr

    ''' <summary>
    ''' Most keys are the command codes without the trailing vbCr, but CMD_RESETPIC is keyed with
    ''' its vbCr included. Hashtable.Add throws on a duplicate key, so each new entry needs a
    ''' distinct code.
    ''' </summary>
    Public Function GetCMDTable() As Hashtable ' use for dubugging
        GetCMDTable = New Hashtable
        GetCMDTable.Add(":01", "CMD_ReadStatus")
        GetCMDTable.Add(CMD_SendRelePosition, "CMD_SendRelePosition")
        GetCMDTable.Add(":03", "CMD_ReadRelePosition")
        GetCMDTable.Add(":95", "CMD_TAKECONTROL")
        GetCMDTable.Add(":96", "CMD_EXITCONTROL")
        GetCMDTable.Add(":98", "CMD_ALIVE")
        GetCMDTable.Add(":99", "CMD_ID")
        GetCMDTable.Add(CMD_RESETPIC, "CMD_RESETPIC")
    End Function

    ''' <summary>
    ''' Closes frmMain, then pumps messages about 50 times with 1 ms sleeps so the close can finish
    ''' before Application.Restart. End then stops this instance.
    ''' </summary>
    Public Sub restartApplication()
        Dim assemName As String
        assemName = GetFileName(Application.ExecutablePath)
        MsgBox(assemName & " now restarts.", MsgBoxStyle.Information, STR_ID)
        frmMain.Close()

        Dim i As Integer = 0
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(1)
            i = i + 1
        Loop Until i > 50
        Application.Restart()
        Beep()
        End
    End Sub

End Module
