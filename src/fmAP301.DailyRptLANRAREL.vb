' Builds a one-page daily summary report for the date in psOPDate and shows it in a preview
' dialog. The report draws on the invoice, ocheck, orderI, orderh, xxCode, menutype and shift
' tables. The first part runs day-level aggregate queries into locals and prints the revenue
' formula box. The report then switches to three columns: discount, dining-type and statistics
' tables in the first, payment, category and deduction tables in the second, and shift,
' family-card and item tables in the third. It returns to a single column for the invoice summary
' and the bonus-redemption block. Totals read early are reused later as each table's 合計 and as the
' base for its 其它 remainder row. Option Compare Text makes the string comparisons here, such as
' the Select Case on pay codes and the empty-name checks, case-insensitive.
Option Compare Text

Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every query filters on opdate = goFC.QuotDate(psOPDate), so the whole report covers exactly
    ''' one operating date. The dialog is modal, so the method returns only after the preview is
    ''' closed; cursor reset and disposal run on both the normal and the error path.
    ''' </summary>
    Private Sub PrintDailyRptByLANRAREL(psOPDate As String)
        ' Any runtime error jumps to ErrorHandle, which reports it and skips the preview entirely,
        ' so a partly built document is never shown.
        On Error GoTo ErrorHandle
        Dim lsClassType As String = ""
        Dim lnCounter As Integer = 0
        ' prt owns the print surface used through prt.vsp; it is disposed in ExitHandle whether or
        ' not the dialog was reached.
        Dim prt As frmVSPBlank = New frmVSPBlank
        Dim lrs As FitsRS, lrs1 As FitsRS, lrs2 As FitsRS

        ' The wait cursor stays on through every query and the preview dialog; only ExitHandle
        ' restores it.
        Cursor = Cursors.WaitCursor

        Dim llAvgAmt As Decimal, llLeft As Decimal, llTop As Decimal
        Dim lnCash2 As Decimal, llCard As Decimal, lnSTCANTEC As Decimal
        Dim lnQ1 As Integer, lnQ2 As Integer, lnQTotal As Integer
        Dim lnCASH As Decimal, llAvgTotAmtTmp As Decimal, llSumAmt As Decimal
        Dim llSumQty As Integer
        Dim llRight As Decimal, llBottom As Decimal, llResultAmtAll As Decimal, llAvResultAmtAll As Decimal
        Dim llResultCountAll As Integer, llAvResultCountAll As Integer
        Dim lnAmt As Decimal
        Dim lnQty As Integer
        Dim lnPayAmt1 As Decimal, lnPayAmt2 As Decimal, lnPayAmt3 As Decimal, lnPayAmt4 As Decimal
        Dim llAvgTotAmt As Decimal, llAmt As Decimal, llQty As Decimal, lnCustAmt As Decimal
        Dim lnCustCount As Integer
        Dim lnCheckCTTL As Decimal
        Dim lnCheckCNT As Integer, lnSTCntAll As Integer, lnCustTotal As Integer
        Dim llCheckATTL As Decimal, lnSTAmt As Decimal, lnCheckQTTL As Decimal
        Dim llCheckDisc As Integer
        Dim llCANCEL01 As Decimal, lnCANCELQTY01 As Decimal, lnTotAMT As Decimal, lnCARDAMT As Decimal
        Dim llATotalAmt As Decimal, llSumAmt1 As Decimal, llDAmt As Decimal, llDQty As Decimal
        Dim llQTotal As Decimal, llCheckTotal As Decimal
        Dim llCheckCount As Integer
        Dim lsFormat As String, lsText As String, lsResultMaxNo As String, lsResultMinNo As String
        Dim laItem() As String
        Dim llCheckPrice As Decimal
        Dim lsCheckNoList As String
        Dim lavBuf() As String
        Dim llAmt01 As Decimal, llQty01 As Decimal
        Dim lsItemName1 As String
        Dim lnCnt1 As Integer
        Dim llSum01 As Decimal
        Dim lsPayID As String, lsPayName As String
        Dim lnCnt2 As Integer
        Dim llAmt02 As Decimal, llQty02 As Decimal
        Dim lsTypeName As String, lsTypeNo As String
        Dim lnCnt3 As Integer
        Dim llAmt03 As Decimal, llQty03 As Decimal
        Dim lsItemName2 As String
        Dim lnCnt4 As Integer
        Dim lnAvgAMT As Decimal, lnShiftDisc As Decimal, lnShiftCancel As Decimal, lnSTTTL As Decimal, llTTL As Decimal
        Dim lnSTCnt As Integer
        Dim lsShiftID As String, lsShiftName As String, lsSubSql As String
        Dim lnCnt5 As Integer
        Dim llAmt04 As Decimal, llQty04 As Decimal
        Dim lsItemName3 As String
        Dim lnCnt6 As Integer

        With prt.vsp
            llLeft = 0 : llTop = 0
            llRight = 0 : llBottom = 0
            lsText = ""
            lsFormat = ""
            ' Every format and row string below uses '#' between cells and ';' to close a row, so
            ' the two settings must agree with those strings.
            .TableSep = "#;"
            .MarginLeft = 200
            .MarginRight = 200
            .MarginTop = 300
            .MarginBottom = 300
            .LineSpacing = 110
            .SpaceBefore = 50
            ' Everything between StartDoc and EndDoc goes into one document, which ShowDialog
            ' later previews.
            .StartDoc()
            .FontSize = 12
            .TextAlign = 7
            lsText = gCustName
            .Paragraph = lsText
            .Paragraph = "營業彙整總表"

            ' Two cells, 5000 + 6000 = 11000 wide, the same width as the full-width boxes drawn
            ' with llLeft + 11000.
            lsFormat = "<5000#>6000;"
            .TableBorder = 0
            .TextAlign = 6

            lsText = "資料日期:" & psOPDate
            lsText = lsText & "#製表人:" & gUserID & "     列印時間:" & FormatFS(Now, "yyyy-MM-dd HH:mm:ss")
            lsText = lsText & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            ' The invoice figures stay zero, and the number range stays empty, when the queries
            ' return no row.
            llResultCountAll = 0 : llResultAmtAll = 0 : llAvResultCountAll = 0 : llAvResultAmtAll = 0
            lsResultMaxNo = ""
            lsResultMinNo = ""

            ' Invoices with an empty delmark are counted as valid and those marked 'X' as voided;
            ' these feed the two electronic-invoice rows printed near the end. Appending "" turns
            ' a null sum into a string before ValFS converts it.
            goFC.SQL = "select count(*) as countRS " & _
                        " , sum(InvAmt) as sumAmt from invoice " & _
                        " where delmark = '' " & _
                        "   and opdate = " & goFC.QuotDate(psOPDate)
            lrs = goFC.Execute("", 0)
            If Not lrs.EOF Then
                llResultAmtAll = ValFS(lrs("SumAmt") & "")
                llResultCountAll = Convert.ToInt32(ValFS(lrs("countRS") & ""))
            End If

            goFC.SQL = "select count(*) as countRS " & _
                        " , sum(InvAmt) as sumAmt from invoice " & _
                        " where delmark = 'X' " & _
                        "   and opdate = " & goFC.QuotDate(psOPDate)
            lrs = goFC.Execute("", 0)
            If Not lrs.EOF Then
                llAvResultAmtAll = ValFS(lrs("SumAmt") & "")
                llAvResultCountAll = Convert.ToInt32(ValFS(lrs("countRS") & ""))
            End If

            ' The number range takes in every invoice of the date, whatever its delmark, so the
            ' printed start and end numbers span voided invoices too.
            goFC.SQL = "select max(invno) as MaxNo " & _
                        " , min(invno) as MinNo from invoice " & _
                        " where opdate = " & goFC.QuotDate(psOPDate)
            lrs = goFC.Execute("", 0)
            If Not lrs.EOF Then
                lsResultMaxNo = (lrs("MaxNo") & "")
                lsResultMinNo = (lrs("MinNo") & "")
            End If

            llATotalAmt = 0 : llCANCEL01 = 0 : lnSTAmt = 0 : lnTotAMT = 0 : llCheckATTL = 0
            llSumAmt1 = 0 : lnCheckCTTL = 0 : llQTotal = 0 : lnCANCELQTY01 = 0
            llCheckDisc = 0 : llCheckCount = 0 : llCheckTotal = 0 : lnCARDAMT = 0 : lnCheckQTTL = 0

            '抓出"作廢單"帳單資料
            goFC.SQL = "Select * from ocheck where delmark = 'X' and opdate = " & goFC.QuotDate(psOPDate)
            ' Voided checks store their figures in remark as '|'-separated fields, and the fifth
            ' field (index 4) is taken as the check's amount. Checks with an empty remark are
            ' skipped and not counted.
            lrs = goFC.Execute("", 0)
            While Not lrs.EOF
                lsCheckNoList = lrs("remark") & ""
                If lsCheckNoList = "" Then
                Else
                    laItem = Split(lsCheckNoList, "|")
                    ' A non-empty remark with fewer than five fields makes laItem(4) raise an
                    ' error, which abandons the report through ErrorHandle.
                    llCheckPrice = ValFS(laItem(4))
                    llCheckCount += 1
                    llCheckTotal = llCheckTotal + llCheckPrice
                End If
                lrs.MoveNext()
            End While

            goFC.SQL = "select count(*) as countRS from ocheck where delmark <> 'X' and discount <> 0 and opdate = " & goFC.QuotDate(psOPDate)
            lrs = goFC.Execute("", 0)
            If Not lrs.EOF Then
                llCheckDisc = Convert.ToInt32(ValFS(lrs("countRS") & ""))
            End If

            ' Positive-price lines outside refkptype 'NI' give the gross revenue and quantity.
            ' These two values are the first term of the formula and also the 合計 row, and the base
            ' for the 其它 row, of the category table.
            goFC.SQL = "select sum(amt) as sumAmt " & _
                        ", sum(qty) as sumQty  " & _
                        "from orderI " & _
                        "where price >= 0 " & _
                        " and refkptype <> 'NI' " & _
                        "and opdate = " & goFC.QuotDate(psOPDate)
            lrs = goFC.Execute("", 0)
            If Not lrs.EOF Then
                llQTotal = ValFS(lrs("sumQty") & "")
                llATotalAmt = ValFS(lrs("SumAmt") & "")
            End If

            ' The amount of 'NI' lines is kept apart from gross revenue and printed as the 預收 term
            ' of the formula.
            goFC.SQL = "select sum(amt) as sumAmt " & _
                        ", sum(qty) as sumQty  " & _
                        "from orderI " & _
                        "where refkptype = 'NI' " & _
                        "and opdate = " & goFC.QuotDate(psOPDate)
            lrs = goFC.Execute("", 0)
            If Not lrs.EOF Then
                lnCARDAMT = ValFS(lrs("SumAmt") & "")
            End If

            ' Negative-price lines with a non-empty refkptype give the 折價 figure, sign-flipped to
            ' positive. This sum includes the pricetype 'D' lines that llDAmt also totals, which
            ' is why those lines are subtracted again before the item-detail table.
            goFC.SQL = "select sum(amt) as sumAmt " & _
                        ", sum(qty) as sumQty from orderI " & _
                        " where price < 0 " & _
                        "and refkptype <> '' " & _
                        " and opdate = " & goFC.QuotDate(psOPDate)
            lrs = goFC.Execute("", 0)
            If Not lrs.EOF Then
                llCANCEL01 = ValFS(lrs("SumAmt") & "") * -1
                lnCANCELQTY01 = ValFS(lrs("sumQty") & "")
            End If

            ' Negative-price lines with an empty refkptype are the 抵扣 figure, flipped to
            ' positive, with their quantity.
            goFC.SQL = "select sum(amt) as sumAmt, sum(qty) as sumQty from orderI " & _
                        "where price < 0 " & _
                        "and refkptype = '' " & _
                        "and opdate = " & goFC.QuotDate(psOPDate)
            lrs = goFC.Execute("", 0)
            If Not lrs.EOF Then
                llCheckATTL = ValFS(lrs("SumAmt") & "") * -1
                lnCheckQTTL = ValFS(lrs("sumQty") & "")
            End If

            lnPayAmt1 = 0 : lnPayAmt2 = 0 : lnPayAmt3 = 0 : lnPayAmt4 = 0 : lnCASH = 0
            lnCustTotal = 0 : lnCheckCNT = 0 : llDAmt = 0 : llDQty = 0

            ' llDAmt and llDQty cover only pricetype 'D' among the 折價 lines, already positive
            ' through amt * -1. They are the 合計 of the discount table and the base for its 其它 row.
            goFC.SQL = "select sum(qty) as sumQty " & _
                        ", sum(amt* -1) as sumAmt " & _
                        " from orderi " & _
                        " where price< 0 and pricetype = 'D' and refkptype <> ''" & _
                        "    and opdate = " & goFC.QuotDate(psOPDate)
            lrs = goFC.Execute("", 0)
            If Not lrs.EOF Then
                llDAmt = ValFS(lrs("sumAmt") & "")
                llDQty = ValFS(lrs("SumQty") & "")
            End If

            ' A single row of sums over the day's non-voided checks feeds several later sections.
            ' Discount becomes the 折扣 term, CheckAmt the 收銀金額 result and the payment table's
            ' total, PayAmt1-4 and CashAmt the payment rows, and custTotal the customer count.
            goFC.SQL = "select sum(CashAmt) as sumCashAmt " & _
                        ",   sum(Payamt1) as sumPayAmt1 " & _
                        ",   sum(Payamt2) as sumPayAmt2 " & _
                        ",   sum(Payamt3) as sumPayAmt3 " & _
                        ",   sum(Payamt4) as sumPayAmt4 " & _
                        ",   sum(CheckAmt) as sumCheckAmt " & _
                        ",  sum(Discount) as sumAmt " & _
                        ",  sum(custTotal) as sumCustTotal " & _
                        " from ocheck  " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "    and delmark <> 'X' "
            lrs = goFC.Execute("", 0)
            If Not lrs.EOF Then
                lnSTAmt = ValFS(lrs("SumAmt") & "")
                lnPayAmt1 = ValFS(lrs("sumPayAmt1") & "")
                lnPayAmt2 = ValFS(lrs("sumPayAmt2") & "")
                lnPayAmt3 = ValFS(lrs("sumPayAmt3") & "")
                lnPayAmt4 = ValFS(lrs("sumPayAmt4") & "")
                lnCASH = ValFS(lrs("sumCashAmt") & "")
                lnCheckCTTL = ValFS(lrs("sumCheckAmt") & "")
                lnCustTotal = Convert.ToInt32(ValFS(lrs("sumCustTotal") & ""))
            End If

            ' Only non-voided checks with at least one orderh row whose areano is below 81 are
            ' counted. This count is printed as 總點單數 and divides the per-check average.
            goFC.SQL = "Select count(*) as countRS from ocheck " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and delmark <> 'X' " & _
                        "   and checkno in ( " & _
                        " select distinct checkno from orderh" & _
                        "   where opdate = " & goFC.QuotDate(psOPDate) & _
                        "    and areano < 81 ) "
            lrs = goFC.Execute("", 0)
            If Not lrs.EOF Then
                lnCheckCNT = Convert.ToInt32(ValFS(lrs("countRS") & ""))
            End If

            llSumAmt1 = 0
            ' Net revenue is gross minus 折價 minus 折扣; for example 10,000 - 500 - 300 gives 9,200.
            ' It is the numerator of both averages in the statistics table.
            lnTotAMT = llATotalAmt - llCANCEL01 - lnSTAmt

            lnQTotal = 0 : lnSTCANTEC = 0 : lnQ2 = 0 : lnQ1 = 0 : llCard = 0 : lnCash2 = 0

            ' These sums cover checks containing a '加值金' or '家族卡儲金' line. Their cash and PayAmt1
            ' are later subtracted from the day's cash and card figures, so 現金消費 and 信用卡消費 leave
            ' out stored-value top-ups; all three sums also fill the family-card table.
            goFC.SQL = "Select sum(checkamt) as sumCheckAmt " & _
                        ",sum(PayAmt1) as sumCardAmt , sum(cashamt) as sumCashAmt from ocheck " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and checkno in ( " & _
                        " select distinct refcheckno from orderi" & _
                        "   where opdate = " & goFC.QuotDate(psOPDate) & _
                        "    and ( itemname = '加值金'or itemname = '家族卡儲金') )"
            lrs1 = goFC.Execute("", 0)
            If Not lrs1.EOF Then
                lnCash2 = ValFS(lrs1("sumCashAmt") & "")
                llCard = ValFS(lrs1("sumCardAmt") & "")
                lnSTCANTEC = ValFS(lrs1("sumCheckAmt") & "")
            End If

            ' count(qty) counts matching lines rather than adding up quantities, so lnQTotal, lnQ1
            ' and lnQ2 are numbers of top-up lines.
            goFC.SQL = "Select count(qty) as sumQty from orderi " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and ( itemname = '加值金'or itemname = '家族卡儲金') "
            lrs1 = goFC.Execute("", 0)
            If Not lrs1.EOF Then
                lnQTotal = Convert.ToInt32(ValFS(lrs1("SumQty") & ""))
            End If

            ' lnQ2 counts top-up lines whose check had a non-zero payamt1, and lnQ1 (next query)
            ' those with a non-zero cashamt. A check paid both ways is counted in both.
            goFC.SQL = "Select count(qty) as sumQty from orderi " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and ( itemname = '加值金'or itemname = '家族卡儲金')" & _
                        "    and refcheckno in ( " & _
                        " select distinct checkno from ocheck " & _
                        "  where opdate = " & goFC.QuotDate(psOPDate) & _
                        "    and payamt1 <> 0 ) "
            lrs1 = goFC.Execute("", 0)
            If Not lrs1.EOF Then
                lnQ2 = Convert.ToInt32(ValFS(lrs1("SumQty") & ""))
            End If

            goFC.SQL = "Select count(qty) as sumQty from orderi " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and ( itemname = '加值金'or itemname = '家族卡儲金')" & _
                        "    and refcheckno in ( " & _
                        " select distinct checkno from ocheck " & _
                        "  where opdate = " & goFC.QuotDate(psOPDate) & _
                        "    and cashamt <> 0 ) "
            lrs1 = goFC.Execute("", 0)
            If Not lrs1.EOF Then
                lnQ1 = Convert.ToInt32(ValFS(lrs1("SumQty") & ""))
            End If

            '營收公式
            .TableBorder = 0
            ' The formula box has a row of labels and a row of figures in the same order; CurrentY
            ' before and after the two rows sets the box drawn around them.
            llLeft = 200
            llTop = .CurrentY
            lsFormat = "<11000;"
            lsText = "營收總額"
            lsText = lsText & "-折價"
            lsText = lsText & "-折扣"
            lsText = lsText & "=營收淨額"
            lsText = lsText & "-抵扣"
            lsText = lsText & "+預收"
            lsText = lsText & "=收銀金額"
            lsText = lsText & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            lsFormat = "<11000;"
            lsText = Format(llATotalAmt, "#,##0")
            lsText = lsText & "-" & Format(llCANCEL01, "#,##0")
            lsText = lsText & "-" & Format(lnSTAmt, "#,##0")
            lsText = lsText & "=" & Format(lnTotAMT, "#,##0")
            lsText = lsText & "-" & Format(llCheckATTL, "#,##0")
            lsText = lsText & "+" & Format(lnCARDAMT, "#,##0")
            ' The figure after the last '=' is the stored CheckAmt sum read from ocheck, not a
            ' result computed from the terms to its left.
            lsText = lsText & "=" & Format(lnCheckCTTL, "#,##0")
            lsText = lsText & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            ' The four lines draw a rectangle from (llLeft, llTop) to (llRight, llBottom); every
            ' table below is boxed the same way after its rows are added.
            llBottom = .CurrentY
            llRight = llLeft + 11000
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)

            ' Moving the top margin to the current position makes the three columns that follow
            ' start below the formula box rather than at the top of the page.
            .CurrentY += 200
            .MarginTop = .CurrentY
            .FontSize = 11
            ' Column 1 holds the discount, dining-type and statistics tables; CurrentColumn moves
            ' to 2 and then 3 further down.
            .Columns = 3
            .ColumnSpacing = 30
            .CurrentColumn = 1
            .TextAlign = 6

            '折扣分析
            .TableBorder = 4    'tbBox
            lsFormat = "<1800~#>800#>900;"
            lsText = "折扣分析#數量#金額;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            .TableBorder = 0
            ' Each column's box is 3500 wide, matching its cell widths (1800 + 800 + 900, or 2500
            ' + 1000). Column 1 boxes start at 200, column 2 boxes at (PageWidth - 3500) / 2, and
            ' column 3 boxes near the right edge.
            llLeft = 200
            llTop = .CurrentY
            llSumAmt = 0
            llSumQty = 0
            lnCounter = 0
            ' Discount lines are grouped by item name with the largest quantities first, so the
            ' named rows are the biggest discounts and the rest fall into 其它.
            goFC.SQL = "select itemname " & _
                        ", sum(qty) as sumqty" & _
                        " , sum(amt * -1 ) as sumamt " & _
                        " from orderi " & _
                        " where price < 0 and pricetype = 'D' " & _
                        "   and opdate = " & goFC.QuotDate(psOPDate) & _
                        " group by itemname " & _
                        " order by sum(qty) desc "
            lrs1 = goFC.Execute("", 0)
            While Not lrs1.EOF
                lsItemName1 = lrs1("ItemName") & ""
                llAmt01 = ValFS(lrs1("SumAmt") & "")  '金額
                llQty01 = ValFS(lrs1("sumQty") & "")  '數量
                ' A name containing '-' is shown as its second part only; for example "A-B-C"
                ' prints as "B".
                lavBuf = Split(lsItemName1, "-")
                If lavBuf.Count() > 1 Then
                    lsItemName1 = lavBuf(1)
                End If
                lrs1.MoveNext()

                '最後一條筆,顯示為其它
                If lnCounter = 10 And lrs1.EOF = False Then
                    lsText = "其它#" & (llDQty - llSumQty) & "#" & FormatFS(llDAmt - llSumAmt, "#,##0") & ";"
                    .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
                    lnCounter += 1
                    Exit While
                End If

                lsText = lsItemName1 & "#" & llQty01 & "#" & FormatFS(llAmt01, "#,##0") & ";"
                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
                llSumAmt = llSumAmt + llAmt01
                llSumQty = llSumQty + llQty01
                lnCounter += 1
            End While

            '不足11條的用空白列補齊
            For lnCnt1 = 1 To 11 - lnCounter
                lsText = "##" & ";"
                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            Next

            ' The total comes from the day-level 'D' query, not from adding up the printed rows.
            lsText = "合計#" & llDQty & "#" & FormatFS(llDAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            '------------------表格内容完--------------------------------
            llBottom = .CurrentY
            llRight = llLeft + 3500
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)

            .CurrentY = .CurrentY + 200
            '餐種統計

            .TableBorder = 4    'tbBox
            lsFormat = "<1800#>800#>900;"
            lsText = "用餐方式#數量#金額;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            llLeft = 200
            llTop = .CurrentY

            .TableBorder = 0
            ' The two variables are zeroed only before the first call, so each row shows whatever
            ' they hold after its own calcTblTypeByCYT call.
            lnCustCount = 0
            lnCustAmt = 0
            calcTblTypeByCYT(psOPDate, "內用", lnCustCount, lnCustAmt)
            lsText = "內用#" & lnCustCount & "#" & FormatFS(lnCustAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            calcTblTypeByCYT(psOPDate, "外帶", lnCustCount, lnCustAmt)
            lsText = "外賣#" & lnCustCount & "#" & FormatFS(lnCustAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            calcTblTypeByCYT(psOPDate, "UE", lnCustCount, lnCustAmt)
            lsText = "UberEats#" & lnCustCount & "#" & FormatFS(lnCustAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            calcTblTypeByCYT(psOPDate, "FP", lnCustCount, lnCustAmt)
            lsText = "FoodPanada#" & lnCustCount & "#" & FormatFS(lnCustAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            '補足整數
            lsText = "##" & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            lsText = "##" & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            llBottom = .CurrentY
            llRight = llLeft + 3500
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)
            .CurrentY += 200

            .TableBorder = 4    'tbBox
            lsFormat = "<2500#>1000;"
            lsText = "統計分析#金額;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            llAvgAmt = 0
            llLeft = 200
            llTop = .CurrentY

            .TableBorder = 0
            lsText = "總來客數#" & lnCustTotal & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            lsText = "總點單數#" & lnCheckCNT & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            ' The zero guard keeps the Decimal division from raising. Int(x * 10 + 0.5) / 10
            ' rounds to one decimal: 9,200 / 37 = 248.648…, times 10 plus 0.5 is 2486.98…, Int
            ' gives 2486, and the result is 248.6.
            If lnCustTotal = 0 Then
                llAvgAmt = 0
            Else
                llAvgAmt = Int((lnTotAMT / lnCustTotal * 10) + 0.5) / 10
            End If

            lsText = "每人平均客單價#" & FormatFS(llAvgAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            If lnCheckCNT = 0 Then
                llAvgAmt = 0
            Else
                llAvgAmt = Int((lnTotAMT / lnCheckCNT * 10) + 0.5) / 10
            End If

            lsText = "每單平均消費額#" & FormatFS(llAvgAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            '空白行
            lsText = "#;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            ' Cash and PayAmt1 are shown net of the amounts paid on top-up checks; for example
            ' 30,000 cash less 2,000 top-up cash prints 28,000.
            lsText = "現金消費#" & FormatFS(lnCASH - lnCash2, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            lsText = "信用卡消費#" & FormatFS(lnPayAmt1 - llCard, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            '補空行
            lsText = "#;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            ' The count and amount come from the voided-check remark loop at the start of the
            ' method.
            lsText = "作廢帳單張數#" & llCheckCount & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            lsText = "作廢帳單金額#" & FormatFS(llCheckTotal, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            llBottom = .CurrentY
            llRight = llLeft + 3500
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)

            '//付款方式
            .CurrentColumn = 2
            .TextAlign = 7
            .TableBorder = 4    'tbBox
            lsFormat = "<2500#>1000;"
            lsText = "付款方式#金額;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            .TableBorder = 0
            ' Column 2 boxes are centred on the page: the box is 3500 wide and its left edge is
            ' half of the width left over.
            llLeft = (.PageWidth - 3500) / 2
            llTop = .CurrentY

            ' Cash always takes the first row. llSumAmt1 adds up every amount printed in this
            ' table so that 其它 can be derived as a remainder of lnCheckCTTL.
            lsText = "現金#" & FormatFS(lnCASH, "#,##0") & ";"
            llSumAmt1 = llSumAmt1 + lnCASH
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            ' Each PayType code with a non-empty description gets a row, in code order.
            goFC.SQL = "select Code , Dscp from xxCode where codetype = 'PayType' order by Code "
            lrs2 = goFC.Execute("", 0)
            lnCounter = 0
            While Not lrs2.EOF
                llSum01 = 0
                lsPayID = lrs2("Code") & ""
                lsPayName = lrs2("Dscp") & ""
                ' MoveNext runs before the empty-name check, so Continue While moves on to the
                ' next code instead of re-reading the same one. A skipped code takes no slot.
                lrs2.MoveNext()
                If lsPayName = "" Then
                    Continue While
                End If
                ' Codes "1" to "4" use the PayAmt1-4 sums read earlier. Any other code gets its
                ' own query, which sums checkamt - CashAmt over the date's checks with that
                ' paytype.
                Select Case lsPayID
                    Case "1"
                        lsText = lsPayName & "#" & FormatFS(lnPayAmt1, "#,##0") & ";"
                        llSum01 = lnPayAmt1
                    Case "2"
                        lsText = lsPayName & "#" & FormatFS(lnPayAmt2, "#,##0") & ";"
                        llSum01 = lnPayAmt2
                    Case "3"
                        lsText = lsPayName & "#" & FormatFS(lnPayAmt3, "#,##0") & ";"
                        llSum01 = lnPayAmt3
                    Case "4"
                        lsText = lsPayName & "#" & FormatFS(lnPayAmt4, "#,##0") & ";"
                        llSum01 = lnPayAmt4
                    Case Else
                        goFC.SQL = "select sum(checkamt - CashAmt) as sumAmt " & _
                                    "from ocheck " & _
                                    " where opdate = " & goFC.QuotDate(psOPDate) & _
                                    "   and paytype = " & QuotStr(lsPayID, False)
                        lrs1 = goFC.Execute("", 0)
                        llSum01 = 0
                        If Not lrs1.EOF Then
                            llSum01 = ValFS(lrs1("SumAmt") & "")
                        End If
                        lsText = lsPayName & "#" & FormatFS(llSum01, "#,##0") & ";"
                End Select

                '超過的付款方式合併為其它
                If lnCounter = 8 And lrs2.EOF = False Then
                    lsText = "其它#" & FormatFS(lnCheckCTTL - llSumAmt1, "#,##0") & ";"
                    .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
                    lnCounter += 1
                    Exit While
                End If

                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
                llSumAmt1 = llSumAmt1 + llSum01
                lnCounter += 1
            End While

            ' Blank rows pad to nine code rows, so with the cash row the table always has at least
            ' ten rows above 合計.
            For lnCnt2 = 1 To 9 - lnCounter
                lsText = "#;"
                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            Next

            lsText = "合計#" & FormatFS(lnCheckCTTL, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            '------------------表格内容完--------------------------------
            llBottom = .CurrentY
            llRight = llLeft + 3500
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)
            .CurrentY += 200

            '類別分析
            .TableBorder = 4    'tbBox
            lsFormat = "<1800#>800#>900;"
            lsText = "類別分析#數量#金額;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            .TableBorder = 0
            llLeft = (.PageWidth - 3500) / 2
            llTop = .CurrentY
            ' Only positive-price, non-'NI' lines with typeno below 130 are grouped, largest
            ' amount first. The 其它 and 合計 rows use the unfiltered gross totals, so when 其它 appears
            ' it also takes in lines with typeno 130 or above.
            goFC.SQL = "select typeno " & _
                        ", sum(qty) as sumQty" & _
                        " , sum(Amt) as sumAmt" & _
                        " from orderi  where price >=0 " & _
                        "   and refkptype <> 'NI'" & _
                        "    and typeno < 130" & _
                        "  and opdate = " & goFC.QuotDate(psOPDate) & _
                        " group by typeno " & _
                        " order by sum(amt) desc "
            lnCounter = 0 : llAmt = 0 : llQty = 0
            lrs1 = goFC.Execute("", 0)
            While Not lrs1.EOF
                lsTypeNo = lrs1("TypeNo") & ""
                llAmt02 = ValFS(lrs1("sumAmt") & "")
                llQty02 = ValFS(lrs1("sumQty") & "")
                lrs1.MoveNext()
                ' The category name is looked up for each group; when menutype has no row, the
                ' label falls back to "類別" followed by the type number.
                goFC.SQL = "select typename from menutype where typeno = " & ValFS(lsTypeNo)
                lsTypeName = "類別" & lsTypeNo
                lrs2 = goFC.Execute("", 0)
                If Not lrs2.EOF Then
                    lsTypeName = lrs2("TypeName") & ""
                End If
                ' Nine categories are named; the tenth slot becomes 其它 only when more groups
                ' remain after it.
                If lnCounter = 9 And lrs1.EOF = False Then
                    lsText = "其它#" & (llQTotal - llQty) & "#" & FormatFS(llATotalAmt - llAmt, "#,##0") & ";"
                    .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
                    lnCounter += 1
                    Exit While
                End If

                lsText = lsTypeName & "#" & llQty02 & "#" & FormatFS(llAmt02, "#,##0") & ";"
                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
                llAmt = llAmt + llAmt02
                llQty = llQty + llQty02
                lnCounter += 1
            End While

            '不足10條的用空白列補齊
            For lnCnt3 = 1 To 10 - lnCounter
                lsText = "##;"
                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            Next

            lsText = "合計#" & llQTotal & "#" & FormatFS(llATotalAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            '------------------表格内容完--------------------------------
            llBottom = .CurrentY
            llRight = llLeft + 3500
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)
            .CurrentY += 200

            '抵扣分析
            .TableBorder = 4    'tbBox
            lsFormat = "<1800~#>800#>900;"
            lsText = "抵扣名稱#數量#金額;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            llLeft = (.PageWidth - 3500) / 2
            llTop = .CurrentY

            .TableBorder = 0
            lnCounter = 0 : llQty = 0 : llAmt = 0
            ' The same rows as the llCheckATTL and lnCheckQTTL day totals (negative price, empty
            ' refkptype), grouped by name; amounts are sign-flipped to positive in the loop.
            goFC.SQL = "select itemname" & _
                        " , sum(amt) as sumAmt  " & _
                        " ,sum(Qty) as sumQty" & _
                        " from orderi " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and price < 0 " & _
                        "   and refkptype = ''" & _
                        "  group by itemname " & _
                        " order by sum(qty) desc "
            lrs = goFC.Execute("", 0)
            While Not lrs.EOF
                llAmt03 = ValFS(lrs("SumAmt") & "") * -1
                llQty03 = ValFS(lrs("SumQty") & "")
                lsItemName2 = lrs("ItemName") & ""
                lrs.MoveNext()

                ' Five deduction names are listed, and the sixth slot becomes 其它 when more
                ' remain: the deduction totals less those listed.
                If lnCounter = 5 And lrs.EOF = False Then
                    lsText = "其它#" & (lnCheckQTTL - llQty) & "#" & FormatFS(llCheckATTL - llAmt, "#,##0") & ";"
                    .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
                    lnCounter += 1
                    Exit While
                End If

                lsText = lsItemName2 & "#" & llQty03 & "#" & FormatFS(llAmt03, "#,##0") & ";"
                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
                llAmt = llAmt + llAmt03
                llQty = llQty + llQty03
                lnCounter += 1
            End While

            '不足6條的用空白列補齊
            For lnCnt4 = 1 To 6 - lnCounter
                lsText = "##;"
                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            Next

            llBottom = .CurrentY
            llRight = llLeft + 3500
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)

            '//班別分析
            .CurrentColumn = 3
            .TextAlign = 8
            .TableBorder = 4    'tbBox
            lsFormat = "<1000#>800#>800#>900;"
            lsText = "班別#客單價#人數#金額;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            llTop = .CurrentY

            ' Column 3 boxes sit 200 from the right edge, mirroring the 200 left margin of column
            ' 1.
            llLeft = .PageWidth - 200 - 3500
            .TableBorder = 0

            ' Each shift gets one row, computed with the same formula as net revenue but limited
            ' to that shift's checks: gross minus 折價 minus discount.
            goFC.SQL = "select shiftID " & _
                        ", shiftName from shift" & _
                        " order by shiftID "
            lrs1 = goFC.Execute("", 0)
            lnCounter = 0 : lnSTCntAll = 0
            llAvgTotAmt = 0 : llAvgTotAmtTmp = 0
            While Not lrs1.EOF
                lsShiftID = lrs1("ShiftID") & ""
                lsShiftName = lrs1("ShiftName") & ""

                lnSTCnt = 0
                llTTL = 0 : lnAvgAMT = 0

                ' lsSubSql picks the check numbers of this shift on the date and is embedded as an
                ' IN list in the two orderi queries.
                lsSubSql = "  select distinct checkno from ocheck where opdate = " & goFC.QuotDate(psOPDate)
                lsSubSql = lsSubSql & " and shiftid =  " & QuotStr(lsShiftID, False)

                lnSTTTL = 0 : lnShiftCancel = 0 : lnShiftDisc = 0
                goFC.SQL = "select sum(Amt) as sumAmt from orderi" & _
                            " where opdate = " & goFC.QuotDate(psOPDate) & _
                            " and refkptype <> 'NI' " & _
                            " and price >= 0 " & _
                            " and refcheckno in ( " & lsSubSql & ")"
                lrs2 = goFC.Execute("", 0)
                If Not lrs2.EOF Then lnSTTTL = ValFS(lrs2("sumAmt") & "")

                goFC.SQL = "select sum(Amt) as sumAmt from orderi" & _
                            " where opdate = " & goFC.QuotDate(psOPDate) & _
                            " and price < 0 " & _
                            "and refkptype <> ''" & _
                            "  and refcheckno in ( " & lsSubSql & ")"
                lrs2 = goFC.Execute("", 0)
                If Not lrs2.EOF Then lnShiftCancel = ValFS(lrs2("sumAmt") & "") * -1

                goFC.SQL = " select sum(custTotal) as sumCust" & _
                            " , sum(discount) as sumAmt " & _
                            "from ocheck where opdate = " & goFC.QuotDate(psOPDate) & _
                            "   and shiftid = " & QuotStr(lsShiftID, False)
                ' The customer count and discount here come straight from ocheck by shiftid, not
                ' through lsSubSql.
                lrs2 = goFC.Execute("", 0)
                If Not lrs2.EOF Then
                    lnShiftDisc = ValFS(lrs2("sumAmt") & "")
                    lnSTCnt = Convert.ToInt32(ValFS(lrs2("sumCust") & ""))
                End If

                llTTL = lnSTTTL - lnShiftCancel - lnShiftDisc

                If lnSTCnt = 0 Then
                    lnAvgAMT = 0
                Else
                    ' Rounded to one decimal like the other averages. It is concatenated without
                    ' FormatFS, so a value such as 248.6 keeps its decimal in the text.
                    lnAvgAMT = Int((llTTL / lnSTCnt * 10) + 0.5) / 10
                End If

                lsText = lsShiftName & "#" & lnAvgAMT & "#" & lnSTCnt & "#" & FormatFS(llTTL, "#,##0") & ";"
                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
                lnSTCntAll = lnSTCntAll + lnSTCnt
                llAvgTotAmt = llAvgTotAmt + llTTL
                lnCounter += 1
                lrs1.MoveNext()
            End While

            ' Blank rows pad to ten shift rows; with more than ten shifts the range is empty and
            ' the table simply grows.
            For lnCnt5 = 1 To 10 - lnCounter
                lsText = "###;"
                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            Next

            If lnSTCntAll = 0 Then
                llAvgTotAmtTmp = 0
            Else
                ' The overall figure divides the sum of shift totals by the sum of shift
                ' customers; it is not an average of the per-shift averages. For example 6,000
                ' over 20 and 3,000 over 10 gives 9,000 / 30 = 300.
                llAvgTotAmtTmp = Int((llAvgTotAmt / lnSTCntAll * 10) + 0.5) / 10
            End If

            lsText = "合計#" & llAvgTotAmtTmp & "#" & lnSTCntAll & "#" & FormatFS(llAvgTotAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            llBottom = .CurrentY
            llRight = llLeft + 3500
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)

            .CurrentY += 200
            '家族卡
            .TableBorder = 4 'tbBox
            lsFormat = "<1800#>800#>900;"
            lsText = "家族卡分析#數量#金額;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            ' The family-card and item tables box at PageWidth - 3700, which differs from the
            ' shift table's PageWidth - 200 - 3500.
            llLeft = .PageWidth - 3700
            llTop = .CurrentY

            .TableBorder = 0
            lsText = "家族卡儲金信用#" & lnQ2 & "#" & FormatFS(llCard, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            lsText = "家族卡儲金現金#" & lnQ1 & "#" & FormatFS(lnCash2, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            ' The 其它 row is what remains after the card and cash parts. For example 10 lines with
            ' 4 card and 5 cash leave 1, and the amounts are taken the same way from the three
            ' top-up sums.
            lsText = "家族卡儲金其它#" & lnQTotal - lnQ1 - lnQ2 & "#" & FormatFS(lnSTCANTEC - llCard - lnCash2, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            goFC.SQL = "select sum(amt) as sumAmt " & _
                        ", sum(Qty) as sumQty from orderi " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and itemname = '家族卡開卡'"
            ' lnSTCANTEC and lnQTotal are reused here, so the remainder row above has to be
            ' printed before they are overwritten.
            lnSTCANTEC = 0 : lnQTotal = 0
            lrs2 = goFC.Execute("", 0)
            If Not lrs2.EOF Then
                lnSTCANTEC = ValFS(lrs2("sumAmt") & "")
                lnQTotal = Convert.ToInt32(ValFS(lrs2("sumQty") & ""))
            End If
            lsText = "家族卡開卡#" & lnQTotal & "#" & FormatFS(lnSTCANTEC, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            goFC.SQL = "select sum(amt) as sumAmt " & _
                        ", sum(Qty) as sumQty from orderi " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and ( itemname = '家族卡費' or itemname = '卡費' )"
            lnSTCANTEC = 0 : lnQTotal = 0
            lrs2 = goFC.Execute("", 0)
            If Not lrs2.EOF Then
                lnSTCANTEC = ValFS(lrs2("sumAmt") & "")
                lnQTotal = Convert.ToInt32(ValFS(lrs2("sumQty") & ""))
            End If
            lsText = "家族卡費#" & lnQTotal & "#" & FormatFS(lnSTCANTEC, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            llBottom = .CurrentY
            llRight = llLeft + 3500
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)

            .CurrentY += 200

            '//  品項明細
            .TableBorder = 4    'tbBox
            lsFormat = "<1800~#>800#>900;"
            lsText = "品項名稱#數量#金額;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            llLeft = .PageWidth - 3700
            llTop = .CurrentY

            .TableBorder = 0
            lnCounter = 0 : llQty = 0 : llAmt = 0
            ' Item detail covers the 折價 lines other than pricetype 'D', grouped by name with the
            ' largest quantities first.
            goFC.SQL = "select itemname" & _
                        " , sum(amt) as sumAmt  " & _
                        " ,sum(Qty) as sumQty" & _
                        " from orderi " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and price < 0 " & _
                        "   and pricetype <> 'D' " & _
                        "   and refkptype <> ''" & _
                        "  group by itemname " & _
                        " order by sum(qty) desc "
            lrs = goFC.Execute("", 0)
            ' The discount lines (pricetype 'D') are removed from the cancel totals here so
            ' that the 其它 row below matches this list, which leaves them out. This must stay
            ' after the formula at 310, which needs the full values.
            lnCANCELQTY01 = lnCANCELQTY01 - llDQty
            llCANCEL01 = llCANCEL01 - llDAmt
            While Not lrs.EOF
                llAmt04 = ValFS(lrs("SumAmt") & "") * -1
                llQty04 = ValFS(lrs("SumQty") & "")
                lsItemName3 = lrs("ItemName") & ""
                lrs.MoveNext()

                ' Eleven items are named; the twelfth slot becomes 其它 when more remain, using the
                ' cancel totals already reduced by the 'D' figures above.
                If lnCounter = 11 And lrs.EOF = False Then
                    lsText = "其它#" & (lnCANCELQTY01 - llQty) & "#" & FormatFS(llCANCEL01 - llAmt, "#,##0") & ";"
                    .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
                    lnCounter += 1
                    Exit While
                End If

                lsText = lsItemName3 & "#" & llQty04 & "#" & FormatFS(llAmt04, "#,##0") & ";"
                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
                llAmt = llAmt + llAmt04
                llQty = llQty + llQty04
                lnCounter += 1
            End While

            '不足12條的用空白列補齊
            For lnCnt6 = 1 To 12 - lnCounter
                lsText = "##;"
                .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)
            Next

            llBottom = .CurrentY
            llRight = llLeft + 3500
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)

            ' Back to a single column for the invoice summary. The six cell widths add up to
            ' 11000, the width of the box drawn around the two rows.
            .Columns = 1 '一行一欄
            .CurrentY += 100
            .TableBorder = 0
            .TextAlign = 6
            llLeft = 200
            llTop = .CurrentY
            lsFormat = ">2000#<1200#>1500#<2300#>1500#<2500;"
            lsText = "電子發票有效張數#"
            lsText = lsText & llResultCountAll & "#"
            lsText = lsText & "有效金額#"
            lsText = lsText & FormatFS(llResultAmtAll, "#,##0") & "#"
            lsText = lsText & "起始號碼#"
            ' The start number is the smallest and the end number the largest invoice number of
            ' the date.
            lsText = lsText & lsResultMinNo & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            lsText = "電子發票作廢張數#"
            lsText = lsText & llAvResultCountAll & "#"
            lsText = lsText & "作廢金額#"
            lsText = lsText & FormatFS(llAvResultAmtAll, "#,##0") & "#"
            lsText = lsText & "終止號碼#"
            lsText = lsText & lsResultMaxNo & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            llBottom = .CurrentY
            llRight = llLeft + 11000
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)

            .CurrentY += 100
            '//紅利兌換
            .TextAlign = 6
            .TableBorder = 4 'tbBox
            ' The header and data rows use the same widths, 2000 + 1200 + 1500 = 4700, which is
            ' the width of the box drawn with llLeft + 4700; only the alignment markers change.
            lsFormat = ">2000#^1200#^1500;"
            lsText = "#數量#金額;"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            llLeft = 200
            llTop = .CurrentY

            .TableBorder = 0
            lnQty = 0 : lnAmt = 0
            ' Each of the three redemption rows sums one exact item name's lines for the date; the
            ' EOF branch resets both figures to zero.
            goFC.SQL = "select sum(amt) as sumAmt " & _
                        " ,sum(Qty) as sumQty from orderi " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and itemname = '紅利點數!'"
            lrs = goFC.Execute("", 0)
            If lrs.EOF Then
                lnAmt = 0
                lnQty = 0
            Else
                lnAmt = ValFS(lrs("SumAmt"))
                lnQty = Convert.ToInt32(ValFS(lrs("SumQty")))
            End If
            lsFormat = "<2000#>1200#>1500;"
            lsText = "紅利點#" & lnQty & "#" & FormatFS(lnAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            goFC.SQL = "select sum(amt) as sumAmt " & _
                        " ,sum(Qty) as sumQty from orderi " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and itemname = '記名禮'"
            lrs = goFC.Execute("", 0)
            If lrs.EOF Then
                lnAmt = 0
                lnQty = 0
            Else
                lnAmt = ValFS(lrs("SumAmt"))
                lnQty = Convert.ToInt32(ValFS(lrs("SumQty")))
            End If
            lsText = "記名禮#" & lnQty & "#" & FormatFS(lnAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            goFC.SQL = "select sum(amt) as sumAmt " & _
                        " ,sum(Qty) as sumQty from orderi " & _
                        " where opdate = " & goFC.QuotDate(psOPDate) & _
                        "   and itemname = '生日禮'"
            lrs = goFC.Execute("", 0)
            If lrs.EOF Then
                lnAmt = 0
                lnQty = 0
            Else
                lnAmt = ValFS(lrs("SumAmt"))
                lnQty = Convert.ToInt32(ValFS(lrs("SumQty")))
            End If
            lsText = "生日禮#" & lnQty & "#" & FormatFS(lnAmt, "#,##0") & ";"
            .AddTable(lsFormat, "", lsText, Nothing, Nothing, True)

            llBottom = .CurrentY
            llRight = llLeft + 4700
            .DrawLine(llLeft, llTop, llLeft, llBottom)
            .DrawLine(llLeft, llTop, llRight, llTop)
            .DrawLine(llRight, llTop, llRight, llBottom)
            .DrawLine(llLeft, llBottom, llRight, llBottom)

            ' EndDoc closes the document before the preview dialog displays it.
            .EndDoc()
        End With

        ' After the dialog closes, control falls through into the cleanup below.
        prt.ShowDialog()
ExitHandle:
        ' Errors during cleanup are ignored so they cannot jump back into ErrorHandle.
        On Error Resume Next
        Me.Cursor = Cursors.Default
        prt.Dispose()
        Exit Sub
ErrorHandle:
        ' ErrorProc receives a fixed routine label, and the GoTo then runs the same cleanup as a
        ' normal exit.
        ErrorProc("fmAP301_PrintDailyRptByLANRAREL")
        GoTo ExitHandle
        Resume Next
    End Sub
End Class
