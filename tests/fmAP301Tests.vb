''' <summary>fmAP301, the daily revenue reports: opening, its options and its reports on a day of rows.</summary>
Public Class fmAP301Tests
    Public Sub New()
        Init()
    End Sub

    <Fact>
    Public Sub OpensWithTabsAndRestoresACheckedOption()
        Run(Sub()
                Dim frm As New fmAP301
                frm.Show()
                Assert.Equal(4, frm.TabPage.TabPages.Count)
                Assert.Equal(FormatFS(gOPDate, gCalendar), frm.txtDateB.Text)
                frm.chkNoDeptTotal.Checked = True
                frm.chkInvCash.Checked = False
                frm.Close()
                frm = New fmAP301
                Assert.True(frm.chkNoDeptTotal.Checked)
                Assert.False(frm.chkInvCash.Checked)
                frm.chkNoDeptTotal.Checked = False
                frm.Close()
            End Sub)
        Assert.Equal("N", GetSetting("AP7", "AP301", "chkNoDeptTotal"))
    End Sub

    <Fact>
    Public Sub DatePickedIntoTheReportDate()
        Run(Sub()
                Dim frm As New fmAP301
                frm.Show()
                Answer = Function(f)
                             CType(f, frmDate).calDate.SetDate(#3/9/2026#)
                             Return True
                         End Function
                Raise(frm.txtDateB, "OnDoubleClick")
                Assert.Equal("2026/03/09", frm.txtDateB.Text)
                frm.Close()
            End Sub)
    End Sub
End Class

Public Class fmAP301DailyTests
    Public Sub New()
        DailyData.Load()
    End Sub

    ''' <summary>Runs a report button of fmAP301 on the test day; its last preview comes back (Nothing when none).</summary>
    Private Function Report(ByVal pButton As Func(Of fmAP301, Button), Optional ByVal psDate As String = DailyData.Day) As Shown
        Run(Sub()
                Dim frm As New fmAP301
                frm.Show()
                frm.txtDateB.Text = psDate
                pButton(frm).PerformClick()
                frm.Close()
            End Sub)
        Return DialogsOf(Of frmVSPBlank)().LastOrDefault()
    End Function

    Private Function Lines(ByVal pShown As Shown) As List(Of String)
        Return CType(pShown.Form, frmVSPBlank).FGLines
    End Function

    <Fact>
    Public Sub A4DailyReport()
        Dim lLines = Lines(Report(Function(f) f.cmdPrint))
        Assert.Contains("K1-廚房#1,500#93%#", lLines)
        Assert.Contains("早班#1,654#5#331;", lLines)
        Assert.Contains("0003#80##簽帳+現金30;", lLines)
        Assert.Contains(lLines, Function(l) l.Trim() = "營收淨額:       1,734")
        Assert.Empty(DialogsOf(Of frmMsg)())
    End Sub

    <Fact>
    Public Sub SlipDailyReport8cm()
        Dim lLines = Lines(Report(Function(f) f.cmdPrintS))
        ' No bill printer is installed here: the code says so and prints on the form's device.
        Assert.StartsWith("帳單印表機未設定", DialogsOf(Of frmMsg)()(0).Texts(0))
        Assert.Contains("晚班#80#1#80;", lLines)
        Assert.Contains(lLines, Function(l) l.Trim() = "服務費:        154")
    End Sub

    <Fact>
    Public Sub SlipDailyReport58mm()
        SaveSetting("AP7", "KP", "PrintCheck58mm", "Y")
        Try
            Dim lShown As Shown = Report(Function(f) f.cmdPrintS)
            Assert.Contains("早班#1,654#5#331;", Lines(lShown))
            Assert.Matches("收銀現金 +1筆 +734", lShown.PageText)
        Finally
            SaveSetting("AP7", "KP", "PrintCheck58mm", "")
        End Try
    End Sub

    <Fact>
    Public Sub LanrarelLayout()
        gvCustApp = "LANRAREL"
        Try
            Dim lsText As String = Report(Function(f) f.cmdPrint).PageText
            Assert.Contains("營業彙整總表", lsText)
            Assert.Matches("內用 +2 +1,654", lsText)
            Assert.Contains("有效金額 1,734", lsText)
            Assert.Contains("作廢金額 100", lsText)
        Finally
            gvCustApp = ""
        End Try
    End Sub

    <Fact>
    Public Sub WrongDateSaysSoAndPrintsNothing()
        Report(Function(f) f.cmdPrint, "2026/13/45")
        Assert.Equal("請輸入正確日期", DialogsOf(Of frmMsg)()(0).Texts(0))
        Assert.Empty(DialogsOf(Of frmVSPBlank)())
        Report(Function(f) f.cmdPrintS, "")
        Assert.Equal("請輸入正確日期", DialogsOf(Of frmMsg)()(0).Texts(0))
        Assert.Empty(DialogsOf(Of frmVSPBlank)())
    End Sub
End Class
