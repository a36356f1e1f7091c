''' <summary>A modal month calendar: PickDate is True when a date was picked, DatePicked gives it.</summary>
Public Class frmDate
    Inherits Form

    Friend WithEvents calDate As New MonthCalendar With {.MaxSelectionCount = 1, .Dock = DockStyle.Top}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .Height = 36}
    Private Shared msDatePicked As String = ""

    Public Sub New()
        Width = 300 : Height = 280
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(calDate)
        Controls.Add(cmdOK)
    End Sub

    ''' <summary>The date picked last, in gCalendar's format.</summary>
    Public Shared ReadOnly Property DatePicked As String
        Get
            Return msDatePicked
        End Get
    End Property

    ''' <summary>Shows the calendar at psDate (today when empty) under psTitle.</summary>
    Public Shared Function PickDate(ByVal psDate As String, ByVal psTitle As String) As Boolean
        Using frm As New frmDate
            frm.Text = psTitle
            If IsDate(psDate) Then frm.calDate.SetDate(CDate(psDate))
            If frm.ShowDialog() <> DialogResult.OK Then Return False
            msDatePicked = FormatFS(frm.calDate.SelectionStart, gCalendar)
            Return True
        End Using
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        DialogResult = DialogResult.OK
    End Sub

    Private Sub calDate_DateSelected(ByVal sender As Object, ByVal e As DateRangeEventArgs) Handles calDate.DateSelected
        DialogResult = DialogResult.OK
    End Sub
End Class
