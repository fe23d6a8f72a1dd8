''' <summary>
''' Lets the user pick a remote-control command from two sorted lists, copy its code into the
''' transmit box and send it, over the connection shared through frmConnectRemoteCtrl, listing each
''' reply. Commands come from CommonRCtrl.GetCMDTable at load. updateStatus runs at load, before
''' each send and after each connect attempt, so Send is enabled only when online and Connect only
''' when offline.
''' </summary>
Public Class frmTestCommand
    Dim CMDtable As Hashtable

    '   Methods
    Private Sub frmTestCommand_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim txt As String
        Dim entry As DictionaryEntry

        ' Init Commands Combobox
        cbCommand_1.Items.Clear()
        cbCommand_2.Items.Clear()
        CMDtable = CommonRCtrl.GetCMDTable

        For Each entry In CMDtable
            txt = entry.Value
            ' Values of up to 20 characters are padded to 21, so "[" lands at position 22 and the
            ' key starts at 23, where btnCommand_1_Click reads it.
            Do Until txt.Length > 20
                txt &= " "
            Loop
            txt = txt + "[" + entry.Key + "]"

            cbCommand_1.Items.Add(txt)
            cbCommand_2.Items.Add(entry.Key + " [" + entry.Value + "]")
        Next

        cbCommand_1.Sorted = True
        cbCommand_2.Sorted = True

        ' Set default selection
        cbCommand_1.Text = cbCommand_1.Items(1)
        cbCommand_2.Text = cbCommand_2.Items(1)

        ' Set Port In Use
        lblPort.Text = "Port: " + frmConnectRemoteCtrl.portInUse

        ' Set status
        updateStatus()


    End Sub

    Private Sub btnCommand_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCommand_1.Click

        ' Takes three characters starting at position 23, the start of the bracketed key.
        tbTx_1.Text = Mid(cbCommand_1.Text, 23, 3)

    End Sub

    Private Sub btnCommand_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCommand_2.Click

        ' These entries begin with the key, so its first three characters are taken.
        tbTx_1.Text = Mid(cbCommand_2.Text, 1, 3)

    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click

        updateStatus()

        If frmConnectRemoteCtrl.status = onLineStatus.onLine Then

            ' Chr(13) ends the command; the reply is read straight after and added as one list
            ' line.
            frmConnectRemoteCtrl.sendCMD(tbTx_1.Text + Chr(13))

            lbRx.Items.Add(frmConnectRemoteCtrl.receive)

        End If

    End Sub

    Private Sub btnClearRx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearRx.Click

        lbRx.Items.Clear()

    End Sub

    Private Sub updateStatus()

        Select Case frmConnectRemoteCtrl.status

            Case onLineStatus.inProgress
                btnSend.Enabled = False
                btnConnect.Enabled = False
                lblStatus.Text = "Status: CONNECTING"
            Case onLineStatus.offLine
                btnSend.Enabled = False
                btnConnect.Enabled = True
                lblStatus.Text = "Status: OFF LINE"
            Case onLineStatus.onLine
                btnSend.Enabled = True
                btnConnect.Enabled = False
                lblStatus.Text = "Status: ON LINE"

        End Select

    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click

        frmConnectRemoteCtrl.tryToConnect()
        updateStatus()

    End Sub

End Class
