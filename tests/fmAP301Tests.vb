''' <summary>fmAP301, the daily revenue reports: opening, its options and its reports on a day of rows.</summary>
Public Class fmAP301Tests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so Init runs before every test here.
    ''' </summary>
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
                ' These options are changed on a form that is then closed. The form built next is
                ' never shown, yet it must read them back, so the saved values are applied as soon
                ' as the form is constructed.
                frm.chkNoDeptTotal.Checked = True
                frm.chkInvCash.Checked = False
                frm.Close()
                frm = New fmAP301
                Assert.True(frm.chkNoDeptTotal.Checked)
                Assert.False(frm.chkInvCash.Checked)
                ' chkNoDeptTotal is turned back off before the last close, so the stored value the
                ' final assertion reads is "N" again and later tests start unchecked.
                frm.chkNoDeptTotal.Checked = False
                frm.Close()
            End Sub)
        ' This is read after Run returns, so it shows what closing the form wrote under section
        ' AP301.
        Assert.Equal("N", GetSetting("AP7", "AP301", "chkNoDeptTotal"))
    End Sub

    <Fact>
    Public Sub DatePickedIntoTheReportDate()
        Run(Sub()
                Dim frm As New fmAP301
                frm.Show()
                ' Answer handles the date dialog that the double-click opens. It sets 9 March 2026
                ' on the calendar and returns True, and the form then writes the date as
                ' yyyy/MM/dd.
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
        ' Each test gets its own instance, so every test starts from DailyData.Load. The rows a
        ' test adds with Exec go on top of what it loaded.
        DailyData.Load()
    End Sub

    ''' <summary>Runs a report with the AP7 setting psKey of psSection at "Y", then sets it to psOff.</summary>
    Private Function WithSetting(ByVal psSection As String, ByVal psKey As String, ByVal psOff As String, ByVal pButton As Func(Of fmAP301, Button)) As Shown
        ' The setting is forced to "Y" for just this one report.
        SaveSetting("AP7", psSection, psKey, "Y")
        Try
            Return DailyData.Report(pButton)
        Finally
            SaveSetting("AP7", psSection, psKey, psOff)
        End Try
    End Function

    ''' <summary>Runs a report with 使用營業總額計算客單價 checked.</summary>
    Private Function ByRevenuePerGuest(ByVal pButton As Func(Of fmAP301, Button)) As Shown
        Return WithSetting("AP301", "chkAvgCustAmtBySales", "N", pButton)
    End Function

    ''' <summary>The text of the daily report in the LANRAREL layout.</summary>
    Private Function LanrarelText() As String
        ' gvCustApp is a global that switches the report layout. The Finally clears it so the
        ' other reports keep the standard layout.
        gvCustApp = "LANRAREL"
        Try
            Return DailyData.Report(Function(f) f.cmdPrint).PageText
        Finally
            gvCustApp = ""
        End Try
    End Function

    <Fact>
    Public Sub A4DailyReport()
        Dim lLines = ByRevenuePerGuest(Function(f) f.cmdPrint).Lines
        Assert.Contains("K1-廚房#1,500#93%#", lLines)
        Assert.Contains("早班#1,654#5#331;", lLines)
        Assert.Contains("0003#80##簽帳+現金30;", lLines)
        ' Only the trimmed text is compared, because the amount is padded into a column.
        Assert.Contains(lLines, Function(l) l.Trim() = "營收淨額:       1,734")
        ' The take-out check is left out of the revenue per guest: (1,774 - 80) / (6 - 1).
        Assert.Contains("總客數:6/營收客單價:339", lLines)
        Assert.Contains("折抵(V001)#-100;", lLines)
        ' The A4 layout labels the order count "Order單數", while the 58mm slip prints " 點單數" for
        ' the same 3.
        Assert.Contains(" Order單數: 3", lLines)
        Assert.Contains("補單#0002 重印;", lLines)
        ' Unlike the slip reports, the A4 report raises no message dialog, and on this data it
        ' prints no check-error line.
        Assert.DoesNotContain(lLines, Function(l) l.StartsWith("(檢核誤差"))
        Assert.Empty(DialogsOf(Of frmMsg)())
    End Sub

    <Fact>
    Public Sub SlipDailyReport8cm()
        ' PrintCheck58mm is not set, so cmdPrintS prints the 8cm slip.
        Dim lLines = DailyData.Report(Function(f) f.cmdPrintS).Lines
        ' No bill printer is installed here: the code says so and prints on the form's device.
        Assert.StartsWith("帳單印表機未設定", DialogsOf(Of frmMsg)()(0).Texts(0))
        Assert.Contains("晚班#80#1#80;", lLines)
        ' The service charge of 154 matches the 154 that both the shift and day totals of the bill
        ' detail list.
        Assert.Contains(lLines, Function(l) l.Trim() = "服務費:        154")
    End Sub

    <Fact>
    Public Sub SlipDailyReport58mm()
        ' This report needs two settings. ByRevenuePerGuest sets one and resets it, and this one
        ' is set by hand and cleared in the Finally.
        SaveSetting("AP7", "KP", "PrintCheck58mm", "Y")
        Try
            Dim lShown As Shown = ByRevenuePerGuest(Function(f) f.cmdPrintS)
            Assert.Contains("早班#1,654#5#331;", lShown.Lines)
            ' Matches takes a regular expression, and " +" allows the padding that lines up the
            ' columns.
            Assert.Matches("收銀現金 +1筆 +634", lShown.PageText)
            Assert.Contains("總客數:6/營收客單價:339", lShown.Lines)
            Assert.Contains("折抵(V001)#-100;", lShown.Lines)
            Assert.Contains(" 點單數: 3", lShown.Lines)
            Assert.Contains("補單#0002 重印;", lShown.Lines)
        Finally
            SaveSetting("AP7", "KP", "PrintCheck58mm", "")
        End Try
    End Sub

    <Fact>
    Public Sub LanrarelLayout()
        Dim lsText As String = LanrarelText()
        Assert.Contains("營業彙整總表", lsText)
        ' The regular expression allows any padding between the area name, its check count of 2
        ' and its amount of 1,554.
        Assert.Matches("內用 +2 +1,554", lsText)
        Assert.Contains("有效金額 1,734", lsText)
        ' Checks of areas below 81, so not the take-out check (area 90): 1,580 / 2.
        Assert.Matches("總點單數 +2", lsText)
        Assert.Matches("每單平均消費額 +790", lsText)
        Assert.Contains("作廢金額 100", lsText)
    End Sub

    <Fact>
    Public Sub ItemSumCountsEachLineOnceWithItsOwnComplimentaryPortions()
        ' A second 牛排 of type 1 on the menu; 紅茶 also sold at 30, and one 紅茶 at 40 on the house.
        Exec("insert into xxParam (ParamName, ParamValue) values ('DailyReportItemSum', 'Y')",
             "insert into MenuItem (TypeNo, ItemNo, ItemName, Price1) values (1, 2, '牛排', 300)",
             "insert into OrderI (OPDate, RefCheckNo, TypeNo, ItemName, Price, Qty, Amt) values" &
             " ('2026-11-20', '0002', 2, '紅茶', 30, 1, 30), ('2026-11-20', '0002', 2, '紅茶', 40, 1, 0)")
        Dim lShown As Shown = DailyData.Report(Function(f) f.cmdPrint)
        ' Two menu items of type 1 are named 牛排, yet the sold steak appears on only one line. Sold
        ' lines are therefore not counted once for each menu item of the same name.
        Assert.Single(lShown.Lines, Function(l) l.StartsWith("牛排#"))
        Assert.Contains("牛排#300#5#1500;", lShown.Lines)
        Assert.Contains("紅茶#30#1#30;", lShown.Lines)
        ' The tea is listed apart at each price sold. The row with Amt 0 counts among the
        ' complimentary portions checked on the next line.
        Assert.Contains("紅茶#40#3#120;", lShown.Lines)
        Assert.Single(lShown.Lines, Function(l) l.StartsWith("  -招待份數-#"))
        ' The grand total adds the two type subtotals asserted below: 5 + 5 = 10 portions and
        ' 1,500 + 150 = 1,650.
        Assert.Contains("#合計#10#1650;", lShown.Lines)
        ' The first type, of one item, has its own subtotal.
        Assert.Matches("\[主餐\] +加總 +5 +1500", lShown.PageText)
        Assert.Matches("\[飲料\] +加總 +5 +150", lShown.PageText)
    End Sub

    <Fact>
    Public Sub HighDiscountChecksAndUnpricedItems()
        ' Checks discounted by more than 20%; 牛排 and 蛋糕 (not on the menu) sold at a price of their own.
        Exec("insert into xxParam (ParamName, ParamValue) values ('RPT_CheckDiscount', '20')",
             "update OCheck set Discount = 300 where CheckNo = '0002'",
             "insert into OrderI (OPDate, RefCheckNo, TypeNo, ItemName, Price, PriceType, Qty, Amt) values" &
             " ('2026-11-20', '0001', 1, '牛排', 250, 'D', 1, 250), ('2026-11-20', '0001', 2, '蛋糕', 100, 'D', 1, 100)")
        ' chkPriceTypeD is set to "Y" only for this report, so the items sold at price type D get
        ' their own list.
        Dim lShown As Shown = WithSetting("AP301", "chkPriceTypeD", "N", Function(f) f.cmdPrint)
        ' 0.33 is what 300 / 900 rounds to. Check 0002 lists 900 as its first amount in the bill
        ' detail, and the rate is above the 20 set as RPT_CheckDiscount.
        Assert.Matches("0002 +300 +950 +0.33", lShown.PageText)
        ' The 50 in brackets is the menu price less the price sold: 300 - 250. 蛋糕 has no menu
        ' price, so it shows N/A.
        Assert.Contains("牛排-#1#250(50);", lShown.Lines)
        Assert.Contains("蛋糕-#1#100(N/A);", lShown.Lines)
    End Sub

    <Fact>
    Public Sub OtherPayTypeAndPrepaidTotalInA4And58mm()
        ' A check paid by pay type 5 (no code of its own), a deleted one, and a gift voucher sold in advance.
        Exec("insert into OCheck (OPDate, CheckNo, BillTime, ShiftID, CheckAmt, PayType, DelMark) values" &
             " ('2026-11-20', '0005', '20:00:00', '2', 200, '5', ''), ('2026-11-20', '0006', '20:10:00', '2', 300, '5', 'X')",
             "insert into OrderI (OPDate, RefCheckNo, ItemName, RefKPType, Price, Qty, Amt) values ('2026-11-20', '0001', '禮券預收', 'NI', 500, 1, 500)")
        Dim lLines = DailyData.Report(Function(f) f.cmdPrint).Lines
        ' Pay type 5 has no code, so it is shown as the bare 5. Only check 0005 counts, because
        ' check 0006 carries DelMark X.
        Assert.Contains("5#1筆#200", lLines)
        Assert.Contains("   預收代收: 500", lLines)
        ' The same two lines must appear on the 58mm slip. WithSetting clears PrintCheck58mm to ""
        ' afterwards.
        lLines = WithSetting("KP", "PrintCheck58mm", "", Function(f) f.cmdPrintS).Lines
        Assert.Contains("5#1筆#200", lLines)
        Assert.Contains("   預收代收: 500", lLines)
    End Sub

    <Fact>
    Public Sub LanrarelDeductionsBeyondFiveShowTheRestAsOther()
        Exec("insert into OrderI (OPDate, ItemName, RefKPType, Price, Qty, Amt) values" &
             " ('2026-11-20', '折A', '', -10, 6, -60), ('2026-11-20', '折B', '', -10, 5, -50), ('2026-11-20', '折C', '', -10, 4, -40)," &
             " ('2026-11-20', '折D', '', -10, 3, -30), ('2026-11-20', '折E', '', -10, 2, -20), ('2026-11-20', '折F', '', -10, 1, -10)," &
             " ('2026-11-20', '折G', '', -5, 1, -5)")
        Dim lsText As String = LanrarelText()
        ' 折A to 折E are the first five deductions, and each of them keeps its own line.
        Assert.Matches("折E +2 +20", lsText)
        ' The two deductions after the fifth are merged as 其它: 1 + 1 = 2 portions and 10 + 5 = 15.
        Assert.Matches("其它 +2 +15", lsText)
    End Sub

    <Fact>
    Public Sub WrongDateSaysSoAndPrintsNothing()
        ' A month of 13 here, and an empty date below, both give the same message, and no print
        ' preview (frmVSPBlank) is opened.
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
        ' Each line is one record of fields split by "|". A check line is followed by its member
        ' and its items, and each shift ends with a 小計 line.
        Dim lLines = DailyData.Report(Function(f) f.cmdPrintD1).Lines
        ' Each shift's checks, each with its member and its items in order, then its subtotal;
        ' the day's total closes the list.
        Assert.Contains("2026/11/20|1|0002|900|90|40|0|0|950|0|950|0|0|0|0|A2|AB00000002;", lLines)
        ' IndexOf finds check 0001, and the three lines after it must be its member line and its
        ' two items in order.
        Dim li As Integer = lLines.IndexOf("2026/11/20|1|0001|640|64|0|0|0|604|604|0|0|0|0|0|A1|AB00000001;")
        Assert.Equal({"會員編號:V001/王小明;", "2026/11/20|1||1|牛排|2|300|600||||||||||;", "2026/11/20|1||2|紅茶|1|40|40||||||||||;"},
                     lLines.Skip(li + 1).Take(3))
        Assert.Contains("2026/11/20|1|小計|1540|154|40|0|0|1554|604|950|0|0|0|0||;", lLines)
        Assert.Contains("2026/11/20|2|小計|80|0|0|0|0|80|30|0|50|0|0|0||;", lLines)
        ' The day's total must be the very last line. It adds the two shift subtotals, for example
        ' 1,540 + 80 = 1,620 and 1,554 + 80 = 1,634.
        Assert.Equal("2026/11/20||合計|1620|154|40|0|0|1634|634|950|50|0|0|0||;", lLines.Last())
        ' An empty date gives a different message from the A4 and slip reports, "請指定帳務日期", and
        ' again opens no preview.
        DailyData.Report(Function(f) f.cmdPrintD1, "")
        Assert.Equal("請指定帳務日期", DialogsOf(Of frmMsg)()(0).Texts(0))
        Assert.Empty(DialogsOf(Of frmVSPBlank)())
    End Sub

    <Fact>
    Public Sub ZoneReport()
        ' A voided check of 內用; 0001 and 0002 each billed the orders of two tables; a band's tea on the house.
        Exec("insert into OCheck (OPDate, CheckNo, CheckDate, BillTime, POSID, ShiftID, TblNo, TblName, CustTotal, OrderAmt, CheckAmt, CashAmt, DelMark)" &
             " values ('2026-11-20', '0004', '2026/11/20', '20:00:00', '01', '2', '1', 'A1', 2, 480, 480, 480, 'X')",
             "update OCheck set Remark = '併桌結帳' where CheckNo in ('0001', '0002')",
             "insert into TblInfo (AreaNo, TblNo, TblName, TblType, TblSeat) values ('A', '3', 'A3', '內用', 4), ('A', '4', 'A4', '內用', 4)",
             "insert into OrderH (OPDate, CheckNo, OrderNo, BillTime, AreaNo, TblNo, TblName) values" &
             " ('2026-11-20', '0001', '4', '12:10:00', 1, 3, 'A3'), ('2026-11-20', '0002', '5', '13:30:00', 1, 4, 'A4')",
             "insert into OrderI (OPDate, CheckNo, RefCheckNo, OrderPID, ItemName, Price, Qty, Amt) values ('2026-11-20', '0002', '0002', '樂團A', '紅茶', 40, 2, 0)")
        Dim lLines = DailyData.Report(Function(f) f.cmdPrint_M).Lines
        ' Check amount = net + tax - deductions + the rest: 1,654 - 100 + 0.
        Assert.Contains("內用|2|5|1,540|0|154|0|40|1,654|0|100|0|1,554|604|950|0|0|0;", lLines)
        Assert.Contains("外帶|1|1|80|0|0|0|0|80|0|0|0|80|30|0|50|0|0;", lLines)
        ' The total row adds the two areas: 2 + 1 = 3 checks, 5 + 1 = 6 guests and 1,554 + 80 =
        ' 1,634. Voided check 0004 adds nothing to these counts.
        Assert.Contains("合計|3|6|1,620|0|154|0|40|1,734|0|100|0|1,634|634|950|50|0|0;", lLines)
        ' The checks marked 併桌結帳 are listed with their amounts in brackets.
        Assert.Contains("0001(604) 0002(950) ", lLines)
        ' The band's 2 teas at 40 are shown as 80 given free, and the line is padded to 32
        ' characters.
        Assert.Contains(FixLenLeft("樂團招待: 80", 32), lLines)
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
        ' 31 November is not a real date, so the same date message as the daily report appears.
        DailyData.Report(Function(f) f.cmdAVMPayCheck, "2026/11/31")
        Assert.Equal("請輸入正確日期", DialogsOf(Of frmMsg)()(0).Texts(0))
    End Sub
End Class
