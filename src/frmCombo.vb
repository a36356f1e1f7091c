''' <summary>A modal list of the rows a statement gives; the caller gets the first column of the chosen one.</summary>
Public Class frmCombo
    Inherits Form

    Friend WithEvents lstItems As New ListBox With {.Dock = DockStyle.Fill}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .Height = 36}
    Friend lblRemark As New Label With {.Dock = DockStyle.Top}
    Private mCodes As New List(Of String)

    Public Sub New()
        Width = 360 : Height = 420
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(lstItems)
        Controls.Add(lblRemark)
        Controls.Add(cmdOK)
    End Sub

    ''' <summary>
    ''' Lists the rows of psSQL (code, description) under psTitle, psDefault chosen first;
    ''' True with psItem set to the chosen code, False when none was chosen.
    ''' </summary>
    Public Shared Function PickItem(ByVal psSQL As String, ByRef psItem As String, ByVal psTitle As String, ByVal psDefault As String, ByVal psRemark As String) As Boolean
        Using frm As New frmCombo
            frm.Text = psTitle
            frm.lblRemark.Text = psRemark
            Dim rs As FitsRS = goFC.Execute(psSQL)
            Do Until rs.EOF
                frm.mCodes.Add(rs(0))
                frm.lstItems.Items.Add(rs(0) & If(rs.FieldCount > 1, " " & rs(1), ""))
                rs.MoveNext()
            Loop
            frm.lstItems.SelectedIndex = frm.mCodes.IndexOf(psDefault)
            If frm.ShowDialog() <> DialogResult.OK OrElse frm.lstItems.SelectedIndex < 0 Then Return False
            psItem = frm.mCodes(frm.lstItems.SelectedIndex)
            Return True
        End Using
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click, lstItems.DoubleClick
        DialogResult = DialogResult.OK
    End Sub
End Class
