''' <summary>fmAP303, the sales ranking, on rows the tests put in ORDERI.</summary>
Public Class fmAP303Tests
    Public Sub New()
        Init()
        ' Each test empties these tables and then fills them with the same rows. In November, the
        ' steak sells 2 + 1 = 3 for 900 and the tea sells 5 + 1 = 6 for 240. The October tea row
        ' of 9 for 360 lies outside the November range.
        Clear("OrderI", "MenuType", "MenuItem", "ProdRpt", "xxCode")
        Exec("insert into MenuType (TypeNo, TypeName) values (1, '主餐'), (2, '飲料')",
             "insert into MenuItem (TypeNo, ItemNo, ItemName, Price1) values (1, 1, '牛排', 300), (2, 1, '紅茶', 40)",
             "insert into xxCode (CodeType, Code, Dscp) values ('KPTYPE', 'K1', '廚房'), ('KPTYPE', 'B1', '吧台')",
             "insert into OrderI (OrderDate, TypeNo, ItemName, PriceType, Price, Qty, Amt, ItemType, RefKPType) values " &
             "('2026-11-03', 1, '牛排', '1', 300, 2, 600, '', 'K1'), ('2026-11-04', 1, '牛排', '1', 300, 1, 300, '', 'K1')," &
             "('2026-11-04', 2, '紅茶', '1', 40, 5, 200, '', 'B1'), ('2026-11-05', 2, '紅茶', '1', 40, 1, 40, 'S2', 'B1')," &
             "('2026-10-10', 2, '紅茶', '1', 40, 9, 360, '', 'B1')")
    End Sub

    Private Function OpenForm() As fmAP303
        Dim frm As New fmAP303
        frm.Show()
        ' Every test that uses OpenForm reports over November 2026, which leaves out the October
        ' row.
        frm.txtDateB.Text = "2026/11/01"
        frm.txtDateE.Text = "2026/11/30"
        Return frm
    End Function

    <Fact>
    Public Sub OpeningFillsDepartmentsAndThisMonth()
        ' These settings are saved before the form opens, so opening must restore the 7 and the
        ' check box.
        SaveSetting("AP7", "AP303", "chkNoS2", "Y")
        SaveSetting("AP7", "AP303", "RankCount", "7")
        Run(Sub()
                Dim frm As New fmAP303
                frm.Show()
                Assert.Equal(3, frm.fgKPtype.Rows)
                Assert.Equal("B1", frm.fgKPtype(2, 0))
                ' The dates are not restored from settings. They always start as the first of this
                ' month through today.
                Assert.Equal(FormatFS(DateSerial(Year(Today), Month(Today), 1), gCalendar), frm.txtDateB.Text)
                Assert.Equal(FormatFS(Today, gCalendar), frm.txtDateE.Text)
                Assert.Equal("7", frm.txtRankCount.Text)
                Assert.True(frm.chkNoS2.Checked)
                Assert.False(frm.TabPage.TabPages(1).TabVisible)
                frm.Close()
            End Sub)
        ' chkNoS2 is set back to "N" so the other tests start with S2 lines included.
        SaveSetting("AP7", "AP303", "chkNoS2", "N")
    End Sub

    <Fact>
    Public Sub A4RankingByQuantityAndByAmount()
        Run(Sub()
                Dim frm As fmAP303 = OpenForm()
                ' The rank count of 0 is saved when printing, and the final assertion expects to
                ' read it back.
                frm.txtRankCount.Text = "0"
                frm.optRankQty.Checked = True
                frm.cmdPrint.PerformClick()
                frm.optRankAmt.Checked = True
                frm.cmdPrint.PerformClick()
                frm.Close()
            End Sub)
        Dim lPreviews = DialogsOf(Of frmPrint)()
        Assert.Equal(2, lPreviews.Count)
        Dim lByQty As List(Of String) = lPreviews(0).Lines
        Dim lByAmt As List(Of String) = lPreviews(1).Lines
        ' By quantity the tea (6) leads the steak (3); by amount the steak (900) leads the tea (240).
        Assert.Contains(lByQty, Function(l) l.StartsWith("1#紅茶#飲料#6#40#240#21.1%"))
        Assert.Contains(lByQty, Function(l) l.StartsWith("2#牛排#主餐#3#300#900#78.9%"))
        Assert.Contains(lByAmt, Function(l) l.StartsWith("1#牛排#"))
        Assert.Contains(lByAmt, Function(l) l.Contains("總數量: 9,  總金額: 1,140#100%"))
        Assert.Contains("牛排", lPreviews(1).PageText)
        Assert.Equal("0", GetSetting("AP7", "AP303", "RankCount"))
    End Sub

    <Fact>
    Public Sub A4RankingFiltersAndDepartment()
        ' The 40 produced matches BBQty 10 + Qty 20 + InQty 10, and ODQty 1 of it gives the 2.5%.
        Exec("insert into ProdRpt (ProdDate, ItemName, BBQty, Qty, InQty, ODQty) values ('2026-11-04', '牛排', 10, 20, 10, 1)")
        Run(Sub()
                Dim frm As fmAP303 = OpenForm()
                frm.chkNoS2.Checked = True
                frm.chkPrintODRate.Checked = True
                frm.chkSelectKPType.Checked = True
                ' The department list opens as frmCombo, and picking its index 1 keeps only K1.
                ' Any other dialog is answered False.
                Answer = Function(f)
                             If TypeOf f IsNot frmCombo Then Return False
                             CType(f, frmCombo).lstItems.SelectedIndex = 1
                             Return True
                         End Function
                frm.cmdPrint.PerformClick()
                frm.Close()
            End Sub)
        Dim lLines As List(Of String) = DialogsOf(Of frmPrint)()(0).Lines
        ' Only the kitchen (K1) lines count; the steak's scrap rate is 1 of 40 produced.
        Assert.Contains(lLines, Function(l) l = "1#牛排#主餐#3#300#900#100%#2.5%;")
        Assert.DoesNotContain(lLines, Function(l) l.Contains("紅茶"))
    End Sub

    <Fact>
    Public Sub RangeWithoutRowsSaysNoData()
        Run(Sub()
                Dim frm As fmAP303 = OpenForm()
                frm.txtDateB.Text = "2025/01/01"
                frm.txtDateE.Text = "2025/01/31"
                frm.cmdPrint.PerformClick()
                Assert.Equal(IDMsg("NoData"), frm.lblMsg.Text)
                frm.lblMsg.Text = ""
                ' Text that is not a date also ends in the no-data message, not in a date error.
                frm.txtDateB.Text = "no date"
                frm.cmdPrint.PerformClick()
                Assert.Equal(IDMsg("NoData"), frm.lblMsg.Text)
                frm.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub SlipRankingBy8cm()
        Run(Sub()
                Dim frm As fmAP303 = OpenForm()
                frm.optRankAmt.Checked = True
                frm.cmdPrintS.PerformClick()
                frm.Close()
            End Sub)
        ' No bill printer is installed here: the code says so and prints on the default device.
        Assert.Contains("帳單印表機未安裝:", DialogsOf(Of frmMsg)()(0).Texts(0))
        Dim lLines As List(Of String) = DialogsOf(Of frmVSPBlank)().Last().Lines
        ' Ranked by amount, the steak's 900 comes before the tea's 240.
        Assert.Contains(lLines, Function(l) l.StartsWith("1#牛排#900"))
        Assert.Contains(lLines, Function(l) l.StartsWith("2#紅茶#240"))
    End Sub

    <Fact>
    Public Sub GenRPTHTMLWritesTheWholeRanking()
        Dim lsFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "autobak_rank.html")
        ' The old file is deleted first so that a file left by an earlier run cannot pass the
        ' test.
        If File.Exists(lsFile) Then File.Delete(lsFile)
        Run(Sub()
                Dim frm As New fmAP303
                ' GenRPTHTML runs on a form that is never shown and takes its range from its own
                ' arguments.
                frm.GenRPTHTML("2026/11/01", "2026/11/30", lsFile)
            End Sub)
        Dim lsHtml As String = File.ReadAllText(lsFile)
        Assert.Contains("<td>1</td><td>牛排</td><td>3</td><td>900</td>", lsHtml)
        Assert.Contains("<td>2</td><td>紅茶</td><td>6</td><td>240</td>", lsHtml)
    End Sub

    <Fact>
    Public Sub TwoMonthComparison()
        Run(Sub()
                Dim frm As fmAP303 = OpenForm()
                frm.cmd2M.PerformClick()
                frm.Close()
            End Sub)
        Dim lLines As List(Of String) = DialogsOf(Of frmPrint)().Last().Lines
        ' This period (November) beside the whole month before it (October), banded by share.
        Assert.Contains("比較期間 : 2026/10/01至2026/10/31", lLines)
        ' The last share column adds up the shares in order. The steak's 900 / 1,140 gives 78.95%,
        ' and October's only item gives 100%.
        Assert.Contains("牛排#900#78.95%#78.95%##紅茶#360#100.00%#100.00%#;", lLines)
        ' The tea's 21.05% brings the running share to 100%. October has no second item, so its
        ' columns stay empty.
        Assert.Contains("紅茶#240#21.05%#100.00%######;", lLines)
        Assert.Contains("合計#1,140####合計#360###;", lLines)
    End Sub

    <Fact>
    Public Sub DatesPickedAndStepped()
        Run(Sub()
                Dim frm As fmAP303 = OpenForm()
                Answer = Function(f)
                             CType(f, frmDate).calDate.SetDate(#2/14/2026#)
                             Return True
                         End Function
                Raise(frm.txtDateB, "OnDoubleClick")
                Assert.Equal("2026/02/14", frm.txtDateB.Text)
                ' Stepping moves both dates to a whole month: the month after February is 1 to 31
                ' March.
                Raise(frm.imgNextB, "OnClick")
                Assert.Equal("2026/03/01", frm.txtDateB.Text)
                Assert.Equal("2026/03/31", frm.txtDateE.Text)
                Raise(frm.imgPrevB, "OnClick")
                ' Two steps back from March land on January, and the end date becomes 31 January.
                Raise(frm.imgPrevB, "OnClick")
                Assert.Equal("2026/01/01", frm.txtDateB.Text)
                Assert.Equal("2026/01/31", frm.txtDateE.Text)
                frm.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub LogFileOpensAndMissingErrorFileIsSaid()
        ' gERRFile is a global, so it is saved here and restored once Run has finished.
        Dim lsErr As String = gERRFile
        Run(Sub()
                Dim frm As fmAP303 = OpenForm()
                Raise(frm.lblDate, "OnDoubleClick")
                ' Double-clicking the date label opens a window titled with gLOGFile, which must
                ' be closed before going on.
                Dim lLog As Form = Application.OpenForms.Cast(Of Form).First(Function(f) f.Text = gLOGFile)
                lLog.Close()
                gERRFile = IO.Path.Combine(IO.Path.GetTempPath(), "autobak_none.err")
                ' gERRFile now names a file that does not exist, so the double-click only reports
                ' 沒找到檔案 with that path.
                Raise(frm.lblMode, "OnDoubleClick")
                Assert.Equal("沒找到檔案:" & gERRFile, frm.lblMsg.Text)
                frm.Close()
            End Sub)
        gERRFile = lsErr
    End Sub
End Class
