' Builds a two-row, eight-column TableLayoutPanel at run time and puts a TextBox and a CheckBox in
' its first column. The panel is anchored on all four sides, so it resizes with the form.
Imports System.Windows.Forms

Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        '*****************
        ' Figure 2
        '*****************
        ' layout & format TableLayoutPanel1
        Dim p1 As New TableLayoutPanel
        p1.Location = New Point(26, 12)
        p1.Name = "TableLayoutPanel1"
        p1.Size = New Size(228, 200)
        p1.BackColor = Color.LightBlue
        p1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or _
                    AnchorStyles.Left Or AnchorStyles.Right
        ' assign # columns & # rows to p1
        p1.ColumnCount = 8
        p1.RowCount = 2

        Dim i As Short

        For i = 1 To 8
            ' Eight columns of 12.5% each add up to 100%, so each column gets about 28 px of the
            ' 228-px panel.
            p1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 12.5))
        Next i

        ' Fixed row heights, 60 px and 40 px, total the panel's 200-px height.
        p1.RowStyles.Add(New RowStyle(SizeType.Absolute, 60))
        p1.RowStyles.Add(New RowStyle(SizeType.Absolute, 40))

        ' create & configure TextBox5
        Dim t5 As New TextBox

        t5.Location = New Point(10, 10)
        t5.Text = "I am a TextBox5"
        t5.Size = New Size(200, 30)

        ' create & configure CheckBox1
        Dim chk1 As New CheckBox

        chk1.Location = New Point(10, 50)
        chk1.Text = "Check Me"
        chk1.Size = New Size(200, 30)

        ' add controls to TableLayoutPanel1
        With p1
            ' The panel places each child by its column and row arguments, so the Location values
            ' set above do not decide where the controls appear.
            .Controls.Add(t5, 0, 0)
            .Controls.Add(chk1, 0, 1)
        End With

        ' add TableLayoutPanel1 to form
        Me.Controls.Add(p1)
    End Sub
End Class
