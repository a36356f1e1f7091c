''' <summary>A modal message box with the text and an OK button.</summary>
Public Class frmMsg
    Inherits Form

    Friend WithEvents lblText As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .Height = 40}

    Public Sub New()
        Width = 480 : Height = 240
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(lblText)
        Controls.Add(cmdOK)
        AcceptButton = cmdOK
    End Sub

    ''' <summary>Shows psMsg until it is closed; pbLog also writes it to the log.</summary>
    Public Shared Sub ShowMsg(ByVal psMsg As String, Optional ByVal psTitle As String = "", Optional ByVal pbLog As Boolean = True)
        If pbLog Then WriteLog(psMsg)
        Using frm As New frmMsg
            frm.Text = psTitle
            frm.lblText.Text = psMsg
            frm.ShowDialog()
        End Using
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Close()
    End Sub
End Class
