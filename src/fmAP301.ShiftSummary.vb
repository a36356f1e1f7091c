' Builds a shift-closing summary for one operating date and shift. It runs a chain of aggregate
' SQL queries over OCHECK, ORDERH, ORDERI, INVOICE, MenuItem and TblInfo, and prints each result
' into moPrintForm.vsp, passing the same text to moPrintForm.AddFGLine. A single WHERE clause,
' lsRemark, is built from the date, shift, optional POS and optional cashier, and is appended to
' almost every query so that the sections describe the same set of billed checks. The sections
' print in a fixed order, and later ones reuse totals kept from earlier ones, such as the
' department base and the free-item value. Form check boxes and module settings switch optional
' sections on or off, and Option Compare Text makes the VB string comparisons here
' case-insensitive.
Option Compare Text

Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' pvOPDate and pvShiftID pick the operating date and shift. A non-empty pvCasher limits every
    ''' lsRemark query to that UserID and relabels the first table. A non-empty pvCashCountStr
    ''' becomes the body of the cash-count table in place of a blank grid. Nothing is returned and
    ''' all output goes to moPrintForm. If the overall totals query returns no row, a message is
    ''' shown and the routine stops after the shift table.
    ''' </summary>
    Private Sub ShiftSummary(ByVal pvOPDate As Object, ByVal pvShiftID As Object, ByVal pvCasher As Object, ByVal pvCashCountStr As Object)
        ' Any runtime error jumps to ErrorHandler, which reports through ErrorProc and leaves
        ' through Exit_Sub. A failing query therefore ends the report part-way, and whatever was
        ' already printed stays on the page.
        On Error GoTo ErrorHandler

        ' loRs holds each section's main query. loRs1 holds subqueries run while looping over
        ' loRs, and loRs2 goes one level deeper in the IA check. Running a subquery into loRs
        ' itself would lose the outer loop's position.
        Dim loRs, loRs1, loRs2 As FitsRS
        Dim lsErrMsg As String = ""
        Dim lsInvMemo As String = ""

        Dim lcNetAmt, lcCheckAmt As Decimal
        Dim lcCheckCustTotal, lsCheckNo, lcCheckOrderAmt As Object
        Dim lcDeductAmt, lcDiscount As Decimal
        Dim lsFmtCode, lsTypeNo3, lsItemName, lsMsg As Object
        Dim lcFreeAmt As Decimal
        ' lvShiftID starts as the parameter, but the first table loop overwrites it with each
        ' row's ShiftID. For that reason it is set back to pvShiftID before the table-type section
        ' uses it.
        Dim lvOPDate, lvShiftID As Object
        Dim lsPOSID As String = ""
        Dim lcTipAmt, lcBonus12, lcServiceAmt As Decimal
        Dim lcSumAmt As Decimal
        Dim lcSumBonus As Object
        Dim lcTaxAmt, lcAmt, lcTaxAmt1 As Decimal
        Dim lsRemark As Object
        Dim lcCntCardType, lvAvgAmt, lsTaxCode, lcCheckCntNotCust, lcDiv, lcCheckCntCust As Object
        Dim lcCntInv, lcNetAmt2, lcDiscAmt As Object
        Dim lsTypeNo As String
        Dim lcIAAmt, lvCheckNoMin, lvCheckNo, lvTblSys As Object
        Dim lsTypeNo2, lsTypeNo4 As String
        Dim lvCheckShiftID, lvCheckOPDate, lsTranCode, lcCntInv1 As Object
        Dim lcCheckTaxAmt, lcFeeAmt, lcPayAmt1 As Decimal
        Dim lcTotNetAmt, lvReturnAmt, lnQty1 As Object
        Dim lnQty As Decimal
        Dim lvTblType, lcExpenseAmt, lcTotDeductAmt, lcSumPayAmt, lcItemDiscount, lcBonus3 As Object
        Dim lcAvgNetAmt As Decimal
        Dim lvDeptFreeAmt, lvRemark, lvPrice, lsPriceCap As Object
        Dim lcInvAmt, lcInvSum, lcQty, lsInvNo, lcTotAmt, lcVoidAmt, lcAdjustAmt, lvSeatNo As Object

        lvOPDate = pvOPDate
        lvShiftID = pvShiftID

        With moPrintForm.vsp
            ' A page break is forced only when the preview already has more than one page. A
            ' summary added to a one-page job continues on the current page.
            If .PageCount > 1 Then
                .NewPage()
            End If

            .FontSize = 9
            .FontBold = False

            lsMsg = _T("印單時間: ") & _
                    FormatFS(Now(), gCalendar & " HH:mm")
            ' Only the BK0213 executable appends the extra tag to the print-time header line.
            If App.EXEName = "BK0213" Then
                lsMsg = lsMsg & _T(" [補印]")
            End If
            .Paragraph = lsMsg

            .FontSize = 11
            .FontBold = True
        End With

        lsRemark = ""
        ' When the requested date is the current gOPDate, checks whose OPDate is still NULL also
        ' count, so checks billed in the open day before the date is stamped are included. For any
        ' other date, only an exact OPDate match counts.
        If CVDate(lvOPDate) = CVDate(gOPDate) Then
            lsRemark = lsRemark & _
                " Where (c.OPDate = " & goFC.QuotDate(lvOPDate)
            lsRemark = lsRemark & _
                "        OR c.OPDate is NULL ) "
        Else
            lsRemark = lsRemark & _
                " Where c.OPDate = " & goFC.QuotDate(lvOPDate)
        End If
        ' Only checks with a non-empty BillTime are kept. In SQL a NULL BillTime also fails the
        ' test, so unbilled checks never reach any section that uses lsRemark.
        lsRemark = lsRemark & _
            "  And c.BillTime <> '' "
        lsRemark = lsRemark & _
            "  And c.ShiftID = " & QuotStr(lvShiftID)
        ' With mvShiftReportByPOSID set to "Y", every lsRemark query is narrowed to this
        ' terminal's gPOSID. The card adjustment and IA queries further down add the same POS test
        ' by hand, because they do not use lsRemark.
        If mvShiftReportByPOSID = "Y" Then
            lsRemark = lsRemark & _
                "  AND c.POSID = " & QuotStr(gPOSID)
        End If

        ' A blank cashier means all users. Otherwise the UserID filter is part of lsRemark, so
        ' every later section is limited to that cashier.
        If pvCasher <> "" Then
            lsRemark = lsRemark & _
                "  AND c.UserID = " & QuotStr(pvCasher)
        End If

        '-- 所有非作廢之帳單
        vSQL = "SELECT ShiftID, POSID, Sum(Tax) as TaxAmt, Sum(CheckAmt) as SumAmt  "
        vSQL = vSQL & " FROM OCHECK c "
        vSQL = vSQL & lsRemark
        vSQL = vSQL & " GROUP BY ShiftID, POSID"
        vSQL = vSQL & " Order By ShiftID, POSID"
        loRs = goFC.Execute(vSQL)

        ' In an AddTable format, each column is an alignment marker followed by a width, "#"
        ' separates columns and ";" ends the row. Each table first gets a header-only call, and
        ' each data row is then added with the header passed again as the second argument.
        lsFmtCode = "<1000#<1000#>1200;"
        lsTypeNo3 = _T("班別#POSID#結帳金額;")
        If pvCasher <> "" Then
            lsTypeNo3 = _T("班別#收銀員#結帳金額;")
        End If
        moPrintForm.vsp.AddTable(lsFmtCode, "", lsTypeNo3)
        moPrintForm.AddFGLine(lsTypeNo3)

        lcAmt = 0
        lcTaxAmt1 = 0
        ' Prints one row per ShiftID and POSID pair. With a cashier given, the middle column shows
        ' the cashier, but rows are still grouped by POSID, so a cashier who used two terminals
        ' appears on two rows.
        While loRs.EOF = False
            lvShiftID = loRs("ShiftID") & ""
            lsPOSID = loRs("POSID") & ""

            lcTaxAmt = ValFS(loRs("TaxAmt") & "")
            lcSumAmt = ValFS(loRs("SumAmt") & "")

            lcTaxAmt1 = lcTaxAmt1 + lcTaxAmt
            lcAmt = lcAmt + lcSumAmt

            lsMsg = ""
            lsMsg = lsMsg & lvShiftID & "#"
            If pvCasher <> "" Then
                lsMsg = lsMsg & pvCasher & "#"
            Else
                lsMsg = lsMsg & lsPOSID & "#"
            End If

            lsMsg = lsMsg & _
                    FormatFS(lcSumAmt, gAmtFmt) & "#"

            moPrintForm.vsp.AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
            moPrintForm.AddFGLine(lsMsg)

            loRs.MoveNext()
        End While

        getMainPayType("", "", "", "")

        With moPrintForm.vsp
            .CurrentY = .CurrentY + 100

            .FontBold = True
            .FontSize = 12
            vSQL = ""
            ' An aggregate with no GROUP BY, giving the shift-wide sums of customers, order
            ' amount, service, discount, deduction, PayAmt2, tax and check amount. Several later
            ' sections rely on these sums.
            vSQL = vSQL & "SELECT " & _
                "     Sum(CustTotal) as CheckCustTotal" & _
                "   , Sum(OrderAmt) as CheckOrderAmt" & _
                "   , Sum(Service) as ServiceAmt" & _
                "   , Sum(Discount) as DiscountAmt" & _
                "   , Sum(DeductAmt) as DeductAmt" & _
                "   , Sum(PayAmt2) as SumPayAmt2 " & _
                "   , Sum(Tax) as TaxAmt" & _
                "   , Sum(CheckAmt) as CheckAmt" & _
                " FROM OCHECK c "
            vSQL = vSQL & lsRemark
            loRs = goFC.Execute(vSQL)
            If loRs.EOF = True Then
                lsErrMsg = _T("沒有當班交易資料")
                frmMsg.ShowMsg(lsErrMsg)
                GoTo Exit_Sub
            End If

            lcCheckCustTotal = ValFS(loRs("CheckCustTotal") & "")
            lcCheckOrderAmt = ValFS(loRs("CheckOrderAmt") & "")
            lcServiceAmt = ValFS(loRs("ServiceAmt") & "")
            lcDiscount = ValFS(loRs("DiscountAmt") & "")
            lcTaxAmt = ValFS(loRs("TaxAmt") & "")
            lcCheckAmt = ValFS(loRs("CheckAmt") & "")

            lcDeductAmt = ValFS(loRs("DeductAmt") & "")
            lcSumBonus = ValFS(loRs("SumPayAmt2") & "")

            ' The check total is kept in lcTotNetAmt for the POS checkout line near the end.
            ' lcCheckAmt itself is later handed to CalcTblSales.
            lcTotNetAmt = lcCheckAmt
            lcDiscAmt = 0

            '== 2008/02/05 除正負相同單號外；  正項需要扣掉負項; 因為使用異動扣回會造成該負項使用之現金折手工計算

            vSQL = ""
            ' For each check, compares the check's own OrderAmt with the sum of its ORDERH orders.
            ' Avg of c.orderamt is the check value repeated on each joined row. Because lsRemark
            ' tests columns of c, orders without a matching billed check drop out. Example: a
            ' check of 1000 whose orders sum to 1100 adds -100 to lcDiscAmt, and checks that agree
            ' are removed by the HAVING clause.
            vSQL = vSQL & "select orderh.checkno" & _
                    "  , Sum(orderh.orderamt) as SumOrderAmt" & _
                    "  , Avg(c.orderamt) as SumCheckOrder" & _
                    "  ,  (Avg(c.orderamt) - Sum(orderh.orderamt)) as DiffOrderAmt " & _
                    "  from orderh left join ocheck c " & _
                    "    on orderh.checkno = c.checkno "
            vSQL = vSQL & lsRemark
            vSQL = vSQL & "  group by orderh.checkno"
            vSQL = vSQL & "  having (Avg(c.orderamt) - Sum(orderh.orderamt)) <> 0"
            loRs = goFC.Execute(vSQL)

            While loRs.EOF = False
                lcDiscAmt = lcDiscAmt + ValFS(loRs("DiffOrderAmt") & "")
                loRs.MoveNext()
            End While

            .FontSize = 11
            .FontBold = False
            Dim lvItemTypeNo As Object = 0
            .CurrentY = .CurrentY + 100

            '-- 所有非作廢單據之銷貨總額
            ' 防止發生有時間, 無營業日期出現
            vSQL = ""
            ' The department base, lvItemTypeNo, is the amount of every line that is not NI,
            ' whether by RefKPType or by ItemType, and has a non-negative price. RefKPType IS NULL
            ' is tested explicitly because NULL <> 'NI' is not true in SQL.
            vSQL = vSQL & "SELECT Sum(i.Amt) as SumAmt " & _
                "  FROM ORDERI i Left Join Ocheck c " & _
                "    on i.RefCheckNo = c.CheckNo"
            vSQL = vSQL & lsRemark
            vSQL = vSQL & "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )" & _
                        "   AND i.ItemType <> 'NI' " & _
                        "   AND i.Price >= 0 "
            loRs = goFC.Execute(vSQL)
            If loRs.EOF = False Then
                lcSumAmt = ValFS(loRs("SumAmt") & "")
                lvItemTypeNo = lcSumAmt
            End If

            '-- 贈品
            vSQL = ""
            ' Free items are lines charged 0 that have a positive price. Their value is Qty*Price,
            ' which is kept in lvTblSys. lvTblSys is printed later in any case and is also
            ' deducted from net revenue when chkFreeAmt2 is checked.
            vSQL = vSQL & "SELECT Sum(Qty * Price) as SumAmt " & _
                "  FROM ORDERI i Left Join Ocheck c " & _
                "    on i.RefCheckNo = c.CheckNo"
            vSQL = vSQL & lsRemark
            vSQL = vSQL & "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )" & _
                        "   AND i.ItemType <> 'NI' " & _
                        "   AND i.Amt = 0 " & _
                        "    AND i.Price > 0 "
            loRs = goFC.Execute(vSQL)
            If loRs.EOF = False Then
                lcSumAmt = ValFS(loRs("SumAmt") & "")
                lvTblSys = lcSumAmt
            Else
                lvTblSys = 0
            End If
            If chkFreeAmt2.Checked = True Then
                lvItemTypeNo = lvItemTypeNo + lvTblSys
            End If

            'Print Kptype
            vSQL = ""
            ' The same filter as the base query, grouped by department. The rows printed below
            ' therefore add up to the base, except for the NULL or empty department group.
            vSQL = vSQL & "SELECT i.RefKPType as KPType, Sum(i.Qty) as SumQty, Sum(i.Amt) as SumAmt "
            vSQL = vSQL & "  FROM ORDERI i Left Join Ocheck c " & _
                        "    on i.RefCheckNo = c.CheckNo"
            vSQL = vSQL & lsRemark
            vSQL = vSQL & "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )" & _
                        "   AND i.ItemType <> 'NI' " & _
                        "   AND i.Price >= 0 "
            vSQL = vSQL & " GROUP BY i.RefKPType"
            vSQL = vSQL & " Order By i.RefKPType "

            loRs = goFC.Execute(vSQL)

            ' The A1 customer build uses narrower amount and wider percent columns, to match its
            ' one-decimal percentages.
            If gvCustApp = "A1" Then
                lsFmtCode = "<1550#>900#>800;"
            Else
                lsFmtCode = "<1550#>1050#>600;"
            End If
            lsTypeNo3 = _T("部門別#金額#比率;")
            ' chkNoDeptTotal hides the header and every department row, but the loop still runs so
            ' that lcAvgNetAmt and the remainder row keep their values for the lines that always
            ' print.
            If chkNoDeptTotal.Checked = True Then

            Else
                .AddTable(lsFmtCode, "", lsTypeNo3)
                moPrintForm.AddFGLine(lsTypeNo3)
            End If

            lsTypeNo2 = ""
            lsTypeNo4 = ""
            lnQty = 0
            lcAvgNetAmt = 0
            lcAvgNetAmt = 0
            While loRs.EOF = False
                lsTypeNo2 = loRs("KPtype") & ""
                lnQty = ValFS(loRs("SumQty") & "")
                lcSumAmt = ValFS(loRs("SumAmt") & "")

                ' A row without a department is neither printed nor added to lcAvgNetAmt. Its
                ' amount therefore shows up in the remainder row after the loop.
                If lsTypeNo2 = "" Then
                Else
                    ' The department label is the code plus a suffix when chkPrintItemCodeType is
                    ' checked, or when GetCodeDscp finds no KPType description. Otherwise it is
                    ' "code-description".
                    If chkPrintItemCodeType.Checked = True Then
                        lsTypeNo4 = lsTypeNo2 & _T("部門")
                    Else
                        If GetCodeDscp("KPType", lsTypeNo2, lsTypeNo4) = False Then
                            lsTypeNo4 = lsTypeNo2 & _T("部門")
                        Else
                            lsTypeNo4 = lsTypeNo2 & "-" & lsTypeNo4
                        End If
                    End If

                    '== 條件判斷, 是否印出單品招待 =====================================================================
                    If chkFreeAmt2.Checked = True Then
                        vSQL = ""
                        ' This is run only when free items are included. It adds this department's
                        ' free value to its amount so that the row agrees with the enlarged base.
                        ' The NI filter is left out because the outer query already excluded
                        ' RefKPType 'NI'.
                        vSQL = vSQL & "SELECT Sum(i.Qty * i.Price) as DeptFreeAmt " & _
                                    "  FROM ORDERI i Left Join Ocheck c " & _
                                    "    on i.RefCheckNo = c.CheckNo"
                        vSQL = vSQL & lsRemark
                        vSQL = vSQL & "   AND i.RefKPType = " & QuotStr(lsTypeNo2)
                        vSQL = vSQL & "   AND i.Amt = 0 " & _
                                    "    AND i.Price > 0 "

                        loRs1 = goFC.Execute(vSQL)
                        If loRs1.EOF = False Then
                            lvDeptFreeAmt = ValFS(loRs1("DeptFreeAmt") & "")
                            lcSumAmt = lcSumAmt + lvDeptFreeAmt
                        End If
                    End If

                    ' The percent is rounded to one decimal by Int(x*1000/base + 0.5)/10. Example:
                    ' 1234 of a 5000 base gives 246.8 + 0.5 = 247.3, Int 247, which prints as
                    ' 24.7. A base of zero or less leaves the percent empty, so no division takes
                    ' place.
                    If lvItemTypeNo <= 0 Then
                        lcBonus3 = ""
                    Else
                        lcBonus3 = Int(lcSumAmt * 1000 / lvItemTypeNo + 0.5) / 10
                    End If
                    ' Running total of the amounts shown per department, used next to find what is
                    ' left over for the remainder row.
                    lcAvgNetAmt = lcAvgNetAmt + lcSumAmt

                    lsMsg = lsTypeNo4 & "#"
                    lsMsg = lsMsg & _
                        FormatFS(lcSumAmt, gAmtFmt) & "#"
                    If gvCustApp = "A1" Then
                        lsMsg = lsMsg & lcBonus3 & "%#"
                    Else
                        lsMsg = lsMsg & FormatFS(lcBonus3, "00") & "%#"
                    End If


                    If chkNoDeptTotal.Checked = True Then
                    Else
                        .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                        moPrintForm.AddFGLine(lsMsg)
                    End If
                End If

                loRs.MoveNext()
            End While

            ' Whatever part of the base the listed departments do not cover is printed as an extra
            ' row. Its percent is truncated to a whole number, so 300 of 5000 gives Int(6.0) = 6.
            ' The 0.0001 margin stops rounding residue from producing an empty row.
            If lvItemTypeNo - lcAvgNetAmt > 0.0001 Then
                lsMsg = _T("其它") & "#"
                lsMsg = lsMsg & FormatFS(lvItemTypeNo - lcAvgNetAmt, gAmtFmt) & "#"
                lcBonus3 = Int((lvItemTypeNo - lcAvgNetAmt) * 100 / lvItemTypeNo)
                lsMsg = lsMsg & FormatFS(lcBonus3, "00") & "%#"

                If chkNoDeptTotal.Checked = True Then
                Else
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)
                End If
            End If

            .CurrentY = .CurrentY + 50
            ' The department total is printed even when chkNoDeptTotal hides the table,
            ' right-aligned to 10 characters by FixLenRight.
            lsMsg = _T("    各部門合計: ") & _
                FixLenRight(Format(lvItemTypeNo, gAmtFmt), 10)
            .Paragraph = lsMsg
            moPrintForm.AddFGLine(lsMsg)

            '-- 服務費
            If lcServiceAmt > 0 Then
                .CurrentY = .CurrentY + 50
                lsMsg = _T("        服務費: ") & _
                    FixLenRight(Format(lcServiceAmt, gAmtFmt), 10)
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)
            End If

            If lcDiscAmt <> 0 Then
                .CurrentY = .CurrentY + 50
                lsMsg = _T("      調整金額: ") & _
                    FixLenRight(Format(lcDiscAmt, gAmtFmt), 10)
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)

            End If

            Dim lcTotFreeAmt2 As Object = 0
            Dim lcDeductAmt2 As Object = 0
            Dim lcSumPayAmt2 As Object
            ' Gross revenue is the department base plus service plus the adjustment. Example:
            ' 10000 + 500 + (-100) gives 10400.
            lcSumPayAmt2 = lvItemTypeNo + lcServiceAmt + lcDiscAmt
            .DrawLine(.CurrentX, .CurrentY, .CurrentX + 3200, .CurrentY)

            .FontBold = True
            .CurrentY = .CurrentY + 100
            lsMsg = _T("    營收總額: ") & _
                FixLenRight(Format(lcSumPayAmt2, gAmtFmt), 11)
            .Paragraph = lsMsg
            moPrintForm.AddFGLine(lsMsg)

            .CurrentY = .CurrentY + 100
            .FontBold = False
            '2009/11/18 加入折扣了解使用情形
            '** 計算折扣次數與扣金額
            vSQL = "SELECT i.TypeNo, i.ItemName, i.Price " & _
                "   , Sum(i.Qty) as SumQty" & _
                "   , Sum(i.Amt) as SumAmt" & _
                "  FROM ORDERI i LEFT JOIN OCHECK c " & _
                "    ON i.RefCheckNo = c.CheckNo "
            vSQL = vSQL & lsRemark
            vSQL = vSQL & "   AND i.Price < 0 " & _
                        "   AND i.RefKPType <> '' "
            vSQL = vSQL & " GROUP BY i.TypeNo, i.ItemName, i.Price"
            vSQL = vSQL & " ORDER BY i.TypeNo, i.ItemName, i.Price "
            loRs = goFC.Execute(vSQL)

            .FontSize = 10
            .FontBold = False

            lsFmtCode = "<1350#>550#>1000;"
            lsTypeNo3 = _T(" 折價項目#數量#金 額 ;")
            ' The header is added only when at least one discount row exists. The total line below
            ' prints even when it is zero.
            If loRs.EOF = False Then
                moPrintForm.vsp.AddTable(lsFmtCode, "", lsTypeNo3)
                moPrintForm.AddFGLine(lsTypeNo3)
            End If

            lcAmt = 0

            While loRs.EOF = False
                lsItemName = loRs("ItemName") & ""
                lnQty = ValFS(loRs("SumQty") & "")
                lcSumAmt = ValFS(loRs("SumAmt") & "")

                lcAmt = lcAmt + lcSumAmt

                lsMsg = ""
                lsMsg = lsMsg & lsItemName & "#"
                lsMsg = lsMsg & lnQty & "#"
                lsMsg = lsMsg & _
                        FormatFS(lcSumAmt, gAmtFmt) & "#"

                moPrintForm.vsp.AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                moPrintForm.AddFGLine(lsMsg)

                loRs.MoveNext()
            End While

            .FontSize = 11
            .FontBold = True
            .CurrentY = .CurrentY + 100

            lsMsg = _T("    折價合計: ") & _
                    FormatFS(lcAmt, gAmtFmt)
            .Paragraph = lsMsg
            moPrintForm.AddFGLine(lsMsg)

            lcItemDiscount = lcAmt

            .FontSize = 10
            .FontBold = False
            ' Groups checks by Remark and keeps only the remarks whose discounts sum to nonzero.
            ' With chkNoDiscountDetail checked, the rows are read but not printed.
            vSQL = "SELECT Remark, Count(*) as CountRemark, Sum(Discount) as SumDiscount"
            vSQL = vSQL & " From OCHECK c "
            vSQL = vSQL & lsRemark
            vSQL = vSQL & "   AND Remark <> ''"
            vSQL = vSQL & " GROUP BY Remark"
            vSQL = vSQL & " Having Sum(Discount) <> 0 "
            vSQL = vSQL & " order By Remark"
            loRs = goFC.Execute(vSQL)
            If loRs.EOF = False Then
                .CurrentY = .CurrentY + 100
                lsFmtCode = "<1100#>800#>900;"
                lsTypeNo3 = _T("折扣異動#筆數#金額;")
                If chkNoDiscountDetail.Checked = False Then
                    .AddTable(lsFmtCode, "", lsTypeNo3)
                    moPrintForm.AddFGLine(lsTypeNo3)
                End If
            End If

            lsFmtCode = "<1100#>800#>900;"
            While loRs.EOF = False
                lvRemark = loRs("Remark") & ""
                If ValFS(loRs("SumDiscount") & "") = 0 Then
                Else
                    lsMsg = ""
                    lsMsg = lsMsg & loRs("Remark") & "#"
                    lsMsg = lsMsg & loRs("CountRemark") & _T("筆#")
                    lsMsg = lsMsg & loRs("SumDiscount") & ";"

                    If chkNoDiscountDetail.Checked = False Then
                        .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                        moPrintForm.AddFGLine(lsMsg)
                    End If
                End If

                loRs.MoveNext()
            End While

            If lcDiscount > 0 Then
                .CurrentY = .CurrentY + 100
            End If
            .FontSize = 11
            .FontBold = True
            ' Check-level Discount is summed as a positive number, so it is negated for display.
            ' 200 prints as -200.
            lsMsg = _T("    折扣合計: ") & _
                    FormatFS(lcDiscount * -1, gAmtFmt)
            .Paragraph = lsMsg
            moPrintForm.AddFGLine(lsMsg)

            If chkFreeAmt2.Checked = True Then
                lsMsg = _T("    單品招待: ") & _
                        FormatFS(lvTblSys * -1, gAmtFmt)
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)
            End If
            lcFeeAmt = 0
            lcPayAmt1 = 0
            lcCheckTaxAmt = 0
            ' Net revenue is gross plus item discounts (already negative) minus check discounts,
            ' less the free value when it was counted in the base. Example: 10400 + (-300) - 200 -
            ' 150 gives 9750.
            lcNetAmt2 = lcSumPayAmt2 + lcItemDiscount - lcDiscount
            '-- 將單品招待扣回
            If chkFreeAmt2.Checked = True Then
                lcNetAmt2 = lcNetAmt2 - lvTblSys
            End If
            '-- 若有公司招待則是否扣掉
            If chkPayType3NI.Checked = True Then
                lcNetAmt2 = lcNetAmt2 - lcPayAmt1
                If lcCheckTaxAmt <> 0 Then
                    lcNetAmt2 = lcNetAmt2 + lcCheckTaxAmt
                End If
            End If
            ' In the YAMA build, the overpayment total (Sum of Tax) is printed here and added into
            ' net revenue. Other builds print it after the averages without adding it.
            If gvCustApp = "YAMA" Then
                lsMsg = _T("    溢收合計: ") & _
                        FormatFS(lcTaxAmt, gAmtFmt)
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)
                lcNetAmt2 = lcNetAmt2 + lcTaxAmt
            End If


            .DrawLine(.CurrentX, .CurrentY, .CurrentX + 3200, .CurrentY)
            .FontBold = True
            .CurrentY = .CurrentY + 100
            lsMsg = _T("    營收淨額: ") & _
                FixLenRight(Format(lcNetAmt2, gAmtFmt), 11)
            .Paragraph = lsMsg
            moPrintForm.AddFGLine(lsMsg)

            .CurrentY = .CurrentY + 100

            lcCheckCntCust = 0
            lcCheckCntNotCust = 0
            ' Total customers and the number of checks under the same filter. The next block
            ' divides net revenue by one or the other.
            vSQL = "SELECT Sum(c.CustTotal) as SumCustTotal, count(checkno) as CheckCnt  "
            vSQL = vSQL & "  FROM  OCHECK c "
            vSQL = vSQL & lsRemark

            loRs = goFC.Execute(vSQL)
            If loRs.EOF = False Then
                lcCheckCntCust = ValFS(loRs("SumCustTotal") & "")
                lcCheckCntNotCust = ValFS(loRs("CheckCnt") & "")
            End If

            lsMsg = ""
            ' The average uses customers when any were recorded, otherwise the check count, and
            ' stays 0 when both are zero. Example: 9750 over 24 customers is 406.25, which rounds
            ' to 406.
            If lcCheckCntCust > 0 Then
                lcDiv = Math.Round(lcNetAmt2 / lcCheckCntCust, 0)
                .FontSize = 10
                .FontBold = False
                lsMsg = _T(" 客數:") & lcCheckCntCust & _T(" * 客單價:") & _
                        FormatFS(lcDiv, "#,##0")
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)
            Else
                lcDiv = 0
                If lcCheckCntNotCust > 0 Then
                    lcDiv = Math.Round(lcNetAmt2 / lcCheckCntNotCust, 0)
                End If
                .FontSize = 10
                .FontBold = False
                lsMsg = _T(" 單數:") & lcCheckCntNotCust & _T(" * 平均金額:") & _
                        FormatFS(lcDiv, "#,##0")
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)
            End If
            .CurrentY = .CurrentY + 50
            .DrawLine(.CurrentX, .CurrentY, .CurrentX + 3200, .CurrentY)
            .CurrentY = .CurrentY + 200

            .FontSize = 11
            .FontBold = True
            ' The overpayment line for builds other than YAMA, shown only when nonzero. For those
            ' builds it is not part of net revenue.
            If lcTaxAmt <> 0 And gvCustApp <> "YAMA" Then
                lsMsg = _T("    溢收合計: ") & _
                        FormatFS(lcTaxAmt, gAmtFmt)
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)
            End If
            lcSumPayAmt = 0

            '== 預收項目
            vSQL = ""
            vSQL = vSQL & "SELECT i.ItemName, Sum(i.Qty) as SumQty, Sum(i.Amt) as SumAmt "
            vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c " & _
                "    ON i.RefCheckNo = c.CheckNo "
            vSQL = vSQL & lsRemark
            ' Advance-collection lines are those marked NI on either RefKPType or ItemType, which
            ' are exactly the lines the department base leaves out. Negative prices are excluded
            ' here as well.
            vSQL = vSQL & "   AND ( i.RefKPType = 'NI' or i.ItemType = 'NI' ) " & _
                        "   AND i.Price >= 0 "

            vSQL = vSQL & " GROUP BY i.ItemName "
            vSQL = vSQL & " ORDER BY i.ItemName "
            loRs = goFC.Execute(vSQL)

            .FontSize = 10
            .FontBold = False

            lsFmtCode = "<1350#>450#>1000;"
            lsTypeNo3 = _T(" 預收項目#數量#金 額 ;")
            If loRs.EOF = False Then .AddTable(lsFmtCode, "", lsTypeNo3) : moPrintForm.AddFGLine(lsTypeNo3)
            While loRs.EOF = False
                lsItemName = loRs("ItemName") & ""
                lnQty = ValFS(loRs("SumQty") & "")
                lcSumAmt = ValFS(loRs("SumAmt") & "")
                lcSumPayAmt = lcSumPayAmt + lcSumAmt

                lsMsg = ""
                lsMsg = lsMsg & lsItemName & "#"
                lsMsg = lsMsg & lnQty & "#"
                lsMsg = lsMsg & _
                        FormatFS(lcSumAmt, gAmtFmt) & "#"
                .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                moPrintForm.AddFGLine(lsMsg)

                loRs.MoveNext()
            End While

            ' The subtotal line is printed only when the collections sum to more than zero.
            ' lcSumPayAmt was reset to 0 before the query.
            If lcSumPayAmt > 0 Then
                .FontSize = 11
                .FontBold = True
                .CurrentY = .CurrentY + 100
                lsMsg = _T("    預收代收: ") & _
                        FormatFS(lcSumPayAmt, gAmtFmt)
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)

                .CurrentY = .CurrentY + 100
            End If

            '== 支出明細 =============================================================================================================

            vSQL = "SELECT c.ShiftID, c.ShiftName, c.CheckNo, i.ItemName, i.Remark , i.Amt"
            vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c " & _
                "    ON i.RefCheckNo = c.CheckNo "
            vSQL = vSQL & lsRemark
            ' Expense lines are found by an ItemName prefix match, and the deduction query later
            ' excludes the same prefix so that no line is counted in both places.
            vSQL = vSQL & "  AND i.ItemName like " & QuotStr(_T("支出") & "%")
            vSQL = vSQL & "  Order By c.ShiftID, c.CheckNo"
            loRs = goFC.Execute(vSQL)

            lsFmtCode = "<800#<1550#>800;"
            lsTypeNo3 = _T("單號#支出明細#金額;")
            If loRs.EOF = False Then
                .FontSize = 10
                .FontBold = False
                .AddTable(lsFmtCode, "", lsTypeNo3)
                moPrintForm.AddFGLine(lsTypeNo3)
            End If

            lcAmt = 0
            While loRs.EOF = False
                ' The check number is shortened to its characters from the eighth onward, so the
                ' narrow first column shows only the tail.
                lsCheckNo = Mid(loRs("CheckNo") & "", 8)
                lsItemName = loRs("ItemName") & " " & loRs("Remark")
                lcSumAmt = ValFS(loRs("Amt") & "")
                lcAmt = lcAmt + lcSumAmt

                lsMsg = ""
                lsMsg = lsMsg & lsCheckNo & "#"
                lsMsg = lsMsg & lsItemName & "#"
                lsMsg = lsMsg & FormatFS(lcSumAmt, gAmtFmt) & "#"
                .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                moPrintForm.AddFGLine(lsMsg)

                loRs.MoveNext()
            End While

            .FontSize = 11
            .FontBold = True
            ' The expense total prints even when there are no expense lines. In that case it shows
            ' zero and the table header is skipped.
            lcExpenseAmt = lcAmt
            lsMsg = _T("    支出合計: ") & _
                    FormatFS(lcAmt, gAmtFmt)
            .Paragraph = lsMsg
            moPrintForm.AddFGLine(lsMsg)

            If chkPayType3NI.Checked = True Then
                lcNetAmt2 = lcNetAmt2 + lcFeeAmt
                lsMsg = _T("    公司招待: ") & _
                        FormatFS(lcFeeAmt, gAmtFmt)
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)
            End If

            .CurrentY = .CurrentY + 50
            .DrawLine(.CurrentX, .CurrentY, .CurrentX + 3200, .CurrentY)
            .FontSize = 11
            .FontBold = True

            .CurrentY = .CurrentY + 100
            lsMsg = _T(" POS結帳總額: ") & _
                    FixLenRight(Format(lcTotNetAmt, gAmtFmt), 11)
            .Paragraph = lsMsg
            moPrintForm.AddFGLine(lsMsg)
            .FontBold = False

            '===============================AP301B====================================
            '== 券抵對應
            If chkPrice2AdjustAmt.Checked = True Then
                lcTotFreeAmt2 = 0
                lcDeductAmt2 = 0
                vSQL = ""
                ' The coupon value is the MenuItem list price times quantity, minus the amount
                ' actually charged, for lines whose PriceCap starts with the coupon prefix.
                ' Example: three items listed at 120 and charged 0 give a quantity of 3 and a
                ' value of 360. lcTotFreeAmt2 stays 0 when this box is unchecked, which keeps the
                ' deduction total below correct.
                vSQL = vSQL & "SELECT Sum(i.Qty) as SumQty, Sum(i.Qty * mi.Price1 - i.Amt) as SumAmt " & _
                            "  From (ORDERI i Left Join MenuItem mi " & _
                            "    ON i.TypeNo = mi.TypeNo and i.ItemName = mi.ItemName) Left JOIN OCHECK c " & _
                            "    ON i.RefCheckNo = c.CheckNo "
                vSQL = vSQL & lsRemark
                vSQL = vSQL & "    AND i.PriceCap like " & QuotStr(_T("券抵") & "%")
                loRs = goFC.Execute(vSQL)

                lcTotFreeAmt2 = ValFS(loRs("SumAmt") & "")
                lcDeductAmt2 = ValFS(loRs("SumQty") & "")

                If lcDeductAmt2 > 0 Then
                    .CurrentY = .CurrentY + 100

                    .FontSize = 11
                    .FontBold = True
                    lsMsg = _T("(券抵數:") & lcDeductAmt2 & _T(", 金額:") & _
                            FormatFS(lcTotFreeAmt2, gAmtFmt) & ")"
                    .Paragraph = lsMsg
                    moPrintForm.AddFGLine(lsMsg)
                    .FontBold = False
                End If
            End If
            .CurrentY = .CurrentY + 100

            .FontSize = 11
            .FontBold = False

            .FontSize = 11
            .FontBold = True

            '== Only BK0208 印出未結帳帳單
            If App.EXEName = "BK0208" Then
                ' Only the BK0208 executable lists unbilled orders. This query has no lsRemark, so
                ' it counts every order with no OPDate and an empty BillTime, whatever the shift
                ' or POS.
                vSQL = " SELECT COUNT(*) as CountTbl, SUM(OrderAmt) as SumOrderAmt "
                vSQL = vSQL & " From ORDERH"
                vSQL = vSQL & " Where OPDate is NULL "
                vSQL = vSQL & "   AND BILLTIME = '' "
                loRs = goFC.Execute(vSQL)

                lcSumAmt = ValFS(loRs("SumOrderAmt") & "")
                If lcSumAmt > 0 Then
                    lsMsg = _T("未結帳點單金額: ") & _
                            FormatFS(lcSumAmt, gAmtFmt)
                    .Paragraph = lsMsg
                    moPrintForm.AddFGLine(lsMsg)
                End If

            End If


            '== 反結帳 (退單) =========================================================================================================

            .FontSize = 10
            .FontBold = True


            vSQL = ""
            vSQL = vSQL & " SELECT Sum(i.Qty) as SumQty, Sum(i.Amt)  as SumAmt"
            vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c " & _
                "    ON i.RefCheckNo = c.CheckNo "
            vSQL = vSQL & lsRemark

            ' Returns are lines with a positive price and a negative quantity. Both sums come back
            ' negative and are negated, so 2 returned items worth 300 print as 2 and 300.
            vSQL = vSQL & "   AND ( i.Price > 0 AND i.Qty < 0 ) "
            loRs = goFC.Execute(vSQL)
            If loRs.EOF = False Then
                .Paragraph = ""
                lnQty1 = ValFS(loRs("SumQty") & "") * -1
                lvReturnAmt = ValFS(loRs("SumAmt") & "") * -1

                lsMsg = _T("退單量: ") & lnQty1 & _T(" 金額: ") & _
                        FormatFS(lvReturnAmt, gAmtFmt)
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)
            End If

            '== 退單明細 ==

            If chkReturnList.Checked = True Then
                .FontSize = 9
                .FontBold = False

                vSQL = ""
                vSQL = vSQL & " SELECT i.* "
                vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c " & _
                    "    ON i.RefCheckNo = c.CheckNo "
                vSQL = vSQL & lsRemark
                ' The detail list uses Price >= 0, so zero-priced returned lines appear here even
                ' though the return total above leaves them out.
                vSQL = vSQL & "   AND ( i.Price >= 0 AND i.Qty < 0 ) "
                loRs = goFC.Execute(vSQL)

                If loRs.EOF = False Then

                    lsFmtCode = "<1500#>500#>1000;"
                    lsTypeNo3 = _T(" 品 項#數#備 註;")
                    .AddTable(lsFmtCode, "", lsTypeNo3)
                    moPrintForm.AddFGLine(lsTypeNo3)
                End If

                While loRs.EOF = False
                    lsMsg = ""
                    lsMsg = lsMsg & loRs("ItemName") & "#"
                    lsMsg = lsMsg & loRs("Qty") & "#"
                    lsMsg = lsMsg & loRs("Remark") & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)
                    loRs.MoveNext()
                End While
            End If

            '== 扣抵項目 (現金折除外) ==================================================================================================================

            vSQL = "SELECT TypeNo, ItemName "
            ' Deduction lines have a negative price, no department and no expense prefix. This
            ' keeps them apart from the item-discount table, which needs a department, and from
            ' the expense list.
            vSQL = vSQL & "   , Sum(Qty) as SumQty"
            vSQL = vSQL & "   , Sum(Amt) as SumAmt"
            vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c " & _
                "    ON i.RefCheckNo = c.CheckNo "
            vSQL = vSQL & lsRemark
            vSQL = vSQL & "   AND Price < 0 "
            vSQL = vSQL & "   AND (RefKPType is NULL or RefKPType = '' ) "
            vSQL = vSQL & "   AND not ( ItemName like  " & QuotStr(_T("支出") & "%") & " )"
            vSQL = vSQL & " GROUP BY TypeNo, ItemName "
            vSQL = vSQL & " ORDER BY TypeNo, ItemName "
            loRs = goFC.Execute(vSQL)

            .FontSize = 10
            .FontBold = False

            lsFmtCode = "<1350#>550#>1000;"
            lsTypeNo3 = _T(" 扣抵項目#數量#金 額 ;")
            If loRs.EOF = False Then
                .AddTable(lsFmtCode, "", lsTypeNo3)
                moPrintForm.AddFGLine(lsTypeNo3)
            End If

            lcCntCardType = 0
            lcAmt = 0
            While loRs.EOF = False
                lsItemName = loRs("ItemName") & ""
                lnQty = ValFS(loRs("SumQty") & "")
                lcSumAmt = ValFS(loRs("SumAmt") & "")
                lcAmt = lcAmt + lcSumAmt

                lsMsg = ""
                lsMsg = lsMsg & lsItemName & "#"
                lsMsg = lsMsg & lnQty & "#"
                lsMsg = lsMsg & _
                        FormatFS(lcSumAmt, gAmtFmt) & "#"
                .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                moPrintForm.AddFGLine(lsMsg)

                loRs.MoveNext()
            End While

            ' The check-level deduction is printed negated and only when positive. Its caption
            ' comes from gvDeductAmtCap.
            If lcDeductAmt > 0 Then
                .CurrentY = .CurrentY + 100
                .FontSize = 10
                .FontBold = False
                lsMsg = "" & gvDeductAmtCap & ": " & _
                        FormatFS(lcDeductAmt * -1, gAmtFmt)
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)
            End If


            .FontSize = 11
            .FontBold = True
            .CurrentY = .CurrentY + 100

            ' Example: line deductions of -500, a check deduction of 200 and coupon value of 100
            ' give (-500 - 200) - 100 = -800.
            lcTotDeductAmt = (lcAmt - lcDeductAmt) - lcTotFreeAmt2

            lsMsg = _T("    扣抵合計: ") & _
                    FormatFS(lcTotDeductAmt, gAmtFmt)
            .Paragraph = lsMsg
            moPrintForm.AddFGLine(lsMsg)

            .CurrentY = .CurrentY + 100

            .FontSize = 10
            .FontBold = True

            '== 單品招待
            .Paragraph = ""
            ' The free-item value is always printed here, whether or not chkFreeAmt2 added it to
            ' the base earlier.
            lsMsg = _T("單品招待金額: ") & _
                        FormatFS(lvTblSys, gAmtFmt)
            .Paragraph = lsMsg
            moPrintForm.AddFGLine(lsMsg)

            '== 單品招待 ==
            If msDRPrintFreeAmtSum = "Y" Then
                vSQL = ""
                ' Free value per department. The inner join drops lines without a check, and an
                ' empty department is labelled with the fallback text. The computed percent is not
                ' printed in this table.
                vSQL = vSQL & "SELECT i.RefKPType as KPType, Sum(i.Qty) as SumQty, Sum(i.Price *     i.Qty) as SumAmt "
                vSQL = vSQL & " From ( OrderI i inner Join Ocheck c on i.RefCheckNo = c.CheckNo )" & _
                    "       Left Join MenuItem mi "
                vSQL = vSQL & "   ON i.TypeNo = mi.TypeNo and i.ItemName = mi.ItemName "
                vSQL = vSQL & lsRemark
                vSQL = vSQL & "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )" & _
                            "   AND i.Amt = 0 " & _
                            "    AND i.Price > 0 "
                vSQL = vSQL & " GROUP BY i.RefKPType"
                loRs = goFC.Execute(vSQL)

                .FontSize = 10
                .FontBold = False

                lsFmtCode = "<1550#>1050;"
                lsTypeNo3 = _T("部門別招待#金額;")
                If loRs.EOF = False Then
                    .AddTable(lsFmtCode, "", lsTypeNo3)
                    moPrintForm.AddFGLine(lsTypeNo3)
                End If


                lcAvgNetAmt = 0
                While loRs.EOF = False
                    lsTypeNo2 = loRs("KPtype") & ""
                    lnQty = ValFS(loRs("SumQty") & "")
                    lcSumAmt = ValFS(loRs("SumAmt") & "")

                    If lvItemTypeNo <= 0 Then
                        lcBonus3 = ""
                    Else
                        lcBonus3 = Int(lcSumAmt * 100 / lvItemTypeNo)
                    End If

                    If lsTypeNo2 = "" Then
                        lsTypeNo4 = _T("其他")
                    Else
                        If chkPrintItemCodeType.Checked = True Then
                            lsTypeNo4 = lsTypeNo2 & _T("部門")
                        Else
                            If GetCodeDscp("KPType", lsTypeNo2, lsTypeNo4) = False Then
                                lsTypeNo4 = lsTypeNo2 & _T("部門")
                            Else
                                lsTypeNo4 = lsTypeNo2 & "-" & lsTypeNo4
                            End If
                        End If
                    End If

                    lcAvgNetAmt = lcAvgNetAmt + lcSumAmt
                    lsMsg = lsTypeNo4 & "#"
                    lsMsg = lsMsg & _
                        FormatFS(lcSumAmt, gAmtFmt) & "#"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)


                    loRs.MoveNext()
                End While
            End If

            '== 產品試吃及下架金額 =========================================================================================================================
            If chkFreeList.Checked = True Then
                .FontSize = 9
                .FontBold = False

                vSQL = ""
                vSQL = vSQL & " SELECT i.itemname, i.remark, sum(Qty) as Qty "
                vSQL = vSQL & " FROM ORDERI i LEFT JOIN OCHECK c " & _
                    "      ON i.RefCheckno = c.Checkno "
                vSQL = vSQL & lsRemark
                ' With chkFreeList checked, every zero-charged positive-price line is listed by
                ' name and remark with its quantity, with no department split.
                vSQL = vSQL & "   AND ( i.Price > 0 AND i.Amt = 0 ) "
                vSQL = vSQL & " Group By  i.ItemName , i.Remark"
                vSQL = vSQL & " Order By i.ItemName , i.Remark"
                loRs = goFC.Execute(vSQL)

                If loRs.EOF = False Then

                    lsFmtCode = "<1500#>500#>1000;"
                    lsTypeNo3 = _T(" 品 項#數#備 註;")
                    .AddTable(lsFmtCode, "", lsTypeNo3)
                    moPrintForm.AddFGLine(lsTypeNo3)
                End If

                While loRs.EOF = False
                    lsMsg = ""
                    lsMsg = lsMsg & loRs("ItemName") & "#"
                    lsMsg = lsMsg & loRs("Qty") & "#"
                    lsMsg = lsMsg & loRs("Remark") & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)
                    loRs.MoveNext()
                End While

            End If

            ' With gvProdAPP set to "Y", two more sums are printed for lines with DELMARK 't' and
            ' lines with DELMARK 's'. Each line appears only when its sum is positive.
            If gvProdAPP = "Y" Then
                .DrawLine(.CurrentX, .CurrentY, .CurrentX + 3200, .CurrentY)
                .CurrentY = .CurrentY + 100
                vSQL = ""
                vSQL = vSQL & "SELECT Sum(i.Qty * i.Price) as SumAmt "
                vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c " & _
                    "    ON i.RefCheckNo = c.CheckNo "
                vSQL = vSQL & lsRemark
                vSQL = vSQL & "    AND i.DELMARK = 't' "
                loRs = goFC.Execute(vSQL)
                lcSumAmt = ValFS(loRs("SumAmt") & "")
                If lcSumAmt > 0 Then
                    lsMsg = _T("  試吃金額: ") & FormatFS(lcSumAmt, gAmtFmt) & vbCrLf
                    .Paragraph = lsMsg
                    moPrintForm.AddFGLine(lsMsg)
                End If

                vSQL = ""
                vSQL = vSQL & "SELECT Sum(i.Qty * i.Price) as SumAmt "
                vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c " & _
                    "    ON i.RefCheckNo = c.CheckNo "
                vSQL = vSQL & lsRemark
                vSQL = vSQL & "    AND i.DELMARK = 's' "
                loRs = goFC.Execute(vSQL)
                lcSumAmt = ValFS(loRs("SumAmt") & "")
                If lcSumAmt > 0 Then
                    lsMsg = _T("  下架金額: ") & FormatFS(lcSumAmt, gAmtFmt) & vbCrLf
                    .Paragraph = lsMsg
                    moPrintForm.AddFGLine(lsMsg)
                End If

            End If
            '====================================================================

            .FontSize = 11
            .FontBold = False

            lsTypeNo = ""
            Dim lvPrint(4) As Object
            ' The four headcount labels come from lblCustTotal codes 1 to 4, with fixed fallback
            ' captions. loRs is requeried only in this branch, and the Select Case below has no
            ' case for "N", so the stale loRs is never read.
            If gsInputCustCount <> "N" Then
                vSQL = "select Sum(CustTotal) as SumTotal"
                vSQL = vSQL & "  , Sum(CustCount01) as Sum1"
                vSQL = vSQL & "  , Sum(CustCount02) as Sum2"
                vSQL = vSQL & "  , Sum(CustCount03) as Sum3"
                vSQL = vSQL & "  , Sum(CustCount04) as Sum4"
                vSQL = vSQL & " From ocheck c"
                vSQL = vSQL & lsRemark
                loRs = goFC.Execute(vSQL)

                .CurrentY = .CurrentY + 50

                If GetCodeDscp("lblCustTotal", "1", lsTypeNo) = False Then
                    lvPrint(0) = _T("大人")
                Else
                    lvPrint(0) = lsTypeNo
                End If

                If GetCodeDscp("lblCustTotal", "2", lsTypeNo) = False Then
                    lvPrint(1) = _T("小孩")
                Else
                    lvPrint(1) = lsTypeNo
                End If

                If GetCodeDscp("lblCustTotal", "3", lsTypeNo) = False Then
                    lvPrint(2) = _T("男")
                Else
                    lvPrint(2) = lsTypeNo
                End If

                If GetCodeDscp("lblCustTotal", "4", lsTypeNo) = False Then
                    lvPrint(3) = _T("女")
                Else
                    lvPrint(3) = lsTypeNo
                End If
            End If

            ' The setting picks how many headcount columns to show: "2" shows two, "3" shows
            ' three, and "4" or "Y" show four. Each layout has a total customer column. Any other
            ' value prints no headcount table.
            Select Case gsInputCustCount
                '== 只有快炒
                Case "2"
                    lsFmtCode = "^900#^900#>800;"
                    lsMsg = lvPrint(0) & "#" & lvPrint(1) _
                                & _T("#客數")
                    .AddTable(lsFmtCode, "", lsMsg)
                    moPrintForm.AddFGLine(lsMsg)

                    lsMsg = loRs("Sum1") & "#" & _
                                loRs("Sum2") & "#" & _
                                loRs("SumTotal") & ""
                    .AddTable(lsFmtCode, "", lsMsg)
                    moPrintForm.AddFGLine(lsMsg)
                    .CurrentY = .CurrentY + 100

                    '== 只有團菜
                Case "3"
                    lsFmtCode = "^800#^800#^800#>800;"
                    lsMsg = lvPrint(0) & "#" & lvPrint(1) & "#" & lvPrint(2) _
                                & _T("#客數")
                    .AddTable(lsFmtCode, "", lsMsg)
                    moPrintForm.AddFGLine(lsMsg)

                    lsMsg = loRs("Sum1") & "#" & _
                                loRs("Sum2") & "#" & _
                                loRs("Sum3") & "#" & _
                                loRs("SumTotal") & ""
                    .AddTable(lsFmtCode, "", lsMsg)
                    moPrintForm.AddFGLine(lsMsg)
                    .CurrentY = .CurrentY + 100

                    '== 快炒和鍋物版本
                Case "4", "Y", "y"
                    lsFmtCode = "^600#^600#^600#^600#>800;"
                    lsMsg = lvPrint(0) & "#" & lvPrint(1) & "#" & lvPrint(2) & "#" & lvPrint(3) _
                                & _T("#客數")
                    .AddTable(lsFmtCode, "", lsMsg)
                    moPrintForm.AddFGLine(lsMsg)

                    lsMsg = loRs("Sum1") & "#" & _
                                loRs("Sum2") & "#" & _
                                loRs("Sum3") & "#" & _
                                loRs("Sum4") & "#" & _
                                loRs("SumTotal") & ""
                    .AddTable(lsFmtCode, "", lsMsg)
                    moPrintForm.AddFGLine(lsMsg)
                    .CurrentY = .CurrentY + 100
            End Select

            .FontSize = 11
            .FontBold = True
            .Paragraph = ""
            ' With mvShiftReportItemSum set to "Y", the item statistics come from
            ' ShiftReportItemSum using the same lsRemark. Otherwise msDRCountS1 decides whether
            ' the inline S1 query runs.
            If mvShiftReportItemSum = "Y" Then
                '== 重要單品項目統計
                '== 查印單項目
                ShiftReportItemSum(lvOPDate, lvShiftID, lsRemark)
            Else
                If msDRCountS1 = "Y" Then
                    '== 重要單品項目統計
                    vSQL = ""
                    vSQL = vSQL & "Select  i.TypeNo, i.ItemName, i.PriceCap, i.Price, Sum(Qty) as SumQty, Sum(Amt) as SumAmt"
                    vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c " & _
                        "    ON i.RefCheckNo = c.CheckNo "
                    vSQL = vSQL & lsRemark
                    vSQL = vSQL & "    AND i.Price >= 0 "
                    If mvShiftReportItemSum <> "Y" Then
                        ' Items count if their type is S1, ST or SN, or if their name ends in "!".
                        ' Names ending in "." are always left out, and lines without a RefCheckNo
                        ' are excluded.
                        vSQL = vSQL & "    AND ( i.itemtype in ('S1', 'ST', 'SN')"
                        vSQL = vSQL & "          OR RightFS(i.ItemName, 1) = '!' ) "
                        vSQL = vSQL & "    AND RightFS(i.ItemName, 1) <> '.' "
                    End If
                    vSQL = vSQL & "    AND i.refCheckNo <> '' "
                    vSQL = vSQL & "  Group By i.TypeNo, i.ItemName, i.PriceCap, i.Price "
                    vSQL = vSQL & "  Order By i.TypeNo, i.ItemName, i.PriceCap "
                    loRs = goFC.Execute(vSQL)

                    .FontBold = False
                    .FontSize = 10

                    lsFmtCode = "1700#>580#>550#>800;"
                    If mvShiftReportItemSum <> "Y" Then
                        lsTypeNo3 = _T("[S1/!]項目#單價#數量#金額;")
                    Else
                        lsTypeNo3 = _T("菜式項目#單價#數量#金額;")
                    End If

                    If loRs.EOF = False Then
                        lsMsg = _T("重要單品項目統計")
                        .Paragraph = lsMsg
                        moPrintForm.AddFGLine(lsMsg)
                        .AddTable(lsFmtCode, "", lsTypeNo3)
                        moPrintForm.AddFGLine(lsTypeNo3)
                    End If

                    Dim lvSumQty As Object = 0
                    Dim lvSumAmt As Object = 0

                    While Not loRs.EOF
                        lsItemName = loRs("ItemName") & ""
                        lsPriceCap = loRs("PriceCap") & ""
                        lvPrice = ValFS(loRs("Price") & "")
                        lnQty = ValFS(loRs("SumQty") & "")
                        lcSumAmt = ValFS(loRs("SumAmt") & "")
                        ' When a price caption exists, it is appended to the item name, so the
                        ' same item sold under two captions prints as two rows.
                        If lsPriceCap <> "" Then
                            lsItemName = lsItemName & "-" & lsPriceCap
                        End If
                        lsMsg = lsItemName & "#"
                        lsMsg = lsMsg & lvPrice & "#"
                        lsMsg = lsMsg & lnQty & "#"
                        lsMsg = lsMsg & lcSumAmt & ";"
                        .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                        moPrintForm.AddFGLine(lsMsg)
                        lvSumQty = lvSumQty + lnQty
                        lvSumAmt = lvSumAmt + lcSumAmt

                        loRs.MoveNext()
                    End While

                    If lvSumQty > 0 Then
                        lsMsg = "#"
                        lsMsg = lsMsg & _T("合計") & "#"
                        lsMsg = lsMsg & lvSumQty & "#"
                        lsMsg = lsMsg & lvSumAmt & ";"
                        .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                        moPrintForm.AddFGLine(lsMsg)
                    End If

                End If
            End If

            ' With msDRInvoiceSum set to "Y", the per-POS invoice block is skipped entirely.
            If msDRInvoiceSum = "Y" Then
            Else

                '== 依POS統一發票起迄號碼
                vSQL = "SELECT i.POSID, Count(InvNo) as CountInv "
                vSQL = vSQL & " , Min(InvNo) as MinNO"
                vSQL = vSQL & " , Max(InvNo) as MaxNo"
                vSQL = vSQL & " , Sum(InvAmt) as SumInvAmt"
                vSQL = vSQL & " From INVOICE i   Left Join OCHECK c " & _
                    "   ON i.CheckNO = c.CheckNo "
                vSQL = vSQL & lsRemark
                vSQL = vSQL & " GROUP BY i.POSID "
                loRs = goFC.Execute(vSQL)

                While loRs.EOF = False
                    .Paragraph = ""
                    .FontBold = False
                    lsPOSID = loRs("POSID") & ""
                    lcCntInv = ValFS(loRs("CountInv") & "")
                    lsMsg = lsPOSID & _T("_發票起迄號碼: ")
                    .Paragraph = lsMsg
                    moPrintForm.AddFGLine(lsMsg)

                    ' lvCheckOPDate and lvCheckShiftID are reused to hold the min and max invoice
                    ' numbers without their two-character prefix. If max - min + 1 equals the
                    ' invoice count, the single range "min-max" stands. Example: 12345678 to
                    ' 12345700 with a count of 23 needs no walk.
                    lvCheckOPDate = Mid(loRs("MinNo") & "", 3)
                    lvCheckShiftID = Mid(loRs("MaxNo") & "", 3)
                    lsInvNo = "  " & loRs("MinNo") & "-" & Mid(loRs("MaxNo"), 3)

                    lcCntInv1 = ValFS(lvCheckShiftID) - ValFS(lvCheckOPDate) + 1
                    lvCheckNoMin = ""
                    lvCheckNo = ""
                    ' When the count does not match, each invoice is walked in order and a new
                    ' range starts wherever consecutive numbers differ by anything other than 1.
                    ' Example: 101, 102, 105 prints as 101-102 and 105-105.
                    If lcCntInv1 <> lcCntInv Then
                        vSQL = "Select i.InvNo "
                        vSQL = vSQL & " From INVOICE i   Left Join OCHECK c " & _
                            "   ON i.CheckNO = c.CheckNo "
                        vSQL = vSQL & lsRemark
                        vSQL = vSQL & "   AND i.POSID = " & QuotStr(lsPOSID)

                        vSQL = vSQL & " Order By i.InvNo "
                        loRs1 = goFC.Execute(vSQL)

                        While loRs1.EOF = False
                            lvCheckNo = loRs1("InvNo") & ""
                            If lvCheckNoMin = "" Then
                                lsInvNo = "  " & lvCheckNo & "-"
                                lvCheckNoMin = lvCheckNo
                            Else
                                If ValFS(Mid(lvCheckNo, 3)) - ValFS(Mid(lvCheckNoMin, 3)) <> 1 Then
                                    lsInvNo = lsInvNo & Mid(lvCheckNoMin, 3) & vbCrLf
                                    lsInvNo = lsInvNo & "  " & lvCheckNo & "-"
                                Else
                                    ' Mid from the eighth character takes the last three digits of
                                    ' a ten-character number. At 250, 500, 750 and 000, a range is
                                    ' split even when the numbers are contiguous, so a run from
                                    ' ...248 to ...252 prints as ...248-...249 and ...250-...252.
                                    Select Case Mid(lvCheckNo, 8)
                                        Case "250", "500", "750", "000"
                                            lsInvNo = lsInvNo & Mid(lvCheckNoMin, 3) & vbCrLf
                                            lsInvNo = lsInvNo & "  " & lvCheckNo & "-"
                                        Case Else
                                    End Select
                                End If
                            End If
                            lvCheckNoMin = lvCheckNo
                            loRs1.MoveNext()
                        End While
                        ' Closes the last open range with the final invoice number. Without this,
                        ' the range text would end on a bare dash.
                        lsInvNo = lsInvNo & Mid(lvCheckNo, 3)
                    End If

                    '== 重號
                    vSQL = "SELECT i.InvNo , count(i.InvNo) as CountInv "
                    ' Any invoice number recorded more than once for this POS is appended to the
                    ' range text with its count.
                    vSQL = vSQL & " From INVOICE i   Left Join OCHECK c " & _
                        "   ON i.CheckNO = c.CheckNo "
                    vSQL = vSQL & lsRemark
                    vSQL = vSQL & "   AND i.POSID = " & QuotStr(lsPOSID)
                    vSQL = vSQL & " GROUP by i.InvNo "
                    vSQL = vSQL & " Having Count(i.InvNo) > 1 "
                    loRs1 = goFC.Execute(vSQL)
                    While loRs1.EOF = False
                        lsInvNo = lsInvNo & vbCrLf & _
                                    _T(" << 重號:") & loRs1("InvNo") & " X" & loRs1("CountInv") & " >>"
                        loRs1.MoveNext()
                    End While

                    lsMsg = lsInvNo
                    .Paragraph = lsMsg
                    moPrintForm.AddFGLine(lsMsg)

                    ' This count comes from the outer grouped row, so it includes voided invoices.
                    lsMsg = _T("合計張數: ") & loRs("CountInv") & _T("張(含作廢)")
                    .Paragraph = lsMsg
                    moPrintForm.AddFGLine(lsMsg)

                    '== 抓總金額
                    lcTotAmt = ValFS(loRs("SumInvAmt") & "")
                    ' Voided invoices (non-empty DelMark) are summed separately, and the printed
                    ' total is all invoice amounts minus that sum.
                    vSQL = "SELECT Sum(i.InvAmt) as SumInvAmt "
                    vSQL = vSQL & " From INVOICE i   Left Join OCHECK c " & _
                        "   ON i.CheckNO = c.CheckNo "
                    vSQL = vSQL & lsRemark
                    vSQL = vSQL & "   AND i.POSID = " & QuotStr(lsPOSID)
                    vSQL = vSQL & "   AND i.DelMark <> '' "
                    loRs1 = goFC.Execute(vSQL)
                    lcVoidAmt = 0
                    If loRs1.EOF = False Then
                        lcVoidAmt = ValFS(loRs1("SumInvAmt") & "")
                    End If
                    lsMsg = _T("總計金額: ") & _
                            FormatFS(lcTotAmt - lcVoidAmt, gAmtFmt)
                    .Paragraph = lsMsg
                    moPrintForm.AddFGLine(lsMsg)

                    .CurrentY = .CurrentY + 50

                    vSQL = "SELECT i.* "
                    vSQL = vSQL & " From INVOICE i   Left Join OCHECK c " & _
                        "   ON i.CheckNO = c.CheckNo "
                    vSQL = vSQL & lsRemark
                    vSQL = vSQL & "   AND i.POSID = " & QuotStr(lsPOSID)
                    vSQL = vSQL & "   AND i.DelMark <> '' "
                    ' The first void list takes voided invoices dated on their check's date whose
                    ' BNo is not '00' or is NULL. The count and amount line prints even when
                    ' nothing is found.
                    vSQL = vSQL & "   AND i.InvDate = c.CheckDate "
                    vSQL = vSQL & "   AND (i.BNo <> '00' or i.BNo is null) "
                    loRs1 = goFC.Execute(vSQL)
                    lcQty = 0
                    lcInvAmt = 0
                    lcInvSum = 0
                    While loRs1.EOF = False
                        lcInvAmt = ValFS(loRs1("invamt") & "")
                        lsMsg = _T("作廢: ") & loRs1("InvNo") & " (" & lcInvAmt & ")"
                        .Paragraph = lsMsg
                        moPrintForm.AddFGLine(lsMsg)
                        lcQty = lcQty + 1
                        lcInvSum = lcInvSum + lcInvAmt
                        loRs1.MoveNext()
                    End While

                    lsMsg = _T("作廢張數: ") & lcQty
                    If lcQty > 0 Then
                        lsMsg = lsMsg & _T(" 金額:") & lcInvSum
                    End If
                    .Paragraph = lsMsg
                    moPrintForm.AddFGLine(lsMsg)

                    '== Part 2
                    vSQL = "SELECT i.* "
                    vSQL = vSQL & " From INVOICE i   Left Join OCHECK c " & _
                        "   ON i.CheckNO = c.CheckNo "
                    vSQL = vSQL & lsRemark
                    vSQL = vSQL & "   AND i.POSID = " & QuotStr(lsPOSID)
                    ' Voided invoices with BNo '00' are listed separately. The first one draws a
                    ' separator, and a closing line with count and sum is added only when at least
                    ' one was found.
                    vSQL = vSQL & "   AND i.DelMark <> '' AND i.BNo = '00' "
                    loRs1 = goFC.Execute(vSQL)
                    lcQty = 0
                    lcInvAmt = 0
                    lcInvSum = 0
                    While loRs1.EOF = False

                        If lcQty = 0 Then
                            .DrawLine(.CurrentX, .CurrentY, .CurrentX + 3200, .CurrentY)
                            moPrintForm.AddFGLine("")
                        End If

                        lcInvAmt = ValFS(loRs1("invamt") & "")
                        lsMsg = _T("作廢: ") & loRs1("InvNo") & " (" & lcInvAmt & ")"
                        .Paragraph = lsMsg
                        moPrintForm.AddFGLine(lsMsg)
                        lcQty = lcQty + 1
                        lcInvSum = lcInvSum + lcInvAmt
                        loRs1.MoveNext()
                    End While

                    If lcQty > 0 Then
                        lsMsg = _T("補註作廢: ") & lcQty
                        lsMsg = lsMsg & _T(" 合計:") & lcInvSum

                        .Paragraph = lsMsg
                        moPrintForm.AddFGLine(lsMsg)
                        .DrawLine(.CurrentX, .CurrentY, .CurrentX + 3200, .CurrentY)
                        moPrintForm.AddFGLine("")
                    End If

                    ' Moves to the next POS only after all of its subqueries, which use loRs1,
                    ' have finished.
                    loRs.MoveNext()
                End While
            End If


            '****************************************************************************
            vSQL = "Select i.CardType, Count(InvNo) as SumQty, sum(InvAmt) as SumAmt "
            vSQL = vSQL & " FROM INVOICE i   Left Join OCHECK c " & _
                "   ON i.CheckNO = c.CheckNo "
            vSQL = vSQL & lsRemark
            ' Groups invoices by card type, leaving out DelMark 'X' and blank card types. Each
            ' group's amount is then reduced by the adjustment and IA amounts found below.
            vSQL = vSQL & "   AND i.DelMark <> 'X' "
            vSQL = vSQL & "   AND i.CardType <> '' "
            vSQL = vSQL & " GROUP BY i.CardType "
            loRs = goFC.Execute(vSQL)

            .FontBold = False
            .FontSize = 10

            lsFmtCode = "^1000#>700#>1100;"
            lsTypeNo3 = _T("卡別#筆數#金額;")
            ' With no card rows and gvInputCardType set to "Y", only a blank line is emitted. With
            ' gvInputCardType off, nothing is emitted.
            If loRs.EOF = True Then
                If gvInputCardType = "Y" Then
                    .Paragraph = ""
                    moPrintForm.AddFGLine("")
                End If
            Else
                .AddTable(lsFmtCode, "", lsTypeNo3)
                moPrintForm.AddFGLine(lsTypeNo3)

                While loRs.EOF = False
                    lsTranCode = ""
                    lsTaxCode = loRs("cardtype") & ""
                    lnQty = ValFS(loRs("SumQty") & "")
                    lcSumAmt = ValFS(loRs("SumAmt") & "")

                    ' This finds invoices of this card type on checks with PayType 'X' and a
                    ' nonzero PayAmt1 whose invoice amount equals the check amount. The part of
                    ' each invoice not covered by PayAmt1 goes into lcAdjustAmt. It filters by
                    ' invoice date and shift directly, not through lsRemark.
                    vSQL = "select i.InvNo, i.InvAmt, i.CheckNo" & _
                                " , o.PayType, (i.invamt - o.payamt1) as AdjustAmt "
                    vSQL = vSQL & " from invoice i Left Join OCHECK o" & _
                            "   on i.CheckNo = o.CheckNo"
                    vSQL = vSQL & " Where i.INVDate = " & goFC.QuotDate(lvOPDate)
                    vSQL = vSQL & "   and i.DelMark <> 'X'"
                    vSQL = vSQL & "   and i.CardType = " & QuotStr(lsTaxCode)
                    vSQL = vSQL & "   and o.BillTime <> '' "
                    vSQL = vSQL & "   and o.ShiftID = " & QuotStr(lvShiftID)
                    vSQL = vSQL & "   and o.paytype = 'X' "
                    vSQL = vSQL & "   and o.PayAmt1 <> 0 "
                    vSQL = vSQL & "   and i.invamt = o.checkamt "
                    vSQL = vSQL & "   and i.invamt > 0 "
                    If mvShiftReportByPOSID = "Y" Then
                        vSQL = vSQL & "   and o.POSID = " & QuotStr(gPOSID)
                    End If
                    loRs1 = goFC.Execute(vSQL)

                    lcAdjustAmt = 0
                    While loRs1.EOF = False
                        lcAdjustAmt = lcAdjustAmt + ValFS(loRs1("AdjustAmt") & "")
                        ' Each adjusted check is added to lsTranCode, an AND list of exclusions,
                        ' so its IA lines are not subtracted a second time.
                        lsTranCode = lsTranCode & " and orderi.Refcheckno <> " & QuotStr(loRs1("CheckNo") & "")
                        loRs1.MoveNext()
                    End While

                    '=== 補註作廢
                    vSQL = "select c.checkno"
                    ' Checks that carry more than one non-'X' invoice are excluded from the IA sum
                    ' as well, because one IA line cannot be matched to a single invoice's card
                    ' type.
                    vSQL = vSQL & " FROM INVOICE i   Left Join OCHECK c " & _
                        "   ON i.CheckNO = c.CheckNo "
                    vSQL = vSQL & lsRemark
                    vSQL = vSQL & " and i.DelMark <> 'X' "
                    vSQL = vSQL & " Group By c.CheckNo"
                    vSQL = vSQL & " Having Count(c.CheckNo) > 1"
                    loRs1 = goFC.Execute(vSQL)
                    While loRs1.EOF = False
                        lsTranCode = lsTranCode & " and orderi.Refcheckno <> " & QuotStr(loRs1("CheckNo") & "")
                        loRs1.MoveNext()
                    End While


                    ' IA lines for the date and shift (and this POS when reported by POS), minus the
                    ' excluded checks. Each one is checked against its check's invoice below.
                    vSQL = "select amt, refcheckno from orderi "
                    vSQL = vSQL & "  left join ocheck"
                    vSQL = vSQL & "    on orderi.refcheckno = ocheck.checkno"
                    vSQL = vSQL & " where orderi.orderdate = " & goFC.QuotDate(lvOPDate)
                    vSQL = vSQL & " and orderi.itemtype = 'IA'"
                    vSQL = vSQL & " and ocheck.shiftid = " & QuotStr(lvShiftID)
                    If mvShiftReportByPOSID = "Y" Then
                        vSQL = vSQL & " and ocheck.POSID = " & QuotStr(gPOSID)
                    End If
                    If lsTranCode <> "" Then
                        vSQL = vSQL & lsTranCode
                    End If

                    loRs1 = goFC.Execute(vSQL)
                    lcIAAmt = 0
                    While loRs1.EOF = False

                        ' An IA line counts only if its check has an invoice that is not 'X' and
                        ' not zero and has this card type. Any failed test skips to NextIA.
                        vSQL = "Select * from invoice where checkno = " & QuotStr(loRs1("RefCheckNo") & "")
                        vSQL = vSQL & " and DelMark <> 'X' "
                        loRs2 = goFC.Execute(vSQL)

                        If loRs2.EOF = True Then
                            GoTo NextIA
                        End If

                        If ValFS(loRs2("invamt") & "") = 0 Then
                            GoTo NextIA
                        End If

                        If loRs2("cardtype") & "" <> lsTaxCode Then
                            GoTo NextIA
                        End If

                        If loRs2("DelMark") & "" = "X" Then
                            GoTo NextIA
                        End If

                        ' IA amounts are stored negative and negated here, so lcIAAmt grows as a
                        ' positive total.
                        lcIAAmt = (ValFS(loRs1("Amt") & "") * -1) + lcIAAmt
NextIA:
                        loRs1.MoveNext()
                    End While

                    ' The printed card amount is the sum minus the adjustment minus the IA total.
                    ' Example: 20000 - 1500 - 300 gives 18200.
                    lsMsg = lsTaxCode & "#"
                    lsMsg = lsMsg & lnQty & "#"
                    '=== 信用卡計算借支
                    lsMsg = lsMsg & _
                            FormatFS(lcSumAmt - lcAdjustAmt - lcIAAmt, "#,##0") & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)

                    loRs.MoveNext()
                End While

                vSQL = "Select Count(i.InvNo) as SumQty, sum(i.InvAmt) as SumAmt "
                vSQL = vSQL & " FROM INVOICE i   Left Join OCHECK c " & _
                    "   ON i.CheckNO = c.CheckNo "
                vSQL = vSQL & lsRemark
                vSQL = vSQL & "   AND i.DelMark <> 'X' "
                vSQL = vSQL & "   AND i.CardType = '' "
                ' Invoices with no card type but a remark that names the card payment or starts
                ' with "C/N:" are gathered into one N/A row. The row is added only when any exist.
                vSQL = vSQL & "   AND ( i.Remark = " & QuotStr(_T("信用卡")) & " or substring(i.Remark, 1, 4) = 'C/N:' ) "
                loRs1 = goFC.Execute(vSQL)
                If loRs1.EOF = False Then
                    lsTaxCode = "N/A"
                    lnQty = ValFS(loRs1("SumQty") & "")
                    lcSumAmt = ValFS(loRs1("SumAmt") & "")
                    If lnQty > 0 Then
                        lsMsg = lsTaxCode & "#"
                        lsMsg = lsMsg & lnQty & "#"
                        lsMsg = lsMsg & FormatFS(lcSumAmt, "#,##0") & ";"
                        .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                        moPrintForm.AddFGLine(lsMsg)
                    End If
                End If

            End If

            If msDRPrintTblType = "Y" Then
                .Paragraph = ""
                lsFmtCode = "<800#>1000#^850#>750;"
                lsTypeNo3 = _T("桌別#營收額#客.單數#客單價;")

                .FontSize = 9
                .FontBold = False
                .AddTable(lsFmtCode, "", lsTypeNo3)
                moPrintForm.AddFGLine(lsTypeNo3)

                .FontSize = 10
                vSQL = ""
                ' Lists every table type in TblInfo with its seat total, whether or not it had
                ' sales, and asks CalcTblSales for each type's figures.
                vSQL = vSQL & "SELECT ti.TblType, Sum(ti.TblSeat) as SumSeat "
                vSQL = vSQL & " From TblInfo ti "
                vSQL = vSQL & " Group By ti.TblType  "
                vSQL = vSQL & " Order By ti.TblType  "

                loRs = goFC.Execute(vSQL)

                lvShiftID = pvShiftID
                While loRs.EOF = False
                    lvTblType = loRs("TblType") & ""

                    ' lvSeatNo is cleared before each call so that a type without seats does not
                    ' keep the previous type's count.
                    lvSeatNo = 0
                    If mvShiftReportByPOSID = "Y" Then
                        CalcTblSales(lvOPDate, lvShiftID, lvTblType, lcCheckAmt, lcTaxAmt, _
                                lcFreeAmt, lcNetAmt, lcTipAmt, lcDeductAmt, lcBonus12, _
                                lcCheckCntCust, lvSeatNo, lcServiceAmt, lsPOSID)
                    Else
                        CalcTblSales(lvOPDate, lvShiftID, lvTblType, lcCheckAmt, lcTaxAmt, _
                                lcFreeAmt, lcNetAmt, lcTipAmt, lcDeductAmt, lcBonus12, _
                                lcCheckCntCust, lvSeatNo, lcServiceAmt, "")
                    End If

                    ' The per-table average divides lcBonus12 by the customer count when one
                    ' exists, otherwise by the seat count. With neither, the average column is
                    ' left empty.
                    If lcCheckCntCust > 0 Then
                        lvAvgAmt = lcBonus12 / lcCheckCntCust
                        lsMsg = lvTblType & "#" & _
                            FormatFS(lcBonus12, gAmtFmt) & "#" & _
                            lcCheckCntCust & "#" & _
                            FormatFS(lvAvgAmt, gAmtFmt) & ";"
                    Else
                        If lvSeatNo > 0 Then
                            lvAvgAmt = lcBonus12 / lvSeatNo
                        Else
                            lvAvgAmt = ""
                        End If
                        lsMsg = lvTblType & "#" & _
                            FormatFS(lcBonus12, gAmtFmt) & "#" & _
                            lvSeatNo & "#" & _
                            FormatFS(lvAvgAmt, gAmtFmt) & ";"

                    End If
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)
                    loRs.MoveNext()
                End While
            End If
            '****************************************************************************

            If msDRPrintCashCount = "Y" Then
                ' With msDRPrintCashCount set to "Y", a cash-count table is printed.
                .CurrentY = .CurrentY + 200
                lsMsg = _T("點鈔表")
                .Paragraph = lsMsg
                moPrintForm.AddFGLine(lsMsg)

                lsFmtCode = ">1300#^900#>1200;"
                lsTypeNo3 = _T("面 額#數 量#金 額;")
                ' With no count string, a blank grid of nine denominations and a two-column total
                ' row is printed. Otherwise pvCashCountStr supplies the whole table body under the
                ' same header.
                If pvCashCountStr = "" Then
                    .AddTable(lsFmtCode, "", lsTypeNo3)
                    moPrintForm.AddFGLine(lsTypeNo3)

                    lsMsg = "2000" & "#" & "#" & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)
                    lsMsg = "1000" & "#" & "#" & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)

                    lsMsg = "500" & "#" & "#" & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)

                    lsMsg = "200" & "#" & "#" & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)

                    lsMsg = "100" & "#" & "#" & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)

                    lsMsg = "50" & "#" & "#" & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)

                    lsMsg = "10" & "#" & "#" & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)

                    lsMsg = "5" & "#" & "#" & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)

                    lsMsg = "1" & "#" & "#" & ";"
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)

                    lsFmtCode = ">1300#>2100;"

                    lsMsg = _T("總金額#;")
                    .AddTable(lsFmtCode, lsTypeNo3, lsMsg, "", "", True)
                    moPrintForm.AddFGLine(lsMsg)
                Else
                    .AddTable(lsFmtCode, lsTypeNo3, pvCashCountStr)
                    moPrintForm.AddFGLine(pvCashCountStr)
                End If
                .CurrentY = .CurrentY + 200

            End If
        End With

' The normal exit and the error path both end here. On Error Resume Next stops a second error from
' re-entering the handler.
Exit_Sub:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ' ErrorProc receives the routine name. Control then returns to Exit_Sub, so the report is
        ' not resumed after a failure.
        ErrorProc("ShiftSummary")
        GoTo Exit_Sub
        Resume Next
    End Sub

End Class
