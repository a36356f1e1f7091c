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

    <Fact>
    Public Sub A4DailyReport()
        Dim lLines = DailyData.Report(Function(f) f.cmdPrint).Lines
        Assert.Contains("K1-廚房#1,500#93%#", lLines)
        Assert.Contains("早班#1,654#5#331;", lLines)
        Assert.Contains("0003#80##簽帳+現金30;", lLines)
        Assert.Contains(lLines, Function(l) l.Trim() = "營收淨額:       1,734")
        Assert.Empty(DialogsOf(Of frmMsg)())
    End Sub

    <Fact>
    Public Sub SlipDailyReport8cm()
        Dim lLines = DailyData.Report(Function(f) f.cmdPrintS).Lines
        ' No bill printer is installed here: the code says so and prints on the form's device.
        Assert.StartsWith("帳單印表機未設定", DialogsOf(Of frmMsg)()(0).Texts(0))
        Assert.Contains("晚班#80#1#80;", lLines)
        Assert.Contains(lLines, Function(l) l.Trim() = "服務費:        154")
    End Sub

    <Fact>
    Public Sub SlipDailyReport58mm()
        SaveSetting("AP7", "KP", "PrintCheck58mm", "Y")
        Try
            Dim lShown As Shown = DailyData.Report(Function(f) f.cmdPrintS)
            Assert.Contains("早班#1,654#5#331;", lShown.Lines)
            Assert.Matches("收銀現金 +1筆 +734", lShown.PageText)
        Finally
            SaveSetting("AP7", "KP", "PrintCheck58mm", "")
        End Try
    End Sub

    <Fact>
    Public Sub LanrarelLayout()
        gvCustApp = "LANRAREL"
        Try
            Dim lsText As String = DailyData.Report(Function(f) f.cmdPrint).PageText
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
        DailyData.Report(Function(f) f.cmdPrint, "2026/13/45")
        Assert.Equal("請輸入正確日期", DialogsOf(Of frmMsg)()(0).Texts(0))
        Assert.Empty(DialogsOf(Of frmVSPBlank)())
        DailyData.Report(Function(f) f.cmdPrintS, "")
        Assert.Equal("請輸入正確日期", DialogsOf(Of frmMsg)()(0).Texts(0))
        Assert.Empty(DialogsOf(Of frmVSPBlank)())
    End Sub
End Class

Public Class fmAP301OtherReportTests
    Public Sub New()
        DailyData.Load()
    End Sub

    <Fact>
    Public Sub BillDetail()
        Dim lLines = DailyData.Report(Function(f) f.cmdPrintD1).Lines
        ' Each shift's checks, then its subtotal; the last shift's line is the day's total.
        Assert.Contains("2026/11/20|1|0002|900|90|40|0|0|950|0|950|0|0|0|0|A2|AB00000002;", lLines)
        Assert.Contains("2026/11/20|1|小計|1540|154|40|0|0|1654|704|950|0|0|0|0||;", lLines)
        Assert.Contains("2026/11/20|2|合計|80|0|0|0|0|80|30|0|50|0|0|0||;", lLines)
        DailyData.Report(Function(f) f.cmdPrintD1, "")
        Assert.Equal("請指定帳務日期", DialogsOf(Of frmMsg)()(0).Texts(0))
        Assert.Empty(DialogsOf(Of frmVSPBlank)())
    End Sub

    <Fact>
    Public Sub ZoneReport()
        Dim lLines = DailyData.Report(Function(f) f.cmdPrint_M).Lines
        Assert.Contains("內用|2|5|1,540|0|154|0|40|1,654|0|0|0|1,654|704|950|0|0|0;", lLines)
        Assert.Contains("外帶|1|1|80|0|0|0|0|80|0|0|0|80|30|0|50|0|0;", lLines)
        Assert.Contains("合計|3|6|1,620|0|154|0|40|1,734|0|0|0|1,734|734|950|50|0|0;", lLines)
        Assert.Contains("作廢張數: 1 金額:100", lLines)
    End Sub

    <Fact>
    Public Sub CashCheckList()
        Dim lsText As String = DailyData.Report(Function(f) f.cmdAVMPayCheck).PageText
        ' Only the cash machine's checks of the day (shift M or shift name AVM), by CheckDate.
        Assert.Matches("0101 +350 +500 +100 +50", lsText)
        Assert.Contains("營業總額: 470", lsText)
        Assert.Contains("收鈔總額: 700", lsText)
        Assert.Contains("退鈔總額: 180", lsText)
        DailyData.Report(Function(f) f.cmdAVMPayCheck, "2026/11/31")
        Assert.Equal("請輸入正確日期", DialogsOf(Of frmMsg)()(0).Texts(0))
    End Sub
End Class
