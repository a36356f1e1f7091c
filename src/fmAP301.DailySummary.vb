Option Compare Text

Partial Public Class fmAP301
    Inherits Form

#Region "登帳匯整階段作業"
    ''' <summary>
    ''' pvOPDate, a date string, is stored in muDaySum and quoted with QuotDate into most queries;
    ''' pvStoreID only reaches muDaySum and the first header line, since the queries filter by date
    ''' alone. The results are left in moPrintForm, fgSlip, muDaySum and mvAR01SendBuf.
    ''' </summary>
    Private Sub DailySummary(ByVal pvOPDate As String, ByVal pvStoreID As String)
        ' Any runtime error jumps to ErrorHandler, which reports it and resumes at the statement
        ' after the failing one, so a failed query or conversion does not stop the method: later
        ' sections still print, and muDaySum can end up holding figures computed before the
        ' failure.
        On Error GoTo ErrorHandler
        Dim RSTmp As FitsRS
        Dim RSCheck As FitsRS
        Dim RSData As FitsRS
        Dim RSDataD As FitsRS
        Dim RSData1 As FitsRS
        Dim vMsg As String = ""
        Dim vREM As String = ""
        Dim vStr As String
        ' Most running totals are declared As Object, so comparisons and arithmetic on them are
        ' resolved at run time from whatever ValFS returned; the Decimal ones such as vTmpAmt and
        ' vNightSubAmt are converted on each assignment.
        Dim vCusts As Object
        Dim vCheckOrderAmt As Object
        Dim vServiceAmt As Object
        Dim vDiscount As Object
        Dim vTaxAmt As Object
        Dim vCheckAmt As Object
        Dim vCheckAmt1 As Object
        Dim vDDown As Object
        Dim vCashAmt As Object
        Dim vPayAmt1 As Object
        Dim vPayAmt2 As Object
        Dim vPayAmt3 As Object
        Dim vPayAmt4 As Object
        ' Sum of the per-check gaps between the OCHECK order amount and the ORDERH order amounts
        ' of that check; it is printed as an overcollection adjustment and added to gross sales.
        Dim vNightSubAmt As Decimal
        Dim vTotals As String
        Dim vLineBuf As String
        Dim vItemName As Object
        Dim vOPDate As Object
        Dim vMainPayType1 As String
        Dim vMainPayType2 As String
        Dim vMainPayType3 As String
        Dim vMainPayType4 As String
        Dim vPosInfo As Object
        Dim vShiftID As Object
        Dim vShiftName As Object
        Dim vTmpAmt As Decimal
        Dim vSChk As Object
        Dim vCashOutToday As Object
        Dim vCSales As Object
        Dim vTypeNo As Object
        Dim vFreeAmt1 As Decimal
        Dim vTQDamt As Object
        Dim vCustAmt As Decimal
        Dim vCardType As Object
        Dim vCardCnt As Object
        Dim vCardAmt As Object
        Dim vAdjustAmt As Object
        Dim vCheckAmt2 As Decimal
        Dim vCheckCnt As Integer
        Dim vConfirm As String
        Dim vDisRate As Decimal
        Dim vCustTotal As Integer
        Dim vPOSAmt As Object
        Dim vRead As Object
        Dim vDisAmt1 As Object
        Dim vAdded As String
        Dim vKPCode As String
        Dim vLastAdjustAmt As Decimal
        Dim vBefStr As String
        Dim vItemFreeAmt As Object
        Dim vKPType As String
        Dim vSignOKBal As Object
        Dim vKPName As String
        Dim vDayLine As Object
        Dim vCustStr As String
        Dim vLastPOS As Decimal
        Dim vOrderAmt1 As Object
        Dim vOrderCnt As Object
        Dim vLineBal As Decimal
        Dim vNILine12 As Decimal
        Dim vSPAmt As Object
        Dim vNILine11 As Decimal
        Dim vPayAmt5 As Decimal
        Dim vLastSales As Decimal
        Dim vRemark1 As Object
        Dim vRptTimeName As Object
        Dim vSaleAmt As Decimal
        Dim vCheckQty As Object
        Dim vSQty As Object
        Dim vTCCusts As Object
        Dim vTotCnt As Object
        Dim vTotCusts As Object
        Dim vTblType As Object
        Dim vCoupon As Object
        Dim vCouponCount As Object
        Dim vTimeB As Object
        Dim vTimeE As Object
        Dim vKPTypeOrderAmt As Object
        Dim vCheckLast As Object
        Dim vPreSale As Object
        Dim vShiftNIChk As Decimal
        Dim vSalesNet As Object
        Dim vOldDOAmt As Object
        Dim vFootStr1 As Object
        Dim vSBal As Object
        Dim vDeptFreeAmt As Object
        Dim vRemark As Object
        Dim vTChkAmt As Object
        Dim vItemType As Object
        Dim vShiftNIAmt As Object
        Dim vDisAmt As String
        Dim vSignAmt1 As Object
        Dim vLPOSDesc As String
        Dim vLCheckAmt As Object
        Dim vLOrderCnt As Object
        Dim vLCustCnt As Object
        Dim vTQSale As Object
        Dim vFreeDiff As Object
        Dim vDisDiff As Decimal
        Dim vCheckNo As Object

        ' The date and store go into muDaySum first, so they are set even when the method stops
        ' early because no settled check exists.
        vOPDate = pvOPDate
        muDaySum.OPDate = vOPDate
        muDaySum.StoreID = pvStoreID

        ' The upload buffer is rebuilt from empty on every run; each appended line ends with
        ' vbCrLf, and only selected summary lines are added to it further down.
        mvAR01SendBuf = ""

        vMsg = _T("  店代號: ") & pvStoreID
        mvAR01SendBuf = mvAR01SendBuf & vMsg & vbCrLf

        vMsg = _T("營業日期: ") & pvOPDate
        mvAR01SendBuf = mvAR01SendBuf & vMsg & vbCrLf

        ' The upload time comes from the machine clock, not from the business date being
        ' summarised.
        vMsg = _T("上傳時間: ") & FormatFS(Now, "YYYY-MM-DD HH:mm")
        mvAR01SendBuf = mvAR01SendBuf & vMsg & vbCrLf

        vMainPayType1 = ""
        vMainPayType2 = ""
        vMainPayType3 = ""
        vMainPayType4 = ""

        ' The four values are filled by reference. vMainPayType1 and vMainPayType2 decide the card
        ' line per terminal and the line without the charge amount.
        getMainPayType(vMainPayType1, vMainPayType2, vMainPayType3, vMainPayType4)

        '檢查基底檔OCHECK
        vSQL = ""
        ' One-row aggregate over all settled checks of the date. Its sums feed the slip, muDaySum
        ' and, through vCheckAmt1, the final comparison with the POS total that is rebuilt from
        ' the report's own sections.
        vSQL = vSQL & "SELECT "
        vSQL = vSQL & "     Sum(CustTotal) as CheckCustTotal"
        vSQL = vSQL & "   , Sum(OrderAmt) as CheckOrderAmt"
        vSQL = vSQL & "   , Sum(Service) as ServiceAmt"
        vSQL = vSQL & "   , Sum(Discount) as DiscountAmt"
        vSQL = vSQL & "   , Sum(DeductAmt) as DeductAmt"
        vSQL = vSQL & "   , Sum(CashAmt) as SumCashAmt "
        vSQL = vSQL & "   , Sum(PayAmt1) as SumPayAmt1 "
        vSQL = vSQL & "   , Sum(PayAmt2) as SumPayAmt2 "
        vSQL = vSQL & "   , Sum(PayAmt3) as SumPayAmt3 "
        vSQL = vSQL & "   , Sum(PayAmt4) as SumPayAmt4 "
        vSQL = vSQL & "   , Sum(Tax) as TaxAmt"
        vSQL = vSQL & "   , Sum(CheckAmt) as CheckAmt"
        vSQL = vSQL & " From OCHECK"
        vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
        '跟登帳作業的總客數一致, 登帳的時候，只有真正結帳的時候才加客數
        vSQL = vSQL & "   AND BillTime <> '' "

        RSCheck = FitsDB.goFC.Execute(vSQL)
        ' An aggregate without GROUP BY normally returns one row even when no check matches, with
        ' NULL sums that reach ValFS as empty text through the appended empty string. When EOF
        ' does occur, the method stops after the message, with only the header lines in the upload
        ' buffer and only date and store in muDaySum.
        If RSCheck.EOF Then
            vMsg = _T("沒有當日交易資料")
            DisplblMsg(lblMsg, vMsg, 0)
            Exit Sub
        End If
        vCusts = ValFS(RSCheck.Item("CheckCustTotal") & "")
        vCheckOrderAmt = ValFS(RSCheck.Item("CheckOrderAmt") & "")
        vServiceAmt = ValFS(RSCheck.Item("ServiceAmt") & "")
        vDiscount = ValFS(RSCheck.Item("DiscountAmt") & "")
        vTaxAmt = ValFS(RSCheck.Item("TaxAmt") & "")
        vCheckAmt = ValFS(RSCheck.Item("CheckAmt") & "")
        vDDown = ValFS(RSCheck.Item("DeductAmt") & "")
        vCashAmt = ValFS(RSCheck.Item("sumCashAmt") & "")
        vPayAmt1 = ValFS(RSCheck.Item("sumPayAmt1") & "")
        vPayAmt2 = ValFS(RSCheck.Item("SumPayAmt2") & "")
        vPayAmt3 = ValFS(RSCheck.Item("SumPayAmt3") & "")
        vPayAmt4 = ValFS(RSCheck.Item("SumPayAmt4") & "")

        muDaySum.CustTotal = vCusts
        ' Cutting fgSlip back to its fixed header rows drops the previous run's slip, so every row
        ' added below belongs to this date.
        fgSlip.Rows = fgSlip.FixedRows

        muDaySum.CheckAmt = vCheckAmt
        muDaySum.CashAmt = vCashAmt
        muDaySum.PayAmt1 = vPayAmt1
        muDaySum.PayAmt2 = vPayAmt2
        muDaySum.PayAmt3 = vPayAmt3
        muDaySum.PayAmt4 = vPayAmt4
        ' Everything not paid in cash counts as other payment: checks totalling 10,000 with 6,500
        ' in cash give PayAmtOther 3,500.
        muDaySum.PayAmtOther = vCheckAmt - vCashAmt

        ' vCheckAmt is later handed to the shift, POS, table and time helpers and reset before the
        ' discount listing, so the OCHECK total is kept here in vCheckAmt1 for the final POS
        ' comparison and for muDaySum.CheckAmt.
        vCheckAmt1 = vCheckAmt
        vNightSubAmt = 0

        '檢查差額帳單
        vSQL = ""
        ' Grouping order headers by check and joining each to its check repeats the same check
        ' amount on every header row, so Avg yields that check's own amount. Example: a check of
        ' 1,000 whose headers sum to 600 + 380 has a gap of 20; checks without a gap are removed
        ' by the HAVING clause.
        vSQL = vSQL & "select orderh.checkno"
        vSQL = vSQL & "  , Sum(orderh.orderamt) as SumOrderAmt"
        vSQL = vSQL & "  , Avg(ocheck.orderamt) as SumCheckOrder"
        vSQL = vSQL & "  ,  (Avg(ocheck.orderamt) - Sum(orderh.orderamt)) as DiffOrderAmt "
        vSQL = vSQL & "  from orderh left join ocheck"
        vSQL = vSQL & "    on orderh.checkno = ocheck.checkno"
        vSQL = vSQL & "  Where ORDERH.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
        vSQL = vSQL & "    AND ORDERH.BillTime <> '' "
        vSQL = vSQL & "  group by orderh.checkno"
        vSQL = vSQL & "  having (Avg(ocheck.orderamt) - Sum(orderh.orderamt)) <> 0"
        RSData = FitsDB.goFC.Execute(vSQL)
        ' The gaps are summed with their signs, so positive and negative differences on different
        ' checks can cancel out.
        Do Until RSData.EOF
            vNightSubAmt = vNightSubAmt + ValFS(RSData.Item("DiffOrderAmt") & "")
            RSData.MoveNext()
        Loop

        ' Everything inside this With block draws on the preview control; nearly every printed
        ' line is also passed to moPrintForm.AddFGLine so a plain-text copy of the report is built
        ' in the same order.
        With moPrintForm.vsp
            .FontSize = 11
            .FontBold = False

            vKPTypeOrderAmt = 0
            ' CurrentY is the vertical drawing position; the small increments throughout only add
            ' spacing between sections.
            .CurrentY = .CurrentY + 100

            vSQL = ""
            ' Department base: the item amounts on settled checks of the date, leaving out NI
            ' items and negative-price lines. It becomes the department total, the denominator for
            ' every department percentage and the starting point of gross sales.
            vSQL = vSQL & "SELECT Sum(i.Amt) as SumAmt "
            vSQL = vSQL & "  FROM ORDERI i Left Join Ocheck c "
            vSQL = vSQL & "    on i.RefCheckNo = c.CheckNo"
            vSQL = vSQL & " Where c.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            vSQL = vSQL & "   AND c.BillTime <> '' "
            ' Each condition pairs "is NULL or <>" because in SQL a NULL compared with <> is not
            ' true, and items with no department or type would otherwise drop out of the base.
            vSQL = vSQL & "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )"
            vSQL = vSQL & "   AND (i.itemtype is NULL or i.ItemType <> 'NI' ) "
            vSQL = vSQL & "   AND i.Price >= 0 "
            RSData = FitsDB.goFC.Execute(vSQL)
            If Not RSData.EOF Then
                vTmpAmt = ValFS(RSData.Item("SumAmt") & "")
                vKPTypeOrderAmt = vTmpAmt
            End If

            '應付金額為零的贈品
            vSQL = ""
            ' Complimentary items are lines with a positive list price charged at zero; their
            ' value is quantity times price, so 2 portions at 150 given free count as 300.
            vSQL = vSQL & "SELECT Sum(Qty * Price) as SumAmt "
            vSQL = vSQL & "  FROM ORDERI i Left Join Ocheck c "
            vSQL = vSQL & "    on i.RefCheckNo = c.CheckNo"
            vSQL = vSQL & " Where c.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            vSQL = vSQL & "   AND c.BillTime <> '' "
            vSQL = vSQL & "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )"
            vSQL = vSQL & "   AND i.ItemType <> 'NI' "
            vSQL = vSQL & "   AND i.Amt = 0 "
            vSQL = vSQL & "   AND i.Price > 0 "
            RSData = FitsDB.goFC.Execute(vSQL)
            If Not RSData.EOF Then
                vTmpAmt = ValFS(RSData.Item("SumAmt") & "")
                vItemFreeAmt = vTmpAmt
            Else
                vItemFreeAmt = 0
            End If

            muDaySum.ItemFreeAmt = vItemFreeAmt
            ' With chkFreeAmt2, complimentary items are shown at list value: they go into the
            ' department base here and into each department row below, and the same amount is
            ' taken out again as item hospitality in the deductions and in net sales. Example:
            ' base 9,700 plus 300 free shows 10,000, and net sales still starts from 10,000 − 300
            ' = 9,700.
            If chkFreeAmt2.Checked Then
                vKPTypeOrderAmt = vKPTypeOrderAmt + vItemFreeAmt
            End If

            ' The check box picks the grouping: by ORDERI ItemCode, filtered on the item's own
            ' OPDate without the OCHECK join, or by the item's department RefKPType over settled
            ' checks. Either way the column is aliased KPType, so the loop below reads both alike.
            If chkPrintItemCodeType.Checked Then
                vSQL = ""
                vSQL = vSQL & "SELECT i.ItemCode as KPType, Sum(i.Qty) as SumQty, Sum(i.Amt) as SumAmt "
                vSQL = vSQL & "  FROM ORDERI i "
                vSQL = vSQL & " Where i.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND i.RefKPType <> 'NI' "
                vSQL = vSQL & "   AND i.RefCheckNo <> '' "
                vSQL = vSQL & "   AND i.Price >= 0 "
                vSQL = vSQL & " Group By i.ItemCode "
                vSQL = vSQL & " Order By i.ItemCode "
            Else
                vSQL = ""
                vSQL = vSQL & "SELECT i.RefKPType as KPType, Sum(i.Qty) as SumQty, Sum(i.Amt) as SumAmt "
                vSQL = vSQL & "  FROM ORDERI i Left Join Ocheck c "
                vSQL = vSQL & "    on i.RefCheckNo = c.CheckNo"
                vSQL = vSQL & " Where c.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND c.BillTime <> '' "
                vSQL = vSQL & "   AND i.RefCheckNo <> '' "
                vSQL = vSQL & "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )"
                vSQL = vSQL & "   AND i.Price >= 0 "
                vSQL = vSQL & " GROUP BY i.RefKPType"
                vSQL = vSQL & " Order BY i.RefKPType"
            End If

            RSData = FitsDB.goFC.Execute(vSQL)

            '8X21 與 A1 的金額與比率欄寬不一樣
            If gvCustApp = "8X21" Then
                vTotals = "<1550#>1250#>600;"
            Else
                If gvCustApp = "A1" Then
                    vTotals = "<1550#>900#>800;"
                Else
                    vTotals = "<1550#>1050#>800;"
                End If
            End If
            ' vTotals and vLineBuf are reused by every department row and the Other row, so both
            ' must stay unchanged until the section total is printed.
            vLineBuf = _T("部門別#金額#比率;")
            ' The empty Then branch only hides the printed table; the rows still reach fgSlip and
            ' the totals, so chkNoDeptTotal changes the paper, not the figures.
            If chkNoDeptTotal.Checked Then
            Else
                .AddTable(vTotals, "", vLineBuf)
                moPrintForm.AddFGLine(vLineBuf)
            End If

            vKPType = ""
            vKPName = ""
            vSBal = 0

            vKPCode = ""
            ' HS_TXNDetail is upper-cased and compared under Option Compare Text, so y and Y both
            ' turn on netting each department's negative-price items into its slip amount; a
            ' missing parameter leaves vKPCode empty and the netting off.
            If Not FitsDB.goFC.GetParamValue("HS_TXNDetail", vKPCode) Then vKPCode = "" Else vKPCode = UCase(vKPCode)
            vSignOKBal = 0

            Do While Not RSData.EOF
                vKPType = RSData.Item("KPtype") & ""
                vSQty = ValFS(RSData.Item("SumQty") & "")
                vTmpAmt = ValFS(RSData.Item("SumAmt") & "")

                ' A row with no department is skipped before it is printed, added to vSBal or
                ' written to fgSlip, so its amount ends up in the Other line below.
                If vKPType = "" Then GoTo NextRecord
                If chkPrintItemCodeType.Checked Then
                    vKPName = vKPType & _T("部門")
                Else
                    ' The department name is the code plus its description from the KPTYPE code
                    ' table, or the code plus the word for department when no description is
                    ' found; in item-code mode no lookup is made.
                    If Not GetCodeDscp("KPTYPE", vKPType, vKPName) Then
                        vKPName = vKPType & _T("部門")
                    Else
                        vKPName = vKPType & "-" & vKPName
                    End If
                End If

                ' Each department gets its own complimentary value, matched by ItemCode through
                ' the menu item's KPType or by RefKPType, so department rows stay in line with the
                ' base that already holds the total complimentary amount.
                If chkFreeAmt2.Checked Then
                    If chkPrintItemCodeType.Checked Then
                        vSQL = ""
                        vSQL = vSQL & "SELECT Sum(i.Qty * i.Price) as DeptFreeAmt "
                        vSQL = vSQL & "  FROM ORDERI i Left Join MENUITEM mi "
                        vSQL = vSQL & "    on i.TypeNo = mi.TypeNo and i.ItemName = mi.ItemName"
                        vSQL = vSQL & " Where i.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                        vSQL = vSQL & "   AND mi.KPType <> 'NI' "
                        vSQL = vSQL & "   AND i.RefCheckNo <> '' "
                        vSQL = vSQL & "   AND i.Amt = 0 "
                        vSQL = vSQL & "    AND i.Price > 0 "
                        vSQL = vSQL & "   AND i.ItemCode = " & QuotStr(vKPType)
                    Else
                        vSQL = ""
                        vSQL = vSQL & "SELECT Sum(i.Qty * i.Price) as DeptFreeAmt "
                        vSQL = vSQL & "  FROM ORDERI i Left Join Ocheck c "
                        vSQL = vSQL & "    on i.RefCheckNo = c.CheckNo"
                        vSQL = vSQL & " Where c.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                        vSQL = vSQL & "   AND c.BillTime <> '' "
                        vSQL = vSQL & "   AND i.RefKPType = " & QuotStr(vKPType)
                        vSQL = vSQL & "   AND i.ItemType <> 'NI' "
                        vSQL = vSQL & "   AND i.Amt = 0 "
                        vSQL = vSQL & "    AND i.Price > 0 "
                    End If

                    RSDataD = FitsDB.goFC.Execute(vSQL)

                    If Not RSDataD.EOF Then
                        vDeptFreeAmt = ValFS(RSDataD.Item("DeptFreeAmt") & "")
                        vTmpAmt = vTmpAmt + vDeptFreeAmt
                    End If
                End If

                ' A base of zero or less leaves the percentage blank instead of dividing by it.
                ' Otherwise whole percentages stay as they are and others round to one place:
                ' 2,500 of 8,000 is 31.25 and prints as 31.3, while 2,000 of 8,000 prints as 25.
                If vKPTypeOrderAmt <= 0 Then
                    vFootStr1 = ""
                Else
                    vFootStr1 = vTmpAmt * 100 / vKPTypeOrderAmt
                    If vFootStr1 <> Int(vFootStr1) Then
                        vFootStr1 = Math.Round(vFootStr1, 1)
                    End If
                End If

                ' vSBal collects the printed amounts before the HS_TXNDetail netting below changes
                ' vTmpAmt, so the Other remainder is measured against what the table shows.
                vSBal = vSBal + vTmpAmt
                vMsg = vKPName & "#"
                vMsg = vMsg & FormatFS(vTmpAmt, gAmtFmt) & "#"
                vMsg = vMsg & FormatFS(vFootStr1, gAmtFmt) & "%#"
                If chkNoDeptTotal.Checked Then
                Else
                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)
                End If

                ' With netting on, the department's negative-price lines are added to its slip
                ' amount and collected in vSignOKBal. Example: a department with 5,000 in sales
                ' and −300 in markdown lines gets a slip row of 4,700, and the −300 is later
                ' removed from the slip's markdown total so it is not counted twice.
                If vKPCode = "Y" Then
                    vSQL = "SELECT Sum(Amt) as SumAmt"
                    vSQL = vSQL & " From ORDERI"
                    vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                    vSQL = vSQL & "   AND RefCheckNo <> '' "
                    vSQL = vSQL & "   AND Price < 0 "
                    vSQL = vSQL & "   AND RefKPType = " & QuotStr(vKPType)
                    RSTmp = FitsDB.goFC.Execute(vSQL)
                    If Not RSTmp.EOF Then
                        vTmpAmt = vTmpAmt + ValFS(RSTmp.Item("SumAmt") & "")
                        vSignOKBal = vSignOKBal + ValFS(RSTmp.Item("SumAmt") & "")
                    End If
                End If

                ' Slip rows are tab-separated type, label and amount; department, other income,
                ' service charge, adjustment and overcollection rows use type C, while markdowns,
                ' discounts, deductions and expenses use type D.
                fgSlip.AddItem("C" & vbTab & vKPName & vbTab & vTmpAmt)
NextRecord:
                RSData.MoveNext()
            Loop

            '处理其他的收入
            If vKPTypeOrderAmt - vSBal > 0.0001 Then
                ' Whatever the base holds beyond the listed departments, including rows without a
                ' department, is printed as Other once it exceeds the 0.0001 tolerance. Its
                ' percentage is truncated with Int and formatted with 00, unlike department rows
                ' which round: a base of 10,000 with 9,400 listed gives 600 at 6 percent.
                vMsg = _T("其它") & "#"
                vMsg = vMsg & FormatFS(vKPTypeOrderAmt - vSBal, gAmtFmt) & "#"
                vFootStr1 = Int((vKPTypeOrderAmt - vSBal) * 100 / vKPTypeOrderAmt)
                vMsg = vMsg & FormatFS(vFootStr1, "00") & "%#"
                If chkNoDeptTotal.Checked Then
                Else
                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)
                End If
                fgSlip.AddItem("C" & vbTab & _T("其它收入") & vbTab & vKPTypeOrderAmt - vSBal)
            End If

            ' The printed department total is the base itself, so it includes the Other line and,
            ' with chkFreeAmt2, the complimentary value.
            If chkNoDeptTotal.Checked Then
            Else
                .CurrentY = .CurrentY + 50
                vMsg = _T("　各部門合計: ") & FixLenRight(Format(vKPTypeOrderAmt, gAmtFmt), 10)
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)
            End If

            ' Service is set to zero first and overwritten only when the day has a service charge.
            muDaySum.OrderAmt = vKPTypeOrderAmt
            muDaySum.Service = 0
            If vServiceAmt <> 0 Then
                .CurrentY = .CurrentY + 50
                vMsg = _T("　　　服務費: ") & FixLenRight(Format(vServiceAmt, gAmtFmt), 10)
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)
                fgSlip.AddItem("C" & vbTab & _T("服務費") & vbTab & vServiceAmt)

                muDaySum.Service = vServiceAmt
            End If

            ' The adjustment is also written to the log, and it is added to gross sales below
            ' whether positive or negative.
            If vNightSubAmt <> 0 Then
                vMsg = _T("      調整金額: ") & FixLenRight(Format(vNightSubAmt, gAmtFmt), 10)
                WriteLog(vMsg)
                .CurrentY = .CurrentY + 50
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)
                fgSlip.AddItem("C" & vbTab & _T("溢收調整") & vbTab & vNightSubAmt)
            End If

            vCoupon = 0
            vCouponCount = 0
            ' Gross sales = department base + service charge + adjustment; for example 10,000 +
            ' 1,000 + 20 gives 11,020. vSalesNet keeps this gross figure and is reused for the
            ' by-sales customer average, while the net figure is built separately in vRead.
            vSalesNet = vKPTypeOrderAmt + vServiceAmt + vNightSubAmt
            ' vDayLine is the width of every separator line drawn from here to the end of the
            ' report.
            vDayLine = 3200
            .DrawLine(.CurrentX, .CurrentY, .CurrentX + vDayLine, .CurrentY)
            .FontBold = True
            .CurrentY = .CurrentY + 100
            vMsg = _T("   營收總額: ") & FixLenRight(Format(vSalesNet, gAmtFmt), 11)
            .Paragraph = (vMsg)
            moPrintForm.AddFGLine("")
            moPrintForm.AddFGLine(vMsg)
            moPrintForm.AddFGLine("")
            .FontBold = False

            ' Markdown items are negative-price lines that belong to a department; their sums are
            ' negative, so vSChk ends as a negative total such as −800.
            vSQL = "SELECT TypeNo, ItemName "
            vSQL = vSQL & "   , Sum(Qty) as SumQty"
            vSQL = vSQL & "   , Sum(Amt) as SumAmt"
            vSQL = vSQL & " From ORDERI"
            vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            vSQL = vSQL & "   AND RefCheckNo <> '' "
            vSQL = vSQL & "   AND Price < 0 "
            vSQL = vSQL & "   AND RefKPType <> '' "
            vSQL = vSQL & " GROUP BY TypeNo, ItemName"
            vSQL = vSQL & " ORDER BY TypeNo, ItemName"

            RSData = FitsDB.goFC.Execute(vSQL)

            .FontSize = 10
            .FontBold = False
            vTotals = "<1350#>550#>1000;"

            vLineBuf = _T(" 折價項目#數量#金 額 ;")
            If Not RSData.EOF Then
                ' msDRNoDoItemDetail = "Y" hides the markdown table, but vSChk still accumulates
                ' every row and the total line prints whenever it is non-zero.
                If msDRNoDoItemDetail <> "Y" Then
                    .AddTable(vTotals, "", vLineBuf)
                    moPrintForm.AddFGLine(vLineBuf)
                End If
            End If
            vSChk = 0
            Do While Not RSData.EOF
                vItemName = RSData.Item("ItemName") & ""
                vSQty = ValFS(RSData.Item("SumQty") & "")
                vTmpAmt = ValFS(RSData.Item("SumAmt") & "")

                vSChk = vSChk + vTmpAmt
                vMsg = ""
                vMsg = vMsg & vItemName & "#"
                vMsg = vMsg & vSQty & "#"
                vMsg = vMsg & FormatFS(vTmpAmt, gAmtFmt) & "#"
                If msDRNoDoItemDetail <> "Y" Then
                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)
                End If
                RSData.MoveNext()
            Loop
            .FontSize = 11
            .FontBold = True
            If vSChk <> 0 Then
                .CurrentY = .CurrentY + 100
                vMsg = _T("   折價合計: ") & FormatFS(vSChk, gAmtFmt)
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)
            End If

            moPrintForm.AddFGLine("")

            ' DOAmt is stored as a positive amount, and vOldDOAmt keeps the signed markdown total
            ' for net sales, because vSChk is adjusted for the slip here and reused as the
            ' deduction total later.
            muDaySum.DOAmt = vSChk * -1
            vOldDOAmt = vSChk
            ' Removing the already-netted department markdowns keeps the slip from counting them
            ' twice: with −800 in total and −300 netted into department rows, the slip's markdown
            ' row shows 500.
            If vKPCode = "Y" Then
                vSChk = vSChk - vSignOKBal
            End If
            fgSlip.AddItem("D" & vbTab & _T("折價合計") & vbTab & vSChk * -1)
            .FontSize = 10
            .FontBold = False

            ' Check-level discounts are grouped by the check's Remark with a count per remark; the
            ' section header is printed only when at least one group exists.
            vSQL = "SELECT Remark, Count(*) as CountRemark, Sum(Discount) as SumDiscount"
            vSQL = vSQL & " From OCHECK"
            vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            vSQL = vSQL & "   AND BillTime <> '' "
            vSQL = vSQL & "   AND Discount <> 0 "
            vSQL = vSQL & " GROUP BY Remark"
            vSQL = vSQL & " Having Sum(Discount) <> 0 "
            vSQL = vSQL & " order By Remark"
            RSData = FitsDB.goFC.Execute(vSQL)
            If Not RSData.EOF Then
                .CurrentY = .CurrentY + 100
                vTotals = "<1250#>650#>900;"
                vLineBuf = _T("折扣異動#筆數#金額;")
                If Not chkNoDiscountDetail.Checked Then
                    .AddTable(vTotals, "", vLineBuf)
                    moPrintForm.AddFGLine(vLineBuf)
                End If
            End If
            vTotals = "<1250#>650#>900;"
            Do While Not RSData.EOF
                vRemark = RSData.Item("Remark") & ""
                If ValFS(RSData.Item("SumDiscount") & "") = 0 Then GoTo NextRemark
                vMsg = ""
                vMsg = vMsg & RSData.Item("Remark")
                vMsg = vMsg & "#"
                vMsg = vMsg & RSData.Item("CountRemark")
                vMsg = vMsg & _T("筆#")
                vMsg = vMsg & RSData.Item("SumDiscount")
                vMsg = vMsg & ";"

                If Not chkNoDiscountDetail.Checked Then
                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)
                End If
NextRemark:
                RSData.MoveNext()
            Loop

            ' OCHECK discounts are positive, so the total is printed negated while
            ' muDaySum.Discount and the slip row carry the positive figure.
            If vDiscount > 0 Then
                .CurrentY = .CurrentY + 100
            End If
            .FontSize = 11
            .FontBold = True
            vMsg = _T("   折扣合計: ") & FormatFS(vDiscount * -1, gAmtFmt)
            .Paragraph = (vMsg)
            moPrintForm.AddFGLine(vMsg)
            moPrintForm.AddFGLine("")
            muDaySum.Discount = vDiscount

            fgSlip.AddItem("D" & vbTab & _T("折扣合計") & vbTab & vDiscount)

            ' The item hospitality line and its slip row appear only with chkFreeAmt2, matching
            ' the amount added to the base earlier.
            If chkFreeAmt2.Checked Then
                vMsg = _T("   單品招待: ") & FormatFS(vItemFreeAmt * -1, gAmtFmt)
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)

                '加上單品招待
                fgSlip.AddItem("D" & vbTab & _T("單品招待") & vbTab & vItemFreeAmt)
            End If

            vNILine11 = 0
            vLineBal = 0
            vNILine12 = 0

            ' chkPayType3NI handles checks paid partly through PayAmt3: vNILine11 sums those
            ' payments and vNILine12 sums each check's NI items capped at that check's PayAmt3.
            ' Example: PayAmt3 500 with NI items of 700 adds 500 to both; with NI items of 200 it
            ' adds 500 and 200.
            If chkPayType3NI.Checked Then
                vSPAmt = 0
                vNILine11 = 0
                vLineBal = 0
                vNILine12 = 0
                '针对被冲回的公司招待-订金金额累加
                vSQL = "SELECT CheckNo, PayAmt3 "
                vSQL = vSQL & " From OCHECK"
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND BillTime <> '' "
                vSQL = vSQL & "   AND PayAmt3 > 0 "
                RSData = FitsDB.goFC.Execute(vSQL)
                Do While Not RSData.EOF
                    vCheckNo = RSData.Item("CheckNo") & ""
                    vSPAmt = ValFS(RSData.Item("PayAmt3") & "")
                    vSQL = "Select Sum(Amt) as SumAmt From Orderi"
                    vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                    vSQL = vSQL & "   AND RefCheckNo = " & QuotStr(vCheckNo)
                    vSQL = vSQL & "   AND RefKPType = 'NI' "
                    RSTmp = FitsDB.goFC.Execute(vSQL)
                    vLineBal = ValFS(RSTmp.Item("SumAmt") & "")
                    If vLineBal > vSPAmt Then vLineBal = vSPAmt
                    vNILine12 = vNILine12 + vLineBal
                    vNILine11 = vNILine11 + vSPAmt
                    RSData.MoveNext()
                Loop

            End If

            ' msDRTaxIsSales decides where the overcollection (Tax) goes: with "Y" it is printed
            ' here and added into net sales below; otherwise it is printed after the customer
            ' figures and added only to the POS total. Either way at most one C row for it reaches
            ' the slip.
            If msDRTaxIsSales = "Y" Then
                vMsg = _T("   溢收合計: ") & FormatFS(vTaxAmt, gAmtFmt)
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)
                fgSlip.AddItem("C" & vbTab & _T("代小加計") & vbTab & vTaxAmt)
            End If
            .DrawLine(.CurrentX, .CurrentY, .CurrentX + vDayLine, .CurrentY)
            If .CurrentY < 15000 Then
                .CurrentY = .CurrentY + 200
            End If

            .FontBold = True
            .FontSize = 11
            moPrintForm.AddFGLine("")

            '營收淨額 = 營收總額 + 折價 - 折扣
            vRead = vSalesNet + vOldDOAmt - vDiscount
            ' Net sales = gross + markdowns (negative) − discounts, then − item hospitality with
            ' chkFreeAmt2, − vNILine11 + vNILine12 with chkPayType3NI, and + Tax when it counts as
            ' sales. Example: 11,020 − 800 − 500 gives 9,720; with 300 hospitality it becomes
            ' 9,420. vRead carries this into the net line, muDaySum.SalesNet, the default customer
            ' average and the POS total.
            If chkFreeAmt2.Checked Then
                vRead = vRead - vItemFreeAmt
            End If

            If chkPayType3NI.Checked Then
                vRead = vRead - vNILine11
                If vNILine12 <> 0 Then vRead = vRead + vNILine12
            End If

            If vTaxAmt <> 0 And msDRTaxIsSales = "Y" Then
                vRead = vRead + vTaxAmt
            End If

            vMsg = _T("   營收淨額: ") & FixLenRight(Format(vRead, gAmtFmt), 11)
            .Paragraph = (vMsg)
            moPrintForm.AddFGLine(vMsg)
            moPrintForm.AddFGLine("")

            ' Net sales is the first figure after the header lines to reach the upload buffer.
            mvAR01SendBuf = mvAR01SendBuf & vMsg & vbCrLf

            ' SalesNet is captured here, before the YAMA tax subtraction further down changes
            ' vRead for the POS total only.
            muDaySum.SalesNet = vRead

            ' When the second main pay type is the charge-account label, a smaller line shows net
            ' sales minus PayAmt2, but only if charge payments exist or the store ID begins with
            ' one particular two-character prefix; the font is restored afterwards for the lines
            ' that follow.
            If vMainPayType2 = _T("簽帳") Then
                If (vPayAmt2 > 0) Or LeftFS(gStoreID, 2) = _T("老虎") Then
                    vMsg = _T("(不含簽帳金額: ") & FormatFS(vRead - vPayAmt2, gAmtFmt) & ")"
                    .FontSize = 10
                    .FontBold = False
                    .Paragraph = (vMsg)
                    moPrintForm.AddFGLine(vMsg)
                    .FontSize = 11
                    .FontBold = True
                End If
            End If

            ' vTotCnt counts take-out headers, vTotCusts sums the customers of their checks and
            ' vTCCusts sums the CheckAmt of those checks; the last two feed the by-sales customer
            ' average.
            vSQL = "SELECT Count(h.OrderPID) as CountOrder"
            vSQL = vSQL & "   ,Sum(o.CustTotal) as SumOrderCust "
            vSQL = vSQL & "   ,Sum(o.CheckAmt) as TakeOutAmt"
            vSQL = vSQL & " From ORDERH h Left Join OCHECK o "
            vSQL = vSQL & "   ON h.CheckNo = o.CheckNo "
            vSQL = vSQL & " WHERE o.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            '外賣(桌號 0 或區號 90 以上)
            vSQL = vSQL & "   AND (h.TblNo = 0 or h.AreaNo >= 90) "
            vSQL = vSQL & "   AND o.BillTime <> '' "
            RSData = FitsDB.goFC.Execute(vSQL)
            If Not RSData.EOF Then
                vTotCnt = ValFS(RSData.Item("CountOrder") & "")
                vTotCusts = ValFS(RSData.Item("SumOrderCust") & "")
                vTCCusts = ValFS(RSData.Item("TakeOutAmt") & "")
            Else
                vTotCnt = 0
                vTCCusts = 0
                vTotCusts = 0
            End If
            vCustAmt = 0
            vCheckCnt = 0
            ' With customers recorded, the average is per customer; without them the Else branch
            ' falls back to an average per settled check.
            If vCusts > 0 Then
                If .CurrentY < 15000 Then
                    .CurrentY = .CurrentY + 100
                End If

                .FontSize = 10
                .FontBold = False

                ' By-sales mode takes take-out out of both sides: gross 11,020 with take-out 1,020
                ' over 10 of 110 customers gives 10,000 / 100 = 100. When every customer is
                ' take-out the divisor would be zero, so gross over all customers is used instead.
                If chkAvgCustAmtBySales.Checked Then
                    If vCusts - vTotCusts = 0 Then
                        vCustAmt = vSalesNet / vCusts
                    Else
                        vCustAmt = (vSalesNet - vTCCusts) / (vCusts - vTotCusts)
                    End If
                    If vCustAmt <> Int(vCustAmt) Then
                        vCustAmt = Math.Round(vCustAmt, 1)
                    End If

                    vMsg = _T("總客數:") & vCusts & _T("/營收客單價:") & FormatFS(vCustAmt, gAmtFmt)
                Else
                    ' Default mode divides net sales, minus the service charge when
                    ' chkPrintNetSales is set, by all customers: 9,720 over 100 gives 97.2,
                    ' rounded to one place only when not whole, then printed without decimals.
                    vTChkAmt = 0
                    If chkPrintNetSales.Checked Then
                        vTChkAmt = vServiceAmt
                    End If
                    vCustAmt = (vRead - vTChkAmt) / vCusts
                    If vCustAmt <> Int(vCustAmt) Then
                        vCustAmt = Math.Round(vCustAmt, 1)
                    End If

                    vMsg = _T(" 客數:") & vCusts & _T(" * 客單價:") & FormatFS(vCustAmt, "#,##0")
                End If
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)
                .FontSize = 10
                .FontBold = False
                mvAR01SendBuf = mvAR01SendBuf & vMsg & vbCrLf
            Else
                ' The fallback counts settled checks with CheckAmt of zero or more that are not
                ' marked X; with no such checks the average is zero instead of a division by zero.
                ' A1 rounds to one place and prints with gAmtFmt; other apps keep the raw quotient
                ' and print it without decimals.
                vSQL = "Select count(*) as CheckCnt from ocheck "
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND BillTime <> '' "
                vSQL = vSQL & "   AND CheckAmt >= 0 "
                vSQL = vSQL & "   AND DelMark <> 'X' "
                RSData = FitsDB.goFC.Execute(vSQL)

                If Not RSData.EOF Then
                    vCheckCnt = CInt(ValFS(RSData.Item("CheckCnt") & ""))
                    If vCheckCnt > 0 Then
                        If gvCustApp = "A1" Then
                            vCustAmt = Math.Round(vRead / vCheckCnt, 1)
                        Else
                            vCustAmt = vRead / vCheckCnt
                        End If
                    Else
                        vCustAmt = 0
                    End If
                    If .CurrentY < 15000 Then
                        .CurrentY = .CurrentY + 100
                    End If
                    moPrintForm.AddFGLine("")
                    .FontSize = 10
                    .FontBold = False
                    If gvCustApp = "A1" Then
                        vMsg = (_T("帳單數:") & vCheckCnt & _T(" /平均金額:") & FormatFS(vCustAmt, gAmtFmt))
                    Else
                        vMsg = (_T("帳單數:") & vCheckCnt & _T(" /平均金額:") & FormatFS(vCustAmt, "#,##0"))
                    End If
                    .Paragraph = (vMsg)
                    moPrintForm.AddFGLine(vMsg)
                    .FontSize = 10
                    .FontBold = False
                    mvAR01SendBuf = mvAR01SendBuf & vMsg & vbCrLf
                End If

            End If

            If chkPrintTORate.Checked Then
                PrintTORate(vOPDate)
            End If

            If vNILine11 <> 0 Then
                vMsg = "   " & _T("公司招待") & ": " & FormatFS(vNILine11 * -1, gAmtFmt)
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)
            End If
            If vNILine12 <> 0 Then
                vMsg = "   " & _T("公招(NI)") & ": " & FormatFS(vNILine12, gAmtFmt)
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)
            End If

            .DrawLine(.CurrentX, .CurrentY, .CurrentX + vDayLine, .CurrentY)

            .Paragraph = ("")
            moPrintForm.AddFGLine("")

            ' This is the non-sales placement of the overcollection: it prints only when non-zero,
            ' while muDaySum.Tax receives the amount under both settings.
            If vTaxAmt <> 0 And msDRTaxIsSales <> "Y" Then
                If .CurrentY < 15000 Then
                    .CurrentY = .CurrentY + 200
                End If

                .FontSize = 11
                .FontBold = True
                vMsg = "   " & _T("溢收合計") & ": "
                vMsg = vMsg & FormatFS(vTaxAmt, gAmtFmt)
                .Paragraph = (vMsg)

                If .CurrentY < 15000 Then
                    .CurrentY = .CurrentY + 100
                End If

                moPrintForm.AddFGLine(vMsg)
                moPrintForm.AddFGLine("")

                fgSlip.AddItem("C" & vbTab & _T("代小加計") & vbTab & vTaxAmt)
            End If
            muDaySum.Tax = vTaxAmt

            ' Deduction items are negative-price lines with no department; merged-table
            ' transfer-out lines and lines whose names begin with the expense label are left out,
            ' since expenses are listed in their own section.
            vSQL = "SELECT TypeNo, ItemName "
            vSQL = vSQL & "   , Sum(Qty) as SumQty"
            vSQL = vSQL & "   , Sum(Amt) as SumAmt"
            vSQL = vSQL & " From ORDERI"
            vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            vSQL = vSQL & "   AND RefCheckNo <> ''"
            vSQL = vSQL & "   AND ItemName <> " & QuotStr(_T("併桌結帳-轉出"))
            vSQL = vSQL & "   AND Price < 0 "
            vSQL = vSQL & "   AND (RefKPType is NULL or RefKPType = '' ) "
            vSQL = vSQL & "   AND not (ItemName like " & QuotStr(_T("支出") & "%") & ")"
            vSQL = vSQL & " GROUP BY TypeNo, ItemName "
            vSQL = vSQL & " ORDER BY TypeNo, ItemName "

            RSData = FitsDB.goFC.Execute(vSQL)
            .FontSize = 10
            .FontBold = False
            vTotals = "<1350#>550#>1000;"
            vLineBuf = _T(" 扣抵項目#數量#金 額 ;")

            If Not RSData.EOF Then
                .AddTable(vTotals, "", vLineBuf)
                moPrintForm.AddFGLine(vLineBuf)
            End If
            ' vSChk is reused from the markdown section and restarts at zero, as does vTQDamt,
            ' which only decides whether deposit offsets need their own listing.
            vTQDamt = 0
            vSChk = 0
            Do While Not RSData.EOF
                vItemName = RSData.Item("ItemName") & ""
                vSQty = ValFS(RSData.Item("SumQty") & "")
                vTmpAmt = ValFS(RSData.Item("SumAmt") & "")

                '訂金沖抵另外列出
                If LeftFS(vItemName, 4) = _T("訂金沖抵") Then
                    ' Deposit offsets are recognised by the first four characters of the name;
                    ' they go into vTQDamt only, not vSChk, so the detail loop below adds each of
                    ' them once.
                    vTQDamt = vTQDamt + vTmpAmt
                Else
                    vSChk = vSChk + vTmpAmt

                    vMsg = ""
                    vMsg = vMsg & vItemName & "#"
                    vMsg = vMsg & vSQty & "#"
                    vMsg = vMsg & FormatFS(vTmpAmt, gAmtFmt) & "#"
                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)
                    fgSlip.AddItem("D" & vbTab & vItemName & vbTab & vTmpAmt * -1)
                End If
                RSData.MoveNext()
            Loop

            ' Deposit offsets are queried again grouped by name, type and remark so each remark
            ' gets its own line; IA items are tagged *IA in the remark, and each amount now goes
            ' into vSChk and to the slip as a D row with the remark as a fourth column.
            If vTQDamt <> 0 Then
                vSQL = "SELECT ItemName, ItemType, Remark "
                vSQL = vSQL & "   , Sum(Qty) as SumQty"
                vSQL = vSQL & "   , Sum(Amt) as SumAmt"
                vSQL = vSQL & " From ORDERI"
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND RefCheckNo <> ''"
                vSQL = vSQL & "   AND Price < 0 "
                vSQL = vSQL & "   AND (RefKPType is NULL or RefKPType = '' ) "
                vSQL = vSQL & "   AND ItemName like " & QuotStr(_T("訂金沖抵") & "%")
                vSQL = vSQL & " GROUP BY ItemName, ItemType, Remark "
                vSQL = vSQL & " ORDER BY ItemName, ItemType, Remark "
                RSData = FitsDB.goFC.Execute(vSQL)
                Do While Not RSData.EOF
                    vItemName = RSData.Item("ItemName") & ""
                    vItemType = RSData.Item("ItemType") & ""
                    vREM = RSData.Item("Remark") & ""
                    vSQty = ValFS(RSData.Item("SumQty") & "")
                    vTmpAmt = ValFS(RSData.Item("SumAmt") & "")

                    If vItemType = "IA" Then
                        vREM = vREM & "*IA"
                    End If
                    vSChk = vSChk + vTmpAmt

                    vMsg = vItemName & "-" & vREM & "#"
                    vMsg = vMsg & FormatFS(vTmpAmt, gAmtFmt) & "#"
                    .AddTable("<1900#>1000;", vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)
                    fgSlip.AddItem("D" & vbTab & vItemName & vbTab & vTmpAmt * -1 & vbTab & vREM)

                    RSData.MoveNext()
                Loop
            End If

            ' Stored-value deductions come from OCHECK.DeductAmt rather than item lines. Each
            ' check prints with the caption in gvDeductAmtCap, its check number without the first
            ' seven characters and the VIP number in parentheses when present; the total prints
            ' negated and the slip gets the positive amount.
            If vDDown <> 0 Then
                vTotals = "<1900#>1000;"
                vSQL = "SELECT CheckNo, DeductAmt, VipNo "
                vSQL = vSQL & " From OCHECK"
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND BillTime <> '' "
                vSQL = vSQL & "   AND DeductAmt <> 0 "
                RSData = FitsDB.goFC.Execute(vSQL)
                Do While Not RSData.EOF
                    '儲值卡卡號
                    vItemName = gvDeductAmtCap & Mid(RSData.Item("CheckNo") & "", 8)
                    If (RSData.Item("VIPNo") & "") <> "" Then
                        vItemName = vItemName & "(" & RSData.Item("VIPNo") & ")"
                    End If
                    vTmpAmt = ValFS(RSData.Item("DeductAmt") & "") * -1

                    vMsg = ""
                    vMsg = vMsg & vItemName & "#"
                    vMsg = vMsg & FormatFS(vTmpAmt, gAmtFmt) & ";"

                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)

                    RSData.MoveNext()
                Loop

                .CurrentY = .CurrentY + 100
                .FontSize = 10
                .FontBold = True
                vMsg = "" & gvDeductAmtCap & ":"
                vMsg = vMsg & FormatFS(vDDown * -1, gAmtFmt)
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)
                fgSlip.AddItem("D" & vbTab & _T("儲值抵扣") & vbTab & vDDown)

            End If

            .FontSize = 11
            .FontBold = True
            ' Deduction total = deduction items (negative) − stored-value deductions − coupons.
            ' vCoupon is still zero here because the coupon figures are read later, so −1,000 in
            ' items with 200 stored value gives −1,200. vPreSale carries this into the POS total.
            vPreSale = vSChk - vDDown - vCoupon
            vMsg = _T("   扣抵合計: ")
            vMsg = vMsg & FormatFS(vPreSale, gAmtFmt)
            .Paragraph = (vMsg)

            moPrintForm.AddFGLine(vMsg)
            moPrintForm.AddFGLine("")
            .Paragraph = ("")

            muDaySum.DeductAmt = vDDown
            ' PrePayAmt holds the same total without the coupon term, negative like the items it
            ' sums.
            muDaySum.PrePayAmt = vSChk - vDDown

            ' The NI totals start at zero so the name-based sub-totals below only count this run's
            ' rows.
            vShiftNIChk = 0
            muDaySum.NIAmt = 0
            muDaySum.NIAmt1 = 0
            muDaySum.NIAmt2 = 0
            muDaySum.NIAmt3 = 0

            ' NI (pre-collected) items: with chkNILists they are listed per shift and check with
            ' their remarks, and only vShiftNIChk accumulates; without it they are grouped by name
            ' and remark, each group becomes a C slip row, and names starting with the gift
            ' voucher, charge or deposit label also add to NIAmt2, NIAmt3 or NIAmt1.
            If chkNILists.Checked Then
                vSQL = "SELECT c.ShiftID, c.ShiftName, c.CheckNo, i.ItemName, sum(i.Qty) as sumQty, sum(i.Amt) as sumAmt "
                vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c "
                vSQL = vSQL & "    ON i.RefCheckNo = c.CheckNo  "
                vSQL = vSQL & "  Where i.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND i.RefCheckNo <> ''"
                vSQL = vSQL & "   AND ( i.RefKPType = 'NI' or i.ItemType = 'NI' ) "
                vSQL = vSQL & "   AND i.Price >= 0 "
                vSQL = vSQL & "   AND i.ItemName <> " & QuotStr(_T("併桌結帳"))
                vSQL = vSQL & " GROUP BY c.ShiftID, c.ShiftName, c.CheckNo, i.ItemName "
                vSQL = vSQL & " ORDER BY c.ShiftID, c.ShiftName, c.CheckNo, i.ItemName "
                RSData = FitsDB.goFC.Execute(vSQL)

                .FontSize = 10
                .FontBold = False

                vTotals = "<800#<1550#>800;"
                vLineBuf = _T("班別#收支單號#金額;")
                .AddTable(vTotals, "", vLineBuf)
                moPrintForm.AddFGLine((vLineBuf))

                vSChk = 0
                vShiftNIAmt = 0
                Do While Not RSData.EOF
                    vCheckNo = RSData.Item("CheckNo") & ""
                    vItemName = RSData.Item("ItemName") & ""

                    vSQty = ValFS(RSData.Item("SumQty") & "")
                    vTmpAmt = ValFS(RSData.Item("SumAmt") & "")
                    vShiftName = RSData.Item("ShiftName") & ""
                    ' Groups whose quantity and amount are both zero are skipped before the remark
                    ' lookup, so they neither print nor count.
                    If vSQty = 0 And vTmpAmt = 0 Then
                        GoTo NextLine1
                    Else
                        vSQL = ""
                        vSQL = vSQL & "SELECT i.ItemName, i.Remark  "
                        vSQL = vSQL & "  FROM ORDERI i "
                        vSQL = vSQL & " Where i.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                        vSQL = vSQL & "   AND i.RefCheckNo = " & QuotStr(vCheckNo)
                        vSQL = vSQL & "   AND i.ItemName = " & QuotStr(vItemName)
                        RSData1 = FitsDB.goFC.Execute(vSQL)
                        ' All remarks of the check's matching lines are joined with "/ ": remarks
                        ' A and B become "A/ B/ ", Trim makes it "A/ B/", and cutting the final
                        ' slash gives "A/ B".
                        vREM = ""
                        Do While Not RSData1.EOF
                            vREM = vREM & RSData1.Item("Remark") & "/ "
                            RSData1.MoveNext()
                        Loop
                        vREM = Trim(vREM)
                        If RightFS(vREM, 1) = "/" Then
                            vREM = Mid(vREM, 1, Len(vREM) - 1)
                        End If

                        vShiftNIChk = vShiftNIChk + vTmpAmt
                        ' The item is labelled with the last four characters of its check number,
                        ' then with its remarks after an asterisk, and every hyphen in that
                        ' combined label is removed.
                        vItemName = vItemName & "[" & RightFS((vCheckNo & ""), 4) & "]"

                        If vREM <> "" Then
                            vItemName = Replace(vItemName & "*" & vREM, "-", "", 1, -1, CompareMethod.Text)
                        End If

                    End If
                    vMsg = ""
                    vMsg = vMsg & vShiftName & "#"
                    vMsg = vMsg & vItemName & "#"
                    ' Amounts over 99,999 are printed as the raw number rather than through
                    ' gAmtFmt.
                    If ValFS(CStr(vTmpAmt)) > 99999 Then
                        vMsg = vMsg & vTmpAmt & "#"
                    Else
                        vMsg = vMsg & FormatFS(vTmpAmt, gAmtFmt) & "#"
                    End If

                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)
NextLine1:
                    RSData.MoveNext()
                Loop
            Else
                vSQL = ""
                vSQL = vSQL & "SELECT i.ItemName, i.Remark, Sum(i.Qty) as SumQty, Sum(i.Amt) as SumAmt "
                vSQL = vSQL & "  FROM ORDERI i "
                vSQL = vSQL & " Where i.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND i.RefCheckNo <> ''"
                vSQL = vSQL & "   AND ( i.RefKPType = 'NI' or i.ItemType = 'NI' ) "
                vSQL = vSQL & "   AND i.Price >= 0 "
                vSQL = vSQL & "   AND i.ItemName <> " & QuotStr(_T("併桌結帳"))
                vSQL = vSQL & " GROUP BY i.ItemName, i.Remark "
                vSQL = vSQL & " ORDER BY i.ItemName, i.Remark "

                RSData = FitsDB.goFC.Execute(vSQL)

                .FontSize = 10
                .FontBold = False

                vTotals = "<1350#>550#>1000;"
                vLineBuf = _T(" 預收代收#數量#金 額 ;")
                If Not RSData.EOF Then
                    .AddTable(vTotals, "", vLineBuf)
                    moPrintForm.AddFGLine((vLineBuf))
                End If

                Do While Not RSData.EOF
                    vItemName = RSData.Item("ItemName") & ""
                    vREM = Trim(RSData.Item("Remark") & "")
                    vSQty = ValFS(RSData.Item("SumQty") & "")
                    vTmpAmt = ValFS(RSData.Item("SumAmt") & "")

                    If vSQty = 0 And vTmpAmt = 0 Then
                        GoTo NextLine12
                    End If

                    ' In this mode each non-empty group counts toward vShiftNIChk before it is
                    ' printed or sent to the slip, so the total matches the listed rows.
                    vShiftNIChk = vShiftNIChk + vTmpAmt

                    vMsg = ""
                    If vREM <> "" Then
                        vMsg = vMsg & vItemName & "(" & vREM & ")" & "#"
                    Else
                        vMsg = vMsg & vItemName & "#"
                    End If
                    vMsg = vMsg & vSQty & "#"
                    vMsg = vMsg & FormatFS(vTmpAmt, gAmtFmt) & ";"
                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)
                    fgSlip.AddItem("C" & vbTab & vItemName & vbTab & vTmpAmt)
                    If LeftFS(vItemName, 2) = _T("禮券") Then
                        muDaySum.NIAmt2 = muDaySum.NIAmt2 + vTmpAmt
                    End If
                    If LeftFS(vItemName, 2) = _T("簽帳") Then
                        muDaySum.NIAmt3 = muDaySum.NIAmt3 + vTmpAmt
                    End If
                    If LeftFS(vItemName, 2) = _T("訂金") Then
                        muDaySum.NIAmt1 = muDaySum.NIAmt1 + vTmpAmt
                    End If
NextLine12:
                    RSData.MoveNext()
                Loop
            End If

            ' The pre-collected total prints and goes to the upload buffer only when positive, but
            ' muDaySum.NIAmt receives it in every case.
            If vShiftNIChk > 0 Then
                .FontSize = 11
                .FontBold = True
                .CurrentY = .CurrentY + 100

                vMsg = _T("   預收代收: ") & FormatFS(vShiftNIChk, gAmtFmt)
                .Paragraph = (vMsg)
                .Paragraph = ""
                ' After the blank paragraph the cursor is moved back up by 250 so the next section
                ' starts closer.
                .CurrentY = .CurrentY - 250
                moPrintForm.AddFGLine(vMsg)
                moPrintForm.AddFGLine("")

                mvAR01SendBuf = mvAR01SendBuf & vMsg & vbCrLf
            End If

            muDaySum.NIAmt = vShiftNIChk

            '支出明細
            vSQL = "SELECT c.ShiftID, c.ShiftName, c.CheckNo, i.ItemName, i.Remark , i.Amt"
            ' Expense items are matched by the expense label at the start of their name. Because
            ' the WHERE clause tests c.OPDate, only items whose check exists and belongs to the
            ' date remain, so the LEFT JOIN behaves as an inner join.
            vSQL = vSQL + "  FROM ORDERI i LEFT JOIN OCHECK c "
            vSQL = vSQL + "    ON i.RefCheckNo = c.CheckNo "
            vSQL = vSQL + "  Where c.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            vSQL = vSQL & "  AND i.ItemName like " & QuotStr(_T("支出") & "%")
            vSQL = vSQL + "  Order By c.ShiftID, c.CheckNo"
            RSData = FitsDB.goFC.Execute(vSQL)
            vTotals = "<800#<1550#>800;"
            vLineBuf = _T("班別#支出明細#金額;")
            If Not RSData.EOF Then
                .FontSize = 10
                .FontBold = False
                .AddTable(vTotals, "", vLineBuf)
                moPrintForm.AddFGLine(vLineBuf)
            End If
            vCashOutToday = 0
            Do While Not RSData.EOF
                ' The listed check number drops its first seven characters and is appended to the
                ' item name together with the line's remark.
                vCheckNo = Mid(RSData.Item("CheckNo") & "", 8)
                vItemName = RSData.Item("ItemName") & "" & vCheckNo & " " & RSData.Item("Remark")
                vTmpAmt = ValFS(RSData.Item("Amt") & "")
                vShiftName = RSData.Item("ShiftName") & ""

                vCashOutToday = vCashOutToday + vTmpAmt

                vMsg = ""
                vMsg = vMsg & vShiftName & "#"
                vMsg = vMsg & vItemName & "#"
                vMsg = vMsg & FormatFS(vTmpAmt, gAmtFmt) & "#"

                .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                moPrintForm.AddFGLine(vMsg)
                RSData.MoveNext()
            Loop

            vCheckLast = vCashOutToday
            .FontSize = 11
            .FontBold = True
            If vCashOutToday <> 0 Then
                vMsg = _T("   支出合計: ") & FormatFS(vCashOutToday, gAmtFmt)
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)
            End If
            .CurrentY = .CurrentY + 100
            moPrintForm.AddFGLine("")

            ' The expense slip row is written even on a day without expenses, and both it and
            ' muDaySum.CashOut carry vCashOutToday with its sign flipped.
            fgSlip.AddItem("D" & vbTab & _T("支出") & vbTab & vCashOutToday * -1)
            muDaySum.CashOut = vCashOutToday * -1
            If vCashOutToday <> 0 Then
                mvAR01SendBuf = mvAR01SendBuf & vMsg & vbCrLf
            End If

            If chkPayType3NI.Checked Then
                If vNILine11 <> 0 Then
                    vMsg = _T("   公司招待: ") & FormatFS(vNILine11, gAmtFmt)
                    .Paragraph = (vMsg)
                    moPrintForm.AddFGLine(vMsg)
                End If
            End If

            ' For YAMA only, the overcollection is taken out of vRead here; SalesNet was stored
            ' earlier, so only the POS total below is affected.
            If gvCustApp = "YAMA" Then
                vRead = vRead - vTaxAmt
            End If

            ' The POS total rebuilds the settled check amount from the report: net sales +
            ' expenses + pre-collected + deductions, plus Tax when it was not counted as sales,
            ' plus vNILine11 − vNILine12 with chkPayType3NI. Example: 9,720 net, −300 expenses,
            ' 500 pre-collected and −1,200 deductions give 8,720, which is then compared with the
            ' OCHECK total.
            If msDRTaxIsSales = "Y" Then
                vPOSAmt = vRead + vCheckLast + vShiftNIChk + vPreSale
            Else
                vPOSAmt = vRead + vTaxAmt + vCheckLast + vShiftNIChk + vPreSale
            End If

            If chkPayType3NI.Checked Then
                vPOSAmt = vPOSAmt + vNILine11 - vNILine12
            End If

            muDaySum.CheckAmt = vCheckAmt1

            .DrawLine(.CurrentX, .CurrentY, .CurrentX + vDayLine, .CurrentY)
            .FontSize = 7
            .Paragraph = ("")

            ' Both sides go through ValFS before comparing. A mismatch prints and logs CheckAmt
            ' minus the rebuilt total, so 8,800 against 8,720 shows 80; a non-empty result from
            ' FindBalanceError is printed under it, and the difference reaches the slip as a C
            ' row.
            If ValFS(vPOSAmt) <> ValFS(vCheckAmt1) Then
                vMsg = (_T("(檢核誤差:") & vCheckAmt1 - vPOSAmt & ")")
                WriteLog(vMsg)
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)

                vDisAmt = ""
                FindBalanceError(vDisAmt)
                If vDisAmt <> "" Then
                    vMsg = vDisAmt
                    .Paragraph = (vMsg)
                    moPrintForm.AddFGLine(vMsg)
                End If

                fgSlip.AddItem("C" & vbTab & _T("檢核誤差") & vbTab & vCheckAmt1 - vPOSAmt)
            End If
            .FontSize = 11
            .FontBold = True
            vMsg = (_T("POS結帳總額: ") & FixLenRight(Format(vPOSAmt, gAmtFmt), 11))
            .Paragraph = (vMsg)
            moPrintForm.AddFGLine(vMsg)
            moPrintForm.AddFGLine("")

            If gvProdAPP = "Y" Then
                '产品退货
                PrintProdOrder(vOPDate)
            End If

            ' Coupon lines are those whose price caption starts with the coupon label; their
            ' amount is menu Price1 times quantity minus what was charged. These figures are only
            ' printed, since vPreSale was computed before vCoupon was read, and the aggregate
            ' query returns its row even when nothing matches.
            If chkPrice2AdjustAmt.Checked Then
                vSQL = ""
                vSQL = vSQL & "SELECT Sum(i.Qty) as SumQty, Sum(i.Qty * mi.Price1 - i.Amt) as SumAmt "
                vSQL = vSQL & "  FROM ORDERI i Left Join MENUITEM mi "
                vSQL = vSQL & "    on i.TypeNo = mi.TypeNo and i.ItemName = mi.ItemName"
                vSQL = vSQL & " Where i.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND i.RefCheckNo <> '' "
                vSQL = vSQL & "    AND  i.PriceCap like " & QuotStr(_T("券抵") & "%")
                RSData = FitsDB.goFC.Execute(vSQL)
                vCoupon = ValFS(RSData.Item("SumAmt") & "")
                vCouponCount = ValFS(RSData.Item("SumQty") & "")

                If vCouponCount > 0 Then
                    .CurrentY = .CurrentY + 100
                    vMsg = _T("(券抵數:") & vCouponCount & _T(", 金額:")
                    vMsg = vMsg & FormatFS(vCoupon, gAmtFmt) & ")"
                    .Paragraph = (vMsg)
                    moPrintForm.AddFGLine(vMsg)
                    moPrintForm.AddFGLine("")
                End If
            End If

            ' Orders without a check number or bill time, other than table-change rows, are listed
            ' as voided or unpaid; a row prints only when its OrderAmt is non-zero, so zero-amount
            ' orders stay off the report.
            vSQL = "SELECT * FROM ORDERH"
            vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            vSQL = vSQL & "   AND (CHECKNO = '' OR BILLTIME = '')"
            vSQL = vSQL & "   AND TblName <> " & QuotStr(_T("換桌")) & ""

            RSData = FitsDB.goFC.Execute(vSQL)
            If Not RSData.EOF Then
                .FontSize = 7
                .Paragraph = ""
            End If

            Do While Not RSData.EOF
                '未結帳的點單, 不是點單作廢的才顯示金額
                If RSData.Item("Remark") = _T("點單作廢") Then
                    vMsg = ("[" & RSData.Item("OrderPID") & _T("]點單作廢"))
                Else
                    vMsg = ("[" & RSData.Item("OrderPID") & _T("]未買單:") & RSData.Item("OrderAmt"))
                End If

                If ValFS(RSData.Item("OrderAmt") & "") <> 0 Then
                    .Paragraph = (vMsg)
                    moPrintForm.AddFGLine(vMsg)
                End If
                RSData.MoveNext()
            Loop

            .FontSize = 7
            .Paragraph = ("")

            ' These per-section variables are zeroed before the shift, POS, table and time helpers
            ' receive them.
            vCheckAmt2 = 0
            vFreeAmt1 = 0
            vPayAmt5 = 0
            vLastPOS = 0
            vLastSales = 0
            vSaleAmt = 0
            vCustTotal = 0

            ' mvShiftReportByPOSID = "Y" replaces the shift table with one row per POSID; each
            ' row's customers and sales are the vCustTotal and vSaleAmt left by CalcPOSSales, and
            ' when the first main pay type is the credit-card label a second line shows that POS's
            ' PayAmt1 sum.
            If mvShiftReportByPOSID = "Y" Then
                vSQL = "SELECT POSID, Sum(CheckAmt) as SumAmt  "
                vSQL = vSQL & " FROM OCHECK"
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND BillTime <> '' "
                vSQL = vSQL & " GROUP BY POSID"
                vSQL = vSQL & " Order By POSID"
                RSData = FitsDB.goFC.Execute(vSQL)
                vTotals = "<800#>900#>1100;"
                vLineBuf = _T("POS#客數#營收額;")
                .FontSize = 10
                .FontBold = False
                .AddTable(vTotals, "", vLineBuf)
                moPrintForm.AddFGLine(vLineBuf)

                vLPOSDesc = ""
                vCSales = 0
                Do While Not RSData.EOF
                    vPosInfo = RSData.Item("POSID") & ""
                    If Not GetCodeDscp("POSID", vPosInfo, vLPOSDesc) Then
                        vLPOSDesc = vPosInfo
                    End If
                    CalcPOSSales(vOPDate, vPosInfo, vCheckAmt, vTaxAmt, vLastPOS, vCheckAmt2, vLastSales, vDDown, vSaleAmt, vCustTotal)
                    vTmpAmt = ValFS(RSData.Item("SumAmt") & "")
                    vCSales = vCSales + vTmpAmt

                    vMsg = ""
                    vMsg = vMsg & vLPOSDesc & "#"
                    vMsg = vMsg & vCustTotal & "#"
                    vMsg = vMsg & FormatFS(vSaleAmt, gAmtFmt) & ";"
                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)

                    If vMainPayType1 = _T("信用卡") Then
                        vSQL = "SELECT Sum(PayAmt1) as SumAmt  "
                        vSQL = vSQL & " FROM OCHECK "
                        vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                        vSQL = vSQL & "   AND BillTime <> '' "
                        vSQL = vSQL & "   And POSID = " & QuotStr(vPosInfo)
                        RSTmp = FitsDB.goFC.Execute(vSQL)
                        vSignAmt1 = 0
                        If Not RSTmp.EOF Then
                            vSignAmt1 = ValFS(RSTmp("SumAmt") & "")
                        End If
                        vMsg = ""
                        vMsg = vMsg & "" & "#"
                        vMsg = vMsg & _T("  信用卡:") & FormatFS(vSignAmt1, gAmtFmt) & ";"
                        .AddTable("<800#<2000;", vLineBuf, vMsg, "", "", True)
                        moPrintForm.AddFGLine(vMsg)
                    End If
                    RSData.MoveNext()
                Loop

            Else

                ' Default mode lists shifts with a non-empty ShiftID; CalcDailySales supplies each
                ' shift's sales, customers and average, and the average is rounded to one place
                ' unless whole.
                vSQL = "SELECT ShiftID, ShiftName, Sum(CheckAmt) as SumAmt  "
                vSQL = vSQL & " FROM OCHECK"
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND BillTime <> '' "
                vSQL = vSQL & "   AND ShiftID <> '' "
                vSQL = vSQL & " GROUP BY ShiftID, ShiftName "
                vSQL = vSQL & " Order By ShiftID, ShiftName"

                RSData = FitsDB.goFC.Execute(vSQL)
                If Not RSData.EOF Then
                    vTotals = "<1000#>1000#^600#>770;"
                    vLineBuf = _T("班別#當班營收#客數#客單價;")
                    If gvCustApp = "8X21" Then
                        vTotals = "<1000#>1600#^600#>1;"
                        vLineBuf = _T("班別#當班營收#客數#客單價;")
                    End If

                    .FontSize = 10
                    .FontBold = False

                    .AddTable(vTotals, "", vLineBuf)
                    moPrintForm.AddFGLine(vLineBuf)
                    vCSales = 0
                    Do While Not RSData.EOF
                        vShiftID = RSData.Item("ShiftID") & ""
                        vShiftName = RSData.Item("ShiftName") & ""
                        CalcDailySales(vOPDate, vShiftID, vCheckAmt, vCheckAmt2, vFreeAmt1, vPayAmt5, vDDown, vSaleAmt, vCustTotal, vCustAmt, "", 0, 0)

                        vTmpAmt = ValFS(RSData.Item("SumAmt") & "")
                        vCSales = vCSales + vTmpAmt

                        vMsg = ""
                        vMsg = vMsg & vShiftName & "#"
                        vMsg = vMsg & FormatFS(vSaleAmt, gAmtFmt) & "#"
                        vMsg = vMsg & vCustTotal & "#"
                        If vCustAmt <> Int(vCustAmt) Then
                            vCustAmt = Math.Round(vCustAmt, 1)
                        End If
                        vMsg = vMsg & FormatFS(vCustAmt, gAmtFmt) & ";"
                        .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                        moPrintForm.AddFGLine(vMsg)
                        RSData.MoveNext()
                    Loop
                End If

            End If

            .FontSize = 10
            .FontBold = False

            '是否印Order單數
            If msDRPrintTblType <> "Y" Then
            Else
                ' This block runs when msDRPrintTblType = "Y". The order count walks the distinct
                ' OrderPID and OrderTime pairs of the date, and the condition on ti.tbltype also
                ' drops items whose table has no TBLINFO row.
                .Paragraph = ("")
                moPrintForm.AddFGLine("")

                vSQL = "Select Distinct OrderPID, OrderTime"
                vSQL = vSQL & "  From OrderI i Left Join TBLINFO ti"
                vSQL = vSQL & "    on i.TblName = ti.TblName"
                vSQL = vSQL & "  Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "  AND ti.tbltype <> " & QuotStr(_T("收支")) & ""

                RSData = FitsDB.goFC.Execute(vSQL)
                vOrderCnt = 0
                Do While Not RSData.EOF
                    vOrderCnt = vOrderCnt + 1
                    RSData.MoveNext()
                Loop
                .FontSize = 11
                vMsg = _T(" Order單數: ") & vOrderCnt
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)

                .FontSize = 9
                .FontBold = False

                vTotals = "<600#>950#^550#^550#>720;"
                vLineBuf = _T("桌別#營收額#桌數#客數#客單價;")
                .AddTable(vTotals, "", vLineBuf)
                moPrintForm.AddFGLine(vLineBuf)

                .FontSize = 10
                .FontBold = False
                ' Table types come from TBLINFO without a date filter; CalcTblSales then supplies
                ' each type's sales, customers and check count for the date, and a type prints
                ' only when it had checks.
                vSQL = ""
                vSQL = vSQL & "SELECT ti.TblType, Sum(ti.TblSeat) as SumSeat "
                vSQL = vSQL & " From TblInfo ti "
                vSQL = vSQL & " Group By ti.TblType  "
                vSQL = vSQL & " Order By ti.TblType  "
                RSData = FitsDB.goFC.Execute(vSQL)
                Do While Not RSData.EOF
                    vTblType = RSData.Item("TblType") & ""
                    vCheckQty = 0
                    CalcTblSales(vOPDate, "", vTblType, vCheckAmt, vTaxAmt, vLastPOS, vCheckAmt2, vLastSales, vDDown, vSaleAmt, vCustTotal, vCheckQty, 0, "")
                    If vCustTotal > 0 Then
                        vCustAmt = vSaleAmt / vCustTotal
                        If vCustAmt <> Int(vCustAmt) Then
                            vCustAmt = Math.Round(vCustAmt, 1)
                        End If
                    Else
                        vCustAmt = 0
                    End If

                    ' Types whose name starts with one of the four take-out labels show the check
                    ' count in both count columns and average per check: 3,000 over 20 checks
                    ' gives 150. Other types average per customer, or show zero without customers.
                    If vCheckQty > 0 Then
                        Select Case LeftFS(vTblType, 2)
                            Case _T("外賣"), _T("外帶"), _T("外櫃"), _T("外送")
                                vCustAmt = vSaleAmt / vCheckQty
                                If vCustAmt <> Int(vCustAmt) Then
                                    vCustAmt = Math.Round(vCustAmt, 1)
                                End If
                                vMsg = vTblType & "#" & FormatFS(vSaleAmt, gAmtFmt) & "#" & vCheckQty & "#" & vCheckQty & "#" & FormatFS(vCustAmt, gAmtFmt) & ";"

                            Case Else
                                vMsg = vTblType & "#" & FormatFS(vSaleAmt, gAmtFmt) & "#" & vCheckQty & "#" & vCustTotal & "#" & FormatFS(vCustAmt, gAmtFmt) & ";"
                        End Select

                        .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                        moPrintForm.AddFGLine(vMsg)
                    End If
                    RSData.MoveNext()
                Loop
            End If

            ' msDRPrintTimeRpt = "Y" prints one row per RPTTIMESET slot in ListNo order; an empty
            ' table jumps straight to BottomLine. With no customer counts for the day the row
            ' shows the slot's customer figure in the count column, otherwise check count and
            ' customers get separate columns.
            If msDRPrintTimeRpt = "Y" Then
                '加入時段營收與筆數
                vSQL = "SELECT  RptTimeName, TimeB, TimeE, Remark"
                vSQL = vSQL & " From RPTTIMESET"
                vSQL = vSQL & "  ORDER BY ListNo"
                RSData = FitsDB.goFC.Execute(vSQL)
                If RSData.EOF Then
                    GoTo BottomLine
                End If
                .CurrentY = .CurrentY + 100
                moPrintForm.AddFGLine("")
                vTotals = "<1000#>1000#^600#>770;"
                If vCusts = 0 Then
                    vLineBuf = _T("時段#營收額#筆數#均單價;")
                Else
                    .FontSize = 8
                    .FontBold = False
                    vTotals = "<750#>970#^500#^500#>680;"
                    vLineBuf = _T("時段#營收額#筆數#客數#客單價;")

                    ' For 古典 the header gains a share column, and a whole-day CalcTimeSales call
                    ' from 00:00 to 23:59 stores the day's sales in vTQSale before the slots are
                    ' read.
                    If gvCustApp = "古典" Then
                        vTotals = "<720#>800#^450#^450#>550#>450;"
                        vLineBuf = _T("時段#營收額#筆#客#客單#占%;")
                        CalcTimeSales(vOPDate, "00:00", "23:59", vCheckAmt, vTaxAmt, vLastPOS, vCheckAmt2, vLastSales, vDDown, vSaleAmt, vCustTotal, vCheckCnt)
                        vTQSale = vSaleAmt
                        vLCheckAmt = 0
                        vLOrderCnt = 0
                        vLCustCnt = 0
                    End If
                End If
                .AddTable(vTotals, "", vLineBuf)
                moPrintForm.AddFGLine(vLineBuf)
                .FontSize = 10
                .FontBold = False
                Do While Not RSData.EOF
                    vCheckCnt = 0
                    vRptTimeName = RSData.Item("RptTimeName") & ""
                    vTimeB = RSData.Item("TimeB") & ""
                    vTimeE = RSData.Item("TimeE") & ""

                    CalcTimeSales(vOPDate, vTimeB, vTimeE, vCheckAmt, vTaxAmt, vLastPOS, vCheckAmt2, vLastSales, vDDown, vSaleAmt, vCustTotal, vCheckCnt)
                    If vCustTotal > 0 Then
                        If gvCustApp = "A1" Then
                            ' A1 rounds half up to one place: 1,000 over 3 customers gives
                            ' 3,333.33 + 0.5, truncated to 3,333, then divided by 10 to 333.3.
                            vCustAmt = Int(vSaleAmt * 10 / vCustTotal + 0.5) / 10
                        Else
                            vCustAmt = vSaleAmt / vCustTotal
                        End If
                    Else
                        vCustAmt = 0
                    End If

                    vMsg = ""
                    vMsg = vMsg & vRptTimeName & "#"
                    vMsg = vMsg & FormatFS(vSaleAmt, gAmtFmt) & "#"
                    If vCusts = 0 Then
                        vMsg = vMsg & vCustTotal & "#"
                    Else
                        vMsg = vMsg & vCheckCnt & "#"
                        vMsg = vMsg & vCustTotal & "#"
                    End If

                    If gvCustApp = "A1" Then
                        vMsg = vMsg & FormatFS(vCustAmt, gAmtFmt) & ";"
                    Else
                        vMsg = vMsg & FormatFS(vCustAmt, "#,##0") & ";"
                    End If

                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)

                    RSData.MoveNext()
                Loop
                .CurrentY = .CurrentY + 150
            End If
BottomLine:
            .Paragraph = ("")
            .Paragraph = ("")
            moPrintForm.AddFGLine("")

            '退单情况处理
            vSQL = "SELECT " & QuotStr(_T("退單")) & " as RType, Sum(Qty) as SumQty, Sum(Amt) as SumAmt"
            vSQL = vSQL & "  From ORDERI"
            vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            vSQL = vSQL & "   AND Price > 0 AND Qty < 0 "
            RSData = FitsDB.goFC.Execute(vSQL)
            ' Returns are lines with a positive price and a negative quantity. Both sums are
            ' negated for printing, and Int rounds the amount toward minus infinity first: −150.5
            ' becomes −151 and prints as 151. Nothing prints when the quantity sum is zero.
            If Not RSData.EOF Then
                .FontSize = 10
                .FontBold = True
                vSQty = ValFS(RSData.Item("SumQty") & "") * -1
                vTmpAmt = Int(Val(RSData.Item("SumAmt") & "")) * -1
                If vSQty <> 0 Then
                    vMsg = _T(" 退單量: ") & vSQty & _T(" / 金額: ") & FormatFS(vTmpAmt, gAmtFmt)
                    .Paragraph = (vMsg)
                    moPrintForm.AddFGLine(vMsg)
                End If
            End If

            ' chkReturnList prints every returned line with its quantity and remark, without
            ' grouping.
            If chkReturnList.Checked Then

                .FontSize = 9
                .FontBold = False

                vSQL = ""
                vSQL = vSQL & " SELECT i.* "
                vSQL = vSQL & " FROM ORDERI i LEFT JOIN OCHECK c "
                vSQL = vSQL & "      ON i.RefCheckno = c.Checkno "
                vSQL = vSQL & " Where i.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND ( i.Price > 0 AND i.Qty < 0 ) "

                RSData = FitsDB.goFC.Execute(vSQL)
                If Not RSData.EOF Then
                    vTotals = "<1600#>500#>1200;"
                    vLineBuf = _T(" 品 項#數#備 註;")
                    .AddTable(vTotals, "", vLineBuf)
                    moPrintForm.AddFGLine(vLineBuf)
                End If
                Do While Not RSData.EOF
                    vMsg = ""
                    vMsg = vMsg & RSData.Item("ItemName") & "#"
                    vMsg = vMsg & RSData.Item("Qty") & "#"
                    vMsg = vMsg & RSData.Item("Remark") & ";"
                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)

                    RSData.MoveNext()
                Loop
            End If

            .FontSize = 10
            .FontBold = True

            ' The item hospitality amount prints here whenever positive, whether or not
            ' chkFreeAmt2 put it into the base.
            If vItemFreeAmt > 0 Then
                .Paragraph = ""
                vMsg = _T("單品招待金額") & ": "
                vMsg = vMsg & FormatFS(vItemFreeAmt, gAmtFmt)
                .Paragraph = (vMsg)
                moPrintForm.AddFGLine(vMsg)

            End If
            .CurrentY = .CurrentY + 100
            ' msDRPrintFreeAmtSum = "Y" lists complimentary value, price times quantity of
            ' zero-charge lines, per department over settled checks; a line with no department
            ' appears as Other.
            If msDRPrintFreeAmtSum = "Y" Then
                vSQL = ""
                vSQL = vSQL & "SELECT i.RefKPType as KPType, Sum(i.Qty) as SumQty, Sum(i.Price *     i.Qty) as SumAmt "
                vSQL = vSQL & " From ( OrderI i inner Join Ocheck c on i.RefCheckNo = c.CheckNo )"
                vSQL = vSQL & "       Left Join MenuItem mi "
                vSQL = vSQL & "   ON i.TypeNo = mi.TypeNo and i.ItemName = mi.ItemName "
                vSQL = vSQL & " Where c.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )"
                vSQL = vSQL & "   AND i.Amt = 0 "
                vSQL = vSQL & "    AND i.Price > 0 "
                vSQL = vSQL & " GROUP BY i.RefKPType"
                RSData = FitsDB.goFC.Execute(vSQL)

                .FontSize = 10
                .FontBold = False

                vTotals = "<1550#>1500;"
                vLineBuf = _T("部門別招待#金額;")
                If Not RSData.EOF Then
                    .AddTable(vTotals, "", vLineBuf)
                    moPrintForm.AddFGLine(vLineBuf)
                End If

                vSBal = 0
                Do While Not RSData.EOF
                    vKPType = RSData.Item("KPtype") & ""
                    vSQty = ValFS(RSData.Item("SumQty") & "")
                    vTmpAmt = ValFS(RSData.Item("SumAmt") & "")

                    If vKPTypeOrderAmt <= 0 Then
                        vFootStr1 = ""
                    Else
                        vFootStr1 = Int(vTmpAmt * 100 / vKPTypeOrderAmt)
                    End If

                    If vKPType = "" Then
                        vKPName = _T("其他")
                    Else
                        If chkPrintItemCodeType.Checked Then
                            vKPName = vKPType & _T("部門")
                        Else
                            If Not GetCodeDscp("KPType", vKPType, vKPName) Then
                                vKPName = vKPType & _T("部門")
                            Else
                                vKPName = vKPType & "-" & vKPName
                            End If

                        End If
                    End If

                    vSBal = vSBal + vTmpAmt

                    vMsg = vKPName & "#"
                    vMsg = vMsg & FormatFS(vTmpAmt, gAmtFmt) & "#"

                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)
                    RSData.MoveNext()
                Loop

            End If

            If chkFreeList.Checked Then
                .FontSize = 9
                .FontBold = False

                vSQL = ""
                vSQL = vSQL & " SELECT i.itemname, i.remark, sum(Qty) as Qty "
                vSQL = vSQL & " FROM ORDERI i LEFT JOIN OCHECK c "
                vSQL = vSQL & "      ON i.RefCheckno = c.Checkno "
                vSQL = vSQL & " Where c.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                ' Lines with zero quantity are dropped before grouping, so only complimentary
                ' lines that were actually served are listed.
                vSQL = vSQL & "   AND ( i.Price > 0 AND i.Amt = 0 AND Qty <> 0 ) "
                vSQL = vSQL & " Group By  i.ItemName , i.Remark"
                vSQL = vSQL & " Order By i.ItemName , i.Remark"

                RSData = FitsDB.goFC.Execute(vSQL)

                If Not RSData.EOF Then
                    vTotals = "<1550#>500#>1000;"
                    vLineBuf = _T(" 品 項#數#備 註;")
                    .AddTable(vTotals, "", vLineBuf)
                    moPrintForm.AddFGLine(vLineBuf)
                End If
                Do While Not RSData.EOF
                    vMsg = ""
                    vMsg = vMsg & RSData.Item("ItemName") & "#"
                    vMsg = vMsg & FormatFS(RSData.Item("Qty") & "", "##0") & "#"
                    vMsg = vMsg & RSData.Item("Remark") & ";"
                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)

                    RSData.MoveNext()
                Loop
            End If

            ' Price-type D lines are compared with menu Price1 times quantity. Open-price menu
            ' items (OpenCode Y) and groups with zero quantity are skipped. Example: 3 × 100
            ' charged 240 shows 240(60); an item with no menu row shows 240(N/A) and adds nothing.
            If chkPriceTypeD.Checked Then '項目不同總價的列表
                ' Groups with zero total quantity are skipped before the menu lookup, and TypeNo
                ' goes through ValFS so it can be placed unquoted in the menuitem query.
                vSQL = "Select TypeNo, ItemName, PriceCap , sum(qty) as SumQty , sum(Amt) as SumAmt from OrderI "
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   and PriceType = 'D' "
                vSQL = vSQL & " Group by TypeNo, ItemName, PriceCap "
                vSQL = vSQL & " order by TypeNo, ItemName, PriceCap "
                RSData = FitsDB.goFC.Execute(vSQL)
                vFreeDiff = 0
                vDisDiff = 0

                .FontSize = 9
                .FontBold = False

                If Not RSData.EOF Then
                    .Paragraph = ("")
                    moPrintForm.AddFGLine("")
                    vTotals = "<1900#>450#>1020;"
                    vLineBuf = _T(" 品 項#數#金額/差價;")
                    If chkPriceTypeD.Checked Then
                        .AddTable(vTotals, "", vLineBuf)
                        moPrintForm.AddFGLine(vLineBuf)
                    End If
                End If
                Do While Not RSData.EOF
                    vItemName = RSData.Item("ItemName") & ""
                    vSQty = ValFS(RSData.Item("SumQty") & "")
                    vTmpAmt = ValFS(RSData.Item("SumAmt") & "")
                    vTypeNo = ValFS(RSData.Item("TypeNo") & "")

                    If vSQty = 0 Then GoTo NextLine18

                    vSQL = "Select Price1, OpenCode from menuitem where itemname = " & QuotStr(vItemName)
                    vSQL = vSQL & " And TypeNo = " & ValFS(vTypeNo)
                    RSTmp = FitsDB.goFC.Execute(vSQL)
                    If RSTmp.EOF Then
                        vFreeDiff = "N/A"
                    Else
                        If RSTmp.Item("OpenCode") & "" = "Y" Then GoTo NextLine18
                        vFreeDiff = ValFS(RSTmp.Item("Price1") & "") * vSQty - vTmpAmt
                    End If

                    ' vDisDiff adds up the differences of the listed groups; its total prints only
                    ' on the preview, with no AddFGLine copy.
                    vDisDiff = vDisDiff + ValFS(vFreeDiff)
                    If chkPriceTypeD.Checked Then
                        vMsg = ""
                        vMsg = vMsg & vItemName & "-" & RSData.Item("PriceCap") & "#"
                        vMsg = vMsg & vSQty & "#"
                        vMsg = vMsg & vTmpAmt & "(" & vFreeDiff & ");"
                        .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                        moPrintForm.AddFGLine(vMsg)
                    End If
NextLine18:
                    RSData.MoveNext()
                Loop

                If ValFS(vDisDiff) <> 0 Then
                    .CurrentY = .CurrentY + 100
                    .FontSize = 10
                    .FontBold = True
                    vMsg = _T("單項折扣總價差:") & vDisDiff
                    .Paragraph = (vMsg)
                End If
            End If

            ' chkDeptTotalQty counts quantities per department and price caption, leaving out A1
            ' and T1 item types, NI and empty departments, non-positive prices and lines with no
            ' check.
            If chkDeptTotalQty.Checked Then
                .FontBold = False
                .Paragraph = ("")
                .Paragraph = (_T("統計部門數量"))

                vSQL = "       Select RefKPType , PriceCap , sum(Qty) as Qty "
                vSQL = vSQL & "  From ORDERI"
                vSQL = vSQL & " Where OPdate = " & FitsDB.goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   And ItemType <> 'A1'"
                vSQL = vSQL & "   And ItemType <> 'T1'"
                vSQL = vSQL & "   And Price > 0"
                vSQL = vSQL & "   And RefKPType <> 'NI'"
                vSQL = vSQL & "   And RefKPType <> ''"
                vSQL = vSQL & "   And RefCheckNo <> ''"
                vSQL = vSQL & "   Group by RefKPType , PriceCap"

                RSData = FitsDB.goFC.Execute(vSQL)
                If Not RSData.EOF Then
                    vTotals = "<1700#<800#>800;"
                    vLineBuf = _T("部門#價別#數量;")
                    .AddTable(vTotals, "", vLineBuf)
                    moPrintForm.AddFGLine(vLineBuf)
                End If
                Do While Not RSData.EOF
                    vKPType = RSData.Item("RefKPType")
                    If Not GetCodeDscp("KPTYPE", vKPType, vKPName) Then
                        vKPName = vKPType & _T("部門")
                    Else
                        vKPName = vKPType & "-" & vKPName
                    End If

                    vMsg = ""
                    vMsg = vMsg & vKPName & "#"
                    vMsg = vMsg & RSData.Item("PriceCap") & "#"
                    vMsg = vMsg & RSData.Item("Qty") & ";"
                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                    moPrintForm.AddFGLine(vMsg)
                    RSData.MoveNext()
                Loop

            End If

            ' The item summary and the S1 summary exclude each other: S1 runs only when the item
            ' summary is off.
            If mvDailyReportItemSum = "Y" Then
                DailyReportItemSum(vOPDate, "")
            Else
                If msDRCountS1 = "Y" Then
                    DailyReportS1Sum(vOPDate)
                End If
            End If

            If msDRInvoiceSum = "Y" Then
                DailyInvoiceSum(vOPDate)
            End If

            ' Invoices are grouped by card type. When the report date equals the current business
            ' date gOPDate, invoices with no OPDate count too; invoices marked X and those without
            ' a card type are left out.
            vSQL = "Select CardType, Count(InvNo) as SumQty, sum(InvAmt) as SumAmt "
            vSQL = vSQL & " From INVOICE "
            If vOPDate = gOPDate Then
                vSQL = vSQL & " Where ( OPDate is NULL "
                vSQL = vSQL & "     OR OPDate  = " & FitsDB.goFC.QuotDate(vOPDate) & " ) "
            Else
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            End If
            vSQL = vSQL & "   AND DelMark <> 'X' "
            vSQL = vSQL & "   AND CardType <> '' "
            vSQL = vSQL & "   GROUP By CardType  "

            RSData = FitsDB.goFC.Execute(vSQL)

            .FontBold = False
            .FontSize = 10
            vTotals = "^1200#>600#>1100;"
            vLineBuf = _T("卡別#筆數#金額;")
            ' With no card-type invoices only a blank line is printed, and only when
            ' gvInputCardType is Y; the N/A row further down is reached only when card-type rows
            ' exist.
            If RSData.EOF Then
                If gvInputCardType = "Y" Then
                    .Paragraph = ("")
                    moPrintForm.AddFGLine("")
                End If
            Else
                .Paragraph = ("")
                moPrintForm.AddFGLine("")
                .AddTable(vTotals, "", vLineBuf)
                moPrintForm.AddFGLine(vLineBuf)
                Do While Not RSData.EOF
                    ' vLastAdjustAmt and vCustStr restart for each card type, since both are built
                    ' per type.
                    vLastAdjustAmt = 0
                    vCustStr = ""
                    vCardType = RSData.Item("CardType") & ""
                    vCardCnt = ValFS(RSData.Item("SumQty") & "")
                    vCardAmt = ValFS(RSData.Item("SumAmt") & "")

                    ' First adjustment: invoices of this card type on checks with pay type X and a
                    ' non-zero PayAmt1 whose invoice amount equals the check amount; each adds
                    ' invoice minus PayAmt1. Their check numbers go into vCustStr as extra <>
                    ' conditions so the third query does not count them again.
                    vSQL = "select i.InvNo, i.InvAmt, i.CheckNo"
                    vSQL = vSQL & " , o.PayType, (i.invamt - o.payamt1) as AdjustAmt "
                    vSQL = vSQL & " from invoice i Left Join OCHECK o"
                    vSQL = vSQL & "   on i.CheckNo = o.CheckNo"
                    vSQL = vSQL & " Where i.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                    vSQL = vSQL & "   and i.DelMark <> 'X'"
                    vSQL = vSQL & "   and i.CardType = " & QuotStr(vCardType)
                    vSQL = vSQL & "   and o.paytype = 'X' "
                    vSQL = vSQL & "   and o.PayAmt1 <> 0 "
                    vSQL = vSQL & "   and i.invamt = o.checkamt "
                    vSQL = vSQL & "   and i.invamt > 0 "

                    RSData1 = FitsDB.goFC.Execute(vSQL)

                    vAdjustAmt = 0
                    Do While Not RSData1.EOF
                        vAdjustAmt = vAdjustAmt + ValFS(RSData1.Item("AdjustAmt") & "")
                        vCustStr = vCustStr & " and orderi.Refcheckno <> " & QuotStr(RSData1.Item("CheckNo") & "")
                        RSData1.MoveNext()
                    Loop

                    ' Checks with more than one live invoice on the date are also appended to
                    ' vCustStr, so they are excluded from the third query as well.
                    vSQL = "select checkno"
                    vSQL = vSQL & " From invoice"
                    vSQL = vSQL & " where opdate = " & FitsDB.goFC.QuotDate(vOPDate)
                    vSQL = vSQL & " and DelMark <> 'X' "
                    vSQL = vSQL & " Group By CheckNo"
                    vSQL = vSQL & " Having Count(CheckNo) > 1"
                    RSData1 = FitsDB.goFC.Execute(vSQL)
                    Do While Not RSData1.EOF
                        vCustStr = vCustStr & " and orderi.Refcheckno <> " & QuotStr(RSData1.Item("CheckNo") & "")
                        RSData1.MoveNext()
                    Loop

                    ' Second adjustment: invoices dated by INVDate on settled checks that have IA
                    ' items ordered that date, other than the checks in vCustStr, add invoice
                    ' minus PayAmt1. The printed amount is the card total less both adjustments:
                    ' 5,000 − 300 − 200 prints 4,500.
                    vSQL = "select  sum(i.invamt - o.payamt1) as AdjustAmt "
                    vSQL = vSQL & " from invoice i Left Join OCHECK o"
                    vSQL = vSQL & "   on i.CheckNo = o.CheckNo"
                    vSQL = vSQL & " Where i.INVDate = " & QuotDate(vOPDate)
                    vSQL = vSQL & "   and i.DelMark <> 'X'"
                    vSQL = vSQL & "   and i.CardType = " & QuotStr(vCardType)
                    vSQL = vSQL & "   and o.BillTime <> '' "
                    vSQL = vSQL & "   and o.PayAmt1 <> 0 "
                    vSQL = vSQL & "   and i.invamt > 0 "
                    vSQL = vSQL & " and i.checkno in ( "
                    vSQL = vSQL & " select distinct refcheckno from orderi "
                    vSQL = vSQL & "  left join ocheck"
                    vSQL = vSQL & "    on orderi.refcheckno = ocheck.checkno"
                    vSQL = vSQL & " where orderi.orderdate = " & QuotDate(vOPDate)
                    vSQL = vSQL & " and orderi.itemtype = 'IA'"
                    If vCustStr <> "" Then
                        vSQL = vSQL & vCustStr
                    End If
                    vSQL = vSQL & ")"
                    RSData1 = FitsDB.goFC.Execute(vSQL)
                    vLastAdjustAmt = 0

                    If Not RSData1.EOF Then
                        vLastAdjustAmt = ValFS(RSData1.Item("Adjustamt") & "")
                    End If

                    vMsg = vCardType & "#"
                    vMsg = vMsg & vCardCnt & "#"
                    vMsg = vMsg & FormatFS(vCardAmt - vAdjustAmt - vLastAdjustAmt, "#,##0") & ";"
                    .AddTable(vTotals, vLineBuf, vMsg, "", "", True)

                    moPrintForm.AddFGLine(vMsg)
                    RSData.MoveNext()
                Loop

                ' Invoices without a card type but remarked with the credit-card label or starting
                ' with C/N: are shown as one N/A row when at least one exists.
                vSQL = "Select Count(InvNo) as SumQty, sum(InvAmt) as SumAmt "
                vSQL = vSQL & " From INVOICE "
                If vOPDate = gOPDate Then
                    vSQL = vSQL & " Where ( OPDate is NULL "
                    vSQL = vSQL & "     OR OPDate  = " & FitsDB.goFC.QuotDate(vOPDate) & " ) "
                Else
                    vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
                End If
                vSQL = vSQL & "   AND DelMark <> 'X' "
                vSQL = vSQL & "   AND CardType = '' "
                vSQL = vSQL & "   AND ( Remark = " & QuotStr(_T("信用卡")) & " or substring(Remark, 1, 4) = 'C/N:' ) "
                RSTmp = FitsDB.goFC.Execute(vSQL)

                If Not RSTmp.EOF Then
                    vCardType = "N/A"
                    vCardCnt = ValFS(RSTmp.Item("SumQty") & "")
                    vCardAmt = ValFS(RSTmp.Item("SumAmt") & "")
                    If vCardCnt > 0 Then
                        vMsg = vCardType & "#"
                        vMsg = vMsg & vCardCnt & "#"
                        vMsg = vMsg & FormatFS(vCardAmt, "#,##0") & ";"
                        .AddTable(vTotals, vLineBuf, vMsg, "", "", True)
                        moPrintForm.AddFGLine(vMsg)
                    End If
                End If
            End If

            '加印对帐单内容
            vOrderAmt1 = 0
            ' vCheckAmt is reset here, after the helpers above have used it.
            vDisAmt1 = 0
            vStr = CStr(0)
            vCheckAmt = 0
            vCheckNo = ""
            vRemark1 = ""
            vConfirm = ""

            ' The parameter is read as a percentage: 20 lists the checks discounted by more than
            ' 20% of their order amount.
            If Not FitsDB.goFC.GetParamValue("RPT_CheckDiscount", vConfirm) Then vConfirm = ""
            ' Outside 1 to 99 percent, or when the parameter is missing, the listing is skipped
            ' through NextLine31.
            If ValFS(vConfirm) <= 0 Or ValFS(vConfirm) > 99 Then GoTo NextLine31

            ' vDisRate is one minus the fraction, so the test below compares the discount ratio
            ' with the fraction itself: for 20, 1 − 0.8 gives 0.2, and a 300 discount on a 1,000
            ' order (0.30) is listed with 0.30.
            vDisRate = 1 - (ValFS(vConfirm) / 100)

            .CurrentY = .CurrentY + 100
            vSQL = ""
            vSQL = vSQL & "SELECT *  "
            vSQL = vSQL & " From OCHECK"
            vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            vSQL = vSQL & "   AND BillTime <> '' "
            vSQL = vSQL & "   AND Discount > 0 "
            vSQL = vSQL & "   AND OrderAmt > 0 "
            RSData = FitsDB.goFC.Execute(vSQL)

            ' These rows go only to the preview with no AddFGLine copy, and the header is added
            ' once, through the vAdded flag, before the first listed check.
            vTotals = "<1300#600>#800>#<600;"
            vLineBuf = _T("帳單號#折扣#結帳#折數;")
            vAdded = ""

            Do While Not RSData.EOF
                vOrderAmt1 = ValFS(RSData.Item("OrderAmt") & "")
                vDisAmt1 = ValFS(RSData.Item("Discount") & "")
                vCheckAmt = RSData.Item("CheckAmt") & ""
                vCheckNo = RSData.Item("CheckNo") & ""
                vRemark1 = RSData.Item("Remark") & ""
                vStr = CStr(0)
                If vOrderAmt1 > 0 Then
                    '折扣金額/總金額:得折數
                    vStr = vDisAmt1 / vOrderAmt1
                    If ValFS(vStr) > 1 - vDisRate Then
                        If vAdded = "" Then
                            .AddTable(vTotals, "", vLineBuf)
                            vAdded = "Y"
                        End If
                        vMsg = ""
                        vMsg = vMsg & vCheckNo & "#"
                        vMsg = vMsg & vDisAmt1 & "#"
                        vMsg = vMsg & vCheckAmt & "#"
                        vMsg = vMsg & FormatFS(vStr, "0.00") & ";"

                        .AddTable(vTotals, "", vMsg)
                    End If
                End If
                RSData.MoveNext()
            Loop

NextLine31:
            ' The check count uses the same filter as the per-check average: non-negative CheckAmt
            ' and not marked X.
            vSQL = "Select count(*) as CheckCnt from ocheck "
            vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            vSQL = vSQL & "   AND BillTime <> '' "
            vSQL = vSQL & "   AND CheckAmt >= 0 "
            vSQL = vSQL & "   AND DelMark <> 'X' "
            RSData = FitsDB.goFC.Execute(vSQL)
            If RSData.EOF Then
                muDaySum.CheckCount = 0
            Else
                muDaySum.CheckCount = CInt(ValFS(RSData.Item("CheckCnt") & ""))
            End If

            '計算桌數
            vSQL = "Select count(*) as TblCnt from orderh h "
            ' Tables are settled headers with a check number, leaving out headers whose table name
            ' starts with the income/expense or the expense label.
            vSQL = vSQL & " Where h.OPDate = " & FitsDB.goFC.QuotDate(vOPDate)
            vSQL = vSQL & "   AND h.BillTime <> '' "
            vSQL = vSQL & "   AND h.CheckNo <> '' "
            vSQL = vSQL & "   AND not (h.TblName like " & QuotStr(_T("收支") & "%") & ")"
            vSQL = vSQL & "   AND not (h.TblName like " & QuotStr(_T("支出") & "%") & ")"
            RSData = FitsDB.goFC.Execute(vSQL)
            If RSData.EOF Then
                muDaySum.TblCount = 0
            Else
                muDaySum.TblCount = CInt(ValFS(RSData.Item("TblCnt") & ""))
            End If

            '改使用POSID, 不使用OPID
            muDaySum.POSID = gPOSID
            ' POSID and UserID come from the logged-in globals.
            muDaySum.UserID = gUserID
            ' GetSetting reads the IDMENUTITLE value stored for application SYS, section ID; the
            ' method exits here when it is anything but APClient, and otherwise leaves the With
            ' block and exits below.
            vBefStr = GetSetting("SYS", "ID", "IDMENUTITLE")
            If vBefStr <> "APClient" Then Exit Sub
        End With

        ' Normal completion ends here so control does not fall through into ErrorHandler.
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("DailySummary")
        ' After ErrorProc reports the error under the name DailySummary, Resume Next continues
        ' with the statement after the one that failed, so later sections still run.
        Resume Next
    End Sub

#End Region

End Class
