' Builds the end-of-day sales summary for one business date on a 58mm layout, querying the OCHECK,
' ORDERH and ORDERI tables through goFC. Each printed section goes to moPrintForm.vsp, and each
' line is also passed to moPrintForm.AddFGLine. Alongside the printout it fills the muDaySum
' fields, refills the fgSlip grid with rows tagged "C" or "D", and appends header, net-sales,
' customer, prepaid and expense lines to mvAR01SendBuf. The sections run top to bottom in a fixed
' order because later totals reuse earlier ones: department sales feed gross revenue, gross
' revenue feeds net sales, and net sales plus the deduction, prepaid and expense totals are
' reconciled against the summed check amounts. Form check boxes and string settings compared with
' "Y" switch optional sections on or off.
Option Compare Text
Imports ADODB
Imports AutoBak.bmBase
Imports AutoBak.bmADODB
Imports AutoBak.bmFAPI
Imports C1.C1Excel
Imports System.Drawing.Printing
Imports System.Type
Imports C1.Win.C1FlexGrid
Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only pvOPDate filters data: every query quotes it through goFC.QuotDate, while pvStoreID is
    ''' only printed in the header and stored in muDaySum.StoreID. Option Compare Text makes every
    ''' string =, &lt;&gt; and Like in this method case-insensitive, so a setting of "y" matches "Y"
    ''' and an ItemType of "ia" matches "IA". Any runtime error jumps to DefaultErrorHandler, and
    ''' nothing already added to muDaySum, fgSlip or the print document is undone there.
    ''' </summary>
    Private Sub DailySum58mm(ByVal pvOPDate As String, ByVal pvStoreID As String)
        On Error GoTo DefaultErrorHandler
        Dim rs1 As FitsRS
        Dim rs As FitsRS
        Dim lvErrMsg As String = ""
        Dim lvRemark As String = ""
        Dim SumAmt As Decimal = 0
        Dim lvSumCheckAmt2 As Decimal
        Dim lvSumCustTotal As Integer
        Dim CheckNo As Object
        Dim lvSumOrderAmt10, lvSumDeductAmt, lvAmount, lvSumDiscount As Decimal
        Dim OrderAmt1, RcptAmt, ItemName, OrderAmt3, SalesReportDate As Object
        Dim lvMainPayType1, lvMainPayType2, lvMainPayType3, lvMainPayType4 As String
        Dim lvSumCheckAmt As Decimal
        Dim POSID As Object
        Dim lvSumSvc As Decimal
        Dim ShiftID, ShiftName As Object
        Dim lvSumCashAmt, lvSumPayAmt1, lvSumPayAmt2, lvSumPayAmt3, lvSumPayAmt4, lvSumTax As Decimal
        Dim lvTotalIAmt As Object
        Dim SumOrderAmt2 As Object
        Dim lvSumAvgAmt As Decimal
        Dim lvCheckCnt, AvgCountOrder1 As Integer
        Dim SumPayAmtAdj, lvNetSales As Object
        Dim lvHS_TXNDetail As String
        Dim lvCheckSA, ItemFreeAmt As Object
        Dim KPTYPE As String
        Dim SumRcptAmtAdj As Object
        Dim KPTPDSCP As String
        Dim Line1 As Object
        Dim CountTbl As Object
        Dim SumDinnerCK, SumDinnerC_K_NI As Decimal
        Dim CheckPayAmt3 As Object
        Dim SumDinnerC_K As Decimal
        ' OrderI1Amt3, SumOrderAmt1, Qty and the other Object-typed accumulators make their
        ' arithmetic and comparisons late-bound on whatever ValFS returns. PayAmtAR can also hold
        ' an empty string when there is no base to divide by.
        Dim Qty, TakeOutAmt2, SumOrderAmt1, SumOrderCust1, BackOrderAmt, AdjustAmt, OrderI1Amt3 As Object
        Dim lvSumCashOut As Decimal
        Dim lvPrePayAmt As Object
        Dim SumOrderAmt3 As Decimal
        Dim OrderAmt4, lvSumDOAmt, PayAmtAR, Line4, DeptAmt, OrderAmtDicsp, lvCustAmt, ItemType, Remark, B2CCheckNo, SNo, AvgCountOrder As Object

        SalesReportDate = pvOPDate
        muDaySum.OPDate = SalesReportDate
        muDaySum.StoreID = pvStoreID
        ' The send buffer is cleared before the three header lines are appended, so each call
        ' starts a fresh buffer. Later sections append only selected total lines.
        mvAR01SendBuf = ""
        '店代號
        OrderAmt3 = _T("  店代號: ") & pvStoreID
        mvAR01SendBuf = mvAR01SendBuf & OrderAmt3 & vbCrLf
        '營業日期
        OrderAmt3 = _T("營業日期: ") & pvOPDate
        mvAR01SendBuf = mvAR01SendBuf & OrderAmt3 & vbCrLf
        '上傳時間
        OrderAmt3 = _T("上傳時間: ") & FormatFS(Now, "YYYY-MM-DD HH:mm")
        mvAR01SendBuf = mvAR01SendBuf & OrderAmt3 & vbCrLf

        lvMainPayType1 = "" : lvMainPayType2 = "" : lvMainPayType3 = "" : lvMainPayType4 = ""
        ' getMainPayType is given four emptied variables. Whatever they hold after the call
        ' decides two optional lines: the charge-account remark under net sales, when the second
        ' matches the 簽帳 label, and the per-POS credit card line, when the first matches the 信用卡
        ' label.
        getMainPayType(lvMainPayType1, lvMainPayType2, lvMainPayType3, lvMainPayType4)

        vSQL = ""
        vSQL &= "SELECT "
        vSQL &= "     Sum(CustTotal) as CheckCustTotal"
        vSQL &= "   , Sum(OrderAmt) as CheckOrderAmt"
        vSQL &= "   , Sum(Service) as ServiceAmt"
        vSQL &= "   , Sum(Discount) as DiscountAmt"
        vSQL &= "   , Sum(DeductAmt) as DeductAmt"
        vSQL &= "   , Sum(CashAmt) as SumCashAmt "
        vSQL &= "   , Sum(PayAmt1) as SumPayAmt1 "
        vSQL &= "   , Sum(PayAmt2) as SumPayAmt2 "
        vSQL &= "   , Sum(PayAmt3) as SumPayAmt3 "
        vSQL &= "   , Sum(PayAmt4) as SumPayAmt4 "
        vSQL &= "   , Sum(Tax) as TaxAmt"
        vSQL &= "   , Sum(CheckAmt) as CheckAmt"
        vSQL &= " From OCHECK"
        ' Only checks with a bill time count. Because the SELECT holds only aggregates and no
        ' GROUP BY, a day with no billed checks still yields one row whose sums are null.
        ' Appending "" before ValFS passes such a null on as an empty string.
        vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)

        vSQL &= "   AND BillTime <> '' "
        rs = goFC.Execute(vSQL)

        If rs.EOF Then
            lvErrMsg = _T("沒有當日交易資料")
            DisplblMsg(lblMsg, lvErrMsg)
            GoTo ExitSub
        Else
            ' Each day total is read once here and reused below. lvSumCheckAmt2, copied to
            ' lvSumCheckAmt, is the figure the closing reconciliation compares against.
            lvSumCustTotal = ValFS(rs.Value("CheckCustTotal") & "")
            lvSumOrderAmt10 = ValFS(rs.Value("CheckOrderAmt") & "")
            lvSumSvc = ValFS(rs.Value("ServiceAmt") & "")
            lvSumDiscount = ValFS(rs.Value("DiscountAmt") & "")
            lvSumTax = ValFS(rs.Value("TaxAmt") & "")
            lvSumCheckAmt2 = ValFS(rs.Value("CheckAmt") & "")
            lvSumDeductAmt = ValFS(rs.Value("DeductAmt") & "")
            lvSumCashAmt = ValFS(rs.Value("sumCashAmt") & "")
            lvSumPayAmt1 = ValFS(rs.Value("sumPayAmt1") & "")
            lvSumPayAmt2 = ValFS(rs.Value("SumPayAmt2") & "")
            lvSumPayAmt3 = ValFS(rs.Value("SumPayAmt3") & "")
            lvSumPayAmt4 = ValFS(rs.Value("SumPayAmt4") & "")

            muDaySum.CustTotal = lvSumCustTotal
            ' Setting fgSlip back to its fixed rows empties the slip grid before any AddItem, so a
            ' rerun does not stack rows from an earlier run.
            fgSlip.Rows = fgSlip.FixedRows

            muDaySum.CheckAmt = lvSumCheckAmt2
            muDaySum.CashAmt = lvSumCashAmt
            muDaySum.PayAmt1 = lvSumPayAmt1
            muDaySum.PayAmt2 = lvSumPayAmt2
            muDaySum.PayAmt3 = lvSumPayAmt3
            muDaySum.PayAmt4 = lvSumPayAmt4
            ' Everything not paid in cash is lumped together. Checks totalling 10,000 with 6,000
            ' in cash give PayAmtOther 4,000, however the four pay-type columns split it.
            muDaySum.PayAmtOther = lvSumCheckAmt2 - lvSumCashAmt

            lvSumCheckAmt = lvSumCheckAmt2
            lvAmount = 0

            '調整金額
            vSQL = ""
            ' Finds checks whose OrderAmt differs from the sum of their orders. Every ORDERH row
            ' of one check joins the same OCHECK row, so Avg(ocheck.orderamt) is that check's
            ' single amount even when it has several orders. A check of 500 with orders of 300 and
            ' 180 gives DiffOrderAmt 20. lvAmount sums these differences, positive or negative.
            vSQL = vSQL & "select orderh.checkno"
            vSQL = vSQL & "  , Sum(orderh.orderamt) as SumOrderAmt"
            vSQL = vSQL & "  , Avg(ocheck.orderamt) as SumCheckOrder"
            vSQL = vSQL & "  ,  (Avg(ocheck.orderamt) - Sum(orderh.orderamt)) as DiffOrderAmt "
            vSQL = vSQL & "  from orderh left join ocheck"
            vSQL = vSQL & "    on orderh.checkno = ocheck.checkno"
            vSQL = vSQL & "  Where ORDERH.OPDate = " & goFC.QuotDate(SalesReportDate)
            vSQL = vSQL & "    AND ORDERH.BillTime <> '' "
            vSQL = vSQL & "  group by orderh.checkno"
            vSQL = vSQL & "  having (Avg(ocheck.orderamt) - Sum(orderh.orderamt)) <> 0"
            rs = goFC.Execute(vSQL)
            Do While Not rs.EOF
                lvAmount = lvAmount + ValFS(rs.Value("DiffOrderAmt") & "")
                rs.MoveNext()
            Loop

            With moPrintForm.vsp
                .FontSize = 10
                .FontBold = False
                OrderI1Amt3 = 0
                .CurrentY = .CurrentY + 100  '空三行

                '免費招待(商品項目檔)
                vSQL = ""
                ' OrderI1Amt3 becomes the department sales base: the charged amounts of
                ' non-negative-price, non-NI items on the day's billed checks. The explicit IS
                ' NULL tests keep rows whose RefKPType or ItemType is null, because a plain <>
                ' 'NI' comparison is unknown for null and would drop them.
                vSQL &= "SELECT Sum(i.Amt) as SumAmt "
                vSQL &= "  FROM ORDERI i Left Join Ocheck c "
                vSQL &= "    on i.RefCheckNo = c.CheckNo"
                vSQL = vSQL & " Where c.OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL &= "   AND c.BillTime <> '' "
                vSQL &= "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )"
                vSQL &= "   AND (i.itemtype is NULL or i.ItemType <> 'NI' ) "
                vSQL &= "   AND i.Price >= 0 "
                rs = goFC.Execute(vSQL)
                If Not rs.EOF Then
                    SumAmt = ValFS(rs.Value("SumAmt") & "")
                    OrderI1Amt3 = SumAmt
                End If

                '免費招待(數字)
                vSQL = ""
                ' Free items are rows charged at Amt 0 although their Price is positive, and their
                ' value is Qty * Price, so two items priced 80 count as 160. Unlike the query
                ' above, ItemType has no IS NULL test here, so rows with a null ItemType are not
                ' counted.
                vSQL &= "SELECT Sum(Qty * Price) as SumAmt "
                vSQL &= "  FROM ORDERI i Left Join Ocheck c "
                vSQL &= "    on i.RefCheckNo = c.CheckNo"
                vSQL = vSQL & " Where c.OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL &= "   AND c.BillTime <> '' "
                vSQL &= "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )"
                vSQL &= "   AND i.ItemType <> 'NI' "
                vSQL &= "   AND i.Amt = 0 "
                vSQL &= "   AND i.Price > 0 "
                rs = goFC.Execute(vSQL)

                If Not rs.EOF Then
                    SumAmt = ValFS(rs.Value("SumAmt") & "")
                    ItemFreeAmt = SumAmt
                Else
                    ItemFreeAmt = 0
                End If

                muDaySum.ItemFreeAmt = ItemFreeAmt
                ' With chkFreeAmt2 checked, the free-item value joins the base. Each department
                ' below then adds its own free value, so department percentages are measured
                ' against the same enlarged base.
                If chkFreeAmt2.Checked Then
                    OrderI1Amt3 = OrderI1Amt3 + ItemFreeAmt
                End If

                vSQL = ""
                vSQL &= "SELECT i.RefKPType as KPType, Sum(i.Qty) as SumQty, Sum(i.Amt) as SumAmt "
                vSQL &= "  FROM ORDERI i Left Join Ocheck c "
                vSQL &= "    on i.RefCheckNo = c.CheckNo"
                vSQL = vSQL & " Where c.OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL &= "   AND c.BillTime <> '' "
                vSQL &= "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )"
                vSQL &= "   AND i.ItemType <> 'NI' "
                vSQL &= "   AND i.Price >= 0 "
                vSQL &= " GROUP BY i.RefKPType"
                vSQL &= " Order BY i.RefKPType"
                rs = goFC.Execute(vSQL)

                ' RcptAmt holds the column headers and OrderAmt1 the column layout. Both are
                ' reused by every AddTable row of the department section, whose '#'-separated
                ' fields line up with them.
                RcptAmt = _T("部門別#金額#比率;") : OrderAmt1 = "<1100#>900#>700;"
                If chkNoDeptTotal.Checked Then
                    'Nothing
                Else
                    .AddTable(OrderAmt1, "", RcptAmt)
                    moPrintForm.AddFGLine(RcptAmt)
                End If

                KPTYPE = "" : KPTPDSCP = "" : Line4 = 0
                lvHS_TXNDetail = ""
                ' The HS_TXNDetail parameter is read once and upper-cased. When it cannot be read
                ' it is treated as empty, which keeps the per-department adjustment detail
                ' switched off.
                If Not goFC.GetParamValue("HS_TXNDetail", lvHS_TXNDetail) Then
                    lvHS_TXNDetail = ""
                Else
                    lvHS_TXNDetail = UCase(lvHS_TXNDetail)
                End If
                SumRcptAmtAdj = 0
                ' One row arrives per RefKPType, in sorted order. A row with an empty or null
                ' department is skipped, so its amount never reaches Line4 and shows up afterwards
                ' in the 其它 remainder line.
                Do While Not rs.EOF
                    KPTYPE = rs.Value("KPtype") & ""
                    Qty = ValFS(rs.Value("SumQty") & "")
                    SumAmt = ValFS(rs.Value("SumAmt") & "")

                    If KPTYPE = "" Then
                        'Nothing
                    Else
                        ' The caption is the code plus the 部門 suffix when chkPrintItemCodeType is
                        ' checked or GetCodeDscp finds nothing. Otherwise it is the code, a dash
                        ' and the description that GetCodeDscp returned.
                        If chkPrintItemCodeType.Checked Then
                            KPTPDSCP = KPTYPE & _T("部門")
                        ElseIf (GetCodeDscp("KPTYPE", KPTYPE, KPTPDSCP) = False) Then
                            KPTPDSCP = KPTYPE & _T("部門")
                        Else
                            KPTPDSCP = KPTYPE & "-" & KPTPDSCP
                        End If
                        ' The per-department free value uses the same Amt = 0 and Price > 0 test
                        ' as the day's free total, restricted to this RefKPType. That lets the
                        ' department amounts add up to the enlarged base.
                        If chkFreeAmt2.Checked Then
                            vSQL = ""
                            vSQL &= "SELECT Sum(i.Qty * i.Price) as DeptFreeAmt "
                            vSQL &= "  FROM ORDERI i Left Join Ocheck c "
                            vSQL &= "    on i.RefCheckNo = c.CheckNo"
                            vSQL = vSQL & " Where c.OPDate = " & goFC.QuotDate(SalesReportDate)
                            vSQL &= "   AND c.BillTime <> '' "
                            vSQL = vSQL & "   AND i.RefKPType = " & QuotStr(KPTYPE)
                            vSQL &= "   AND i.ItemType <> 'NI' "
                            vSQL &= "   AND i.Amt = 0 "
                            vSQL &= "    AND i.Price > 0 "
                            rs1 = goFC.Execute(vSQL)
                            If Not rs1.EOF Then
                                DeptAmt = ValFS(rs1.Value("DeptFreeAmt") & "")
                                SumAmt = SumAmt + DeptAmt
                            End If
                        End If

                        ' Computes the share of the base in percent, kept whole when exact and
                        ' otherwise rounded to one decimal: 250 of 1,000 gives 25, and 333 of
                        ' 1,000 gives 33.3. With a zero or negative base, no division happens and
                        ' the column value is empty.
                        If OrderI1Amt3 <= 0 Then
                            PayAmtAR = ""
                        Else
                            PayAmtAR = SumAmt * 100 / OrderI1Amt3
                            If PayAmtAR <> Int(PayAmtAR) Then
                                PayAmtAR = Math.Round(PayAmtAR, 1)
                            End If
                        End If

                        ' Line4 is accumulated before the HS_TXNDetail step below changes SumAmt,
                        ' so the remainder line compares the base with unadjusted department
                        ' totals.
                        Line4 = Line4 + SumAmt
                        OrderAmt3 = KPTPDSCP & "#"
                        OrderAmt3 = OrderAmt3 & FormatFS(SumAmt, gAmtFmt) & "#"
                        OrderAmt3 = OrderAmt3 & FormatFS(PayAmtAR, gAmtFmt) & "%#"

                        If chkNoDeptTotal.Checked Then
                            'Nothing
                        Else
                            .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                            moPrintForm.AddFGLine(OrderAmt3)
                        End If

                        '異動項目
                        If lvHS_TXNDetail = "Y" Then
                            vSQL = "SELECT Sum(Amt) as SumAmt"
                            vSQL &= " From ORDERI"
                            vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                            vSQL &= "   AND RefCheckNo <> '' "
                            vSQL &= "   AND Price < 0 "
                            vSQL = vSQL & "   AND RefKPType = " & QuotStr(KPTYPE)
                            rs1 = goFC.Execute(vSQL)
                            If Not rs1.EOF Then
                                SumAmt = SumAmt + ValFS(rs1.Value("SumAmt") & "")
                                SumRcptAmtAdj = SumRcptAmtAdj + ValFS(rs1.Value("SumAmt") & "")
                            End If
                        End If

                        'AP3010 列印部門小計
                        fgSlip.AddItem("C" & vbTab & KPTPDSCP & vbTab & SumAmt)
                    End If

                    rs.MoveNext()
                Loop

                '其他收入
                If OrderI1Amt3 - Line4 > 0.0001 Then
                    OrderAmt3 = _T("其它") & "#"
                    OrderAmt3 = OrderAmt3 & FormatFS((OrderI1Amt3 - Line4), gAmtFmt) & "#"
                    PayAmtAR = Int(((OrderI1Amt3 - Line4) * 100) / OrderI1Amt3)
                    OrderAmt3 = OrderAmt3 & FormatFS(PayAmtAR, "00") & "%#"

                    If chkNoDeptTotal.Checked Then
                        'Nothing
                    Else
                        .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                        moPrintForm.AddFGLine(OrderAmt3)
                    End If

                    fgSlip.AddItem("C" & vbTab & _T("其它收入") & vbTab & (OrderI1Amt3 - Line4))
                End If

                ' The base total line prints only when department details print, but
                ' muDaySum.OrderAmt below is set either way.
                If chkNoDeptTotal.Checked Then
                    'Nothing
                Else
                    .CurrentY = .CurrentY + 50
                    OrderAmt3 = _T("　各部門合計:") & FixLenRight(Format(OrderI1Amt3, gAmtFmt), 7)
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                End If

                muDaySum.OrderAmt = OrderI1Amt3

                '服務費
                muDaySum.Service = 0
                ' Service charge is printed, put on the slip and stored only when nonzero. The
                ' reset just before it stores zero for a day without service charge.
                If lvSumSvc <> 0 Then
                    lvRemark = .FontName
                    lvRemark = .FontSize
                    .CurrentY = .CurrentY + 50
                    OrderAmt3 = _T("　　　服務費:") & FixLenRight(Format(lvSumSvc, gAmtFmt), 7)
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                    fgSlip.AddItem("C" & vbTab & _T("服務費") & vbTab & lvSumSvc)
                    muDaySum.Service = lvSumSvc
                End If


                '調整金額
                If lvAmount <> 0 Then
                    ' The adjustment from the checks-versus-orders comparison is printed, logged
                    ' through WriteLog and put on the slip only when nonzero. It enters gross
                    ' revenue below in every case.
                    OrderAmt3 = _T("   調整金額:") & FixLenRight(Format(lvAmount, gAmtFmt), 7)
                    WriteLog(OrderAmt3)
                    .CurrentY = .CurrentY + 50
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                    fgSlip.AddItem("C" & vbTab & _T("溢收調整") & vbTab & lvAmount)
                End If

                BackOrderAmt = 0 : AdjustAmt = 0
                ' Gross revenue is departments plus service plus adjustment, so a base of 1,000,
                ' service of 100 and an adjustment of 20 give OrderAmt4 1,120. BackOrderAmt is
                ' zeroed here and is subtracted again in the deduction total.
                OrderAmt4 = OrderI1Amt3 + lvSumSvc + lvAmount

                '空一行
                Line1 = 2700
                .DrawLine(.CurrentX, .CurrentY, .CurrentX + Line1, .CurrentY)

                .FontBold = True
                .CurrentY = .CurrentY + 100  '空兩行
                OrderAmt3 = _T("   營收總額:") & FixLenRight(Format(OrderAmt4, gAmtFmt), 7)
                .Paragraph = OrderAmt3
                moPrintForm.AddFGLine("")
                moPrintForm.AddFGLine(OrderAmt3)
                moPrintForm.AddFGLine("")

                .FontBold = False
                ' Discount items are negative-price lines that belong to a department; RefKPType
                ' <> '' also drops nulls. Their Amt values are negative, so lvTotalIAmt ends up
                ' negative and is sign-flipped for muDaySum.DOAmt.
                vSQL = "SELECT TypeNo, ItemName "
                vSQL &= "   , Sum(Qty) as SumQty"
                vSQL &= "   , Sum(Amt) as SumAmt"
                vSQL &= " From ORDERI"
                vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL &= "   AND RefCheckNo <> '' "
                vSQL &= "   AND Price < 0 "
                vSQL &= "   AND RefKPType <> '' "
                vSQL &= " GROUP BY TypeNo, ItemName"
                vSQL &= " ORDER BY TypeNo, ItemName"
                rs = goFC.Execute(vSQL)

                .FontSize = 10
                .FontBold = False
                OrderAmt1 = "<1250#>650#>800;"
                RcptAmt = _T(" 折價項目#數量#金額;")
                If rs.EOF = False Then
                    ' Setting msDRNoDoItemDetail to Y hides the header and item rows. The items
                    ' are still summed and the total line still prints.
                    If Not msDRNoDoItemDetail = "Y" Then
                        .AddTable(OrderAmt1, "", RcptAmt)
                        moPrintForm.AddFGLine(RcptAmt)
                    End If
                End If
                lvTotalIAmt = 0
                Do While Not rs.EOF
                    ItemName = rs.Value("ItemName") & ""
                    Qty = ValFS(rs.Value("SumQty") & "")
                    SumAmt = ValFS(rs.Value("SumAmt") & "")
                    lvTotalIAmt = lvTotalIAmt + SumAmt
                    OrderAmt3 = "" : OrderAmt3 &= ItemName & "#"
                    OrderAmt3 &= Qty & "#"
                    OrderAmt3 &= FormatFS(SumAmt, gAmtFmt) & "#"
                    If Not msDRNoDoItemDetail = "Y" Then
                        .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                        moPrintForm.AddFGLine(OrderAmt3)
                    End If
                    rs.MoveNext()
                Loop
                .FontSize = 10
                .FontBold = True
                If lvTotalIAmt <> 0 Then
                    .CurrentY = .CurrentY + 100
                    OrderAmt3 = _T("   折價合計:") & FormatFS(lvTotalIAmt, gAmtFmt)
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                End If
                moPrintForm.AddFGLine("")

                ' DOAmt is stored positive. The slip figure can differ because, with HS_TXNDetail
                ' on, adjustments already moved into department rows are removed from lvTotalIAmt:
                ' -80 of discount items with -30 already moved leaves -50, entered on the slip as
                ' 50. lvSumDOAmt keeps the unreduced value for net sales.
                muDaySum.DOAmt = lvTotalIAmt * -1

                lvSumDOAmt = lvTotalIAmt
                If lvHS_TXNDetail = "Y" Then
                    lvTotalIAmt = lvTotalIAmt - SumRcptAmtAdj
                End If
                fgSlip.AddItem("D" & vbTab & _T("折價合計") & vbTab & lvTotalIAmt * -1)

                .FontSize = 10
                .FontBold = False
                ' Check-level discounts are grouped by the check's Remark, giving a count and a
                ' sum per reason. Groups whose discounts cancel to zero are dropped by the HAVING
                ' clause and again by the test in the loop.
                vSQL = "SELECT Remark, Count(*) as CountRemark, Sum(Discount) as SumDiscount"
                vSQL &= " From OCHECK"
                vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL &= "   AND BillTime <> '' "
                vSQL &= "   AND Discount <> 0 "
                vSQL &= " GROUP BY Remark"
                vSQL &= " Having Sum(Discount) <> 0 "
                vSQL &= " order By Remark"
                rs = goFC.Execute(vSQL)

                If Not rs.EOF Then
                    .CurrentY = .CurrentY + 100
                    OrderAmt1 = "<1250#>650#>800;"
                    RcptAmt = _T("折扣異動#筆數#金額;")
                    If Not chkNoDiscountDetail.Checked Then
                        .AddTable(OrderAmt1, "", RcptAmt)
                        moPrintForm.AddFGLine(RcptAmt)
                    End If
                End If

                OrderAmt1 = "<1250#>650#>800;"
                Do While Not rs.EOF
                    OrderAmtDicsp = rs.Value("Remark") & ""
                    If (ValFS(rs.Value("SumDiscount") & "")) = 0 Then
                        'Nothing
                    Else
                        OrderAmt3 = ""
                        OrderAmt3 = OrderAmt3 & rs.Value("Remark") & "#"
                        OrderAmt3 = OrderAmt3 & rs.Value("CountRemark") & _T("筆#")
                        OrderAmt3 = OrderAmt3 & rs.Value("SumDiscount") & ";"
                        If Not chkNoDiscountDetail.Checked Then
                            .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                            moPrintForm.AddFGLine(OrderAmt3)
                        End If
                    End If
                    rs.MoveNext()
                Loop
                If lvSumDiscount > 0 Then .CurrentY = .CurrentY + 100
                .FontSize = 10
                .FontBold = True
                ' The discount total comes from the opening OCHECK sum, not from the grouped rows.
                ' It is printed negated, while muDaySum.Discount and the slip keep it positive.
                OrderAmt3 = _T("   折扣合計:") & FormatFS(lvSumDiscount * -1, gAmtFmt)
                .Paragraph = OrderAmt3
                moPrintForm.AddFGLine(OrderAmt3)
                moPrintForm.AddFGLine("")
                muDaySum.Discount = lvSumDiscount
                fgSlip.AddItem("D" & vbTab & _T("折扣合計") & vbTab & lvSumDiscount)

                '單品招待
                If chkFreeAmt2.Checked Then
                    ' The single-item treat is printed negated, while the slip gets the positive
                    ' ItemFreeAmt. Both happen only when chkFreeAmt2 is checked.
                    OrderAmt3 = _T("   單品招待: ") & FormatFS(ItemFreeAmt * -1, gAmtFmt)
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                    fgSlip.AddItem("D" & vbTab & _T("單品招待") & vbTab & ItemFreeAmt)
                End If

                SumDinnerC_K = 0 : SumDinnerCK = 0 : SumDinnerC_K_NI = 0
                ' For each billed check with a positive PayAmt3, SumDinnerC_K collects the PayAmt3
                ' amounts. SumDinnerC_K_NI collects that check's NI item amounts, each capped at
                ' the check's PayAmt3, so a check with PayAmt3 of 300 and NI items of 500 adds 300
                ' to both.
                If chkPayType3NI.Checked Then
                    '公司招待
                    CheckPayAmt3 = 0
                    SumDinnerC_K = 0 : SumDinnerCK = 0 : SumDinnerC_K_NI = 0
                    vSQL = "SELECT CheckNo, PayAmt3 "
                    vSQL &= " From OCHECK"
                    vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                    vSQL &= "   AND BillTime <> '' "
                    vSQL &= "   AND PayAmt3 > 0 "
                    rs = goFC.Execute(vSQL)
                    Do While Not rs.EOF
                        CheckNo = rs.Value("CheckNo") & ""
                        CheckPayAmt3 = ValFS(rs.Value("PayAmt3") & "")
                        vSQL = "Select Sum(Amt) as SumAmt From Orderi"
                        vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                        vSQL = vSQL & "   AND RefCheckNo = " & QuotStr(CheckNo)
                        vSQL &= "   AND RefKPType = 'NI' "
                        rs1 = goFC.Execute(vSQL)
                        SumDinnerCK = ValFS(rs1.Value("SumAmt") & "")
                        If SumDinnerCK > CheckPayAmt3 Then SumDinnerCK = CheckPayAmt3
                        SumDinnerC_K_NI = SumDinnerC_K_NI + SumDinnerCK
                        SumDinnerC_K = SumDinnerC_K + CheckPayAmt3
                        rs.MoveNext()
                    Loop

                End If

                ' msDRTaxIsSales decides where the tax total goes. When it is Y, tax is printed
                ' here and added into net sales; otherwise it is printed after the customer
                ' figures and added only in the reconciliation. The two conditions exclude each
                ' other, so the slip never gets both 代小加計 rows.
                If msDRTaxIsSales = "Y" Then
                    OrderAmt3 = _T("   溢收合計: ") & FormatFS(lvSumTax, gAmtFmt)
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                    fgSlip.AddItem("C" & vbTab & _T("代小加計") & vbTab & lvSumTax)
                End If

                .DrawLine(.CurrentX, .CurrentY, .CurrentX + Line1, .CurrentY)

                If .CurrentY < 15000 Then .CurrentY = .CurrentY + 200
                .FontBold = True
                .FontSize = 10
                moPrintForm.AddFGLine("")

                ' Net sales start from gross revenue, add the negative discount-item total and
                ' subtract check discounts: 1,120 + (-50) - 30 = 1,040. Next, free items are
                ' subtracted, and with chkPayType3NI the PayAmt3 amounts are too, with the capped
                ' NI part added back. Tax is added only when msDRTaxIsSales is Y.
                lvNetSales = OrderAmt4 + lvSumDOAmt - lvSumDiscount
                If chkFreeAmt2.Checked Then
                    lvNetSales = lvNetSales - ItemFreeAmt
                End If
                If chkPayType3NI.Checked Then
                    lvNetSales = lvNetSales - SumDinnerC_K
                    If SumDinnerC_K_NI <> 0 Then
                        lvNetSales = lvNetSales + SumDinnerC_K_NI
                    End If
                End If

                If lvSumTax <> 0 And msDRTaxIsSales = "Y" Then
                    lvNetSales = lvNetSales + lvSumTax
                End If

                OrderAmt3 = _T("   營收淨額:") & FixLenRight(Format(lvNetSales, gAmtFmt), 7)
                .Paragraph = OrderAmt3

                moPrintForm.AddFGLine(OrderAmt3)
                moPrintForm.AddFGLine("")
                mvAR01SendBuf = mvAR01SendBuf & OrderAmt3 & vbCrLf
                ' muDaySum.SalesNet and the send buffer take the same figure that is printed here.
                muDaySum.SalesNet = lvNetSales
                If lvMainPayType2 = _T("簽帳") Then
                    ' This remark appears only when the second main pay type is the 簽帳 label and
                    ' either something was paid that way or the first two characters of gStoreID
                    ' equal the 老虎 text. It shows net sales minus PayAmt2.
                    If lvSumPayAmt2 > 0 Or LeftFS(gStoreID, 2) = _T("老虎") Then
                        OrderAmt3 = _T("(不含簽帳金額: ") & FormatFS((lvNetSales - lvSumPayAmt2), gAmtFmt) & ")"
                        .FontSize = 10 : .FontBold = False
                        .Paragraph = OrderAmt3
                        moPrintForm.AddFGLine(OrderAmt3)
                        .FontSize = 10 : .FontBold = True
                    End If
                End If

                ' Takeout orders are those with TblNo 0 or AreaNo 90 and above. Their count,
                ' customers and check amounts are used only by the sales-based average below.
                vSQL = "SELECT Count(h.OrderPID) as CountOrder"
                vSQL = vSQL & "   ,Sum(o.CustTotal) as SumOrderCust "
                vSQL = vSQL & "   ,Sum(o.CheckAmt) as TakeOutAmt"
                vSQL = vSQL & " From ORDERH h Left Join OCHECK o "
                vSQL = vSQL & "   ON h.CheckNo = o.CheckNo "
                vSQL = vSQL & " WHERE o.OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL = vSQL & "   AND (h.TblNo = 0 or h.AreaNo >= 90) "
                vSQL = vSQL & "   AND o.BillTime <> '' "
                rs = goFC.Execute(vSQL)
                If Not rs.EOF Then
                    SumOrderAmt1 = ValFS(rs.Value("CountOrder") & "")
                    SumOrderCust1 = ValFS(rs.Value("SumOrderCust") & "")
                    TakeOutAmt2 = ValFS(rs.Value("TakeOutAmt") & "")
                Else
                    SumOrderAmt1 = 0
                    TakeOutAmt2 = 0
                    SumOrderCust1 = 0
                End If

                lvSumAvgAmt = 0
                lvCheckCnt = 0
                ' When customers were recorded, the average is per customer; otherwise it falls
                ' back to an average per check. With chkAvgCustAmtBySales, gross revenue minus the
                ' takeout amount is divided by dine-in customers, so 1,120 minus 120 over 50 minus
                ' 10 customers gives 25. When the two customer counts are equal, gross revenue is
                ' divided by all customers instead, avoiding a zero divisor.
                If lvSumCustTotal > 0 Then
                    '平均客單價
                    If (.CurrentY < 15000) Then
                        .CurrentY = .CurrentY + 100
                    End If

                    .FontSize = 10
                    .FontBold = False
                    If chkAvgCustAmtBySales.Checked Then
                        If (lvSumCustTotal - SumOrderCust1 = 0) Then
                            lvSumAvgAmt = OrderAmt4 / lvSumCustTotal
                        Else
                            lvSumAvgAmt = (OrderAmt4 - TakeOutAmt2) / ((lvSumCustTotal - SumOrderCust1))
                        End If
                        If lvSumAvgAmt <> Int(lvSumAvgAmt) Then
                            lvSumAvgAmt = Math.Round(lvSumAvgAmt, 1)
                        End If
                        OrderAmt3 = _T("總客數:") & lvSumCustTotal & _T("/營收客單價:") & FormatFS(lvSumAvgAmt, gAmtFmt)
                    Else
                        lvCustAmt = 0
                        If chkPrintNetSales.Checked Then
                            lvCustAmt = lvSumSvc
                        End If
                        ' Without chkAvgCustAmtBySales, the average is net sales over all
                        ' customers, less service charge when chkPrintNetSales is checked. For
                        ' example, 1,040 less 100 over 47 customers gives exactly 20; a fractional
                        ' result is rounded to one decimal and then printed with no decimals.
                        lvSumAvgAmt = (lvNetSales - lvCustAmt) / lvSumCustTotal
                        If lvSumAvgAmt <> Int(lvSumAvgAmt) Then
                            lvSumAvgAmt = Math.Round(lvSumAvgAmt, 1)
                        End If
                        OrderAmt3 = _T(" 客數:") & lvSumCustTotal & _T(" * 客單價:") & FormatFS(lvSumAvgAmt, "#,##0")
                    End If
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                    .FontSize = 10 : .FontBold = False
                    mvAR01SendBuf = mvAR01SendBuf & OrderAmt3 & vbCrLf
                Else
                    ' The fallback counts billed checks with non-negative amounts whose DelMark is
                    ' not X. When gvCustApp is A1 the per-check average is rounded to one decimal,
                    ' and both paths print it through "#,##0". With no such checks, the average
                    ' stays 0.
                    vSQL = "Select count(*) as CheckCnt from ocheck "
                    vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                    vSQL &= "   AND BillTime <> '' "
                    vSQL &= "   AND CheckAmt >= 0 "
                    vSQL &= "   AND DelMark <> 'X' "
                    rs = goFC.Execute(vSQL)
                    If Not rs.EOF Then
                        lvCheckCnt = ValFS(rs.Value("CheckCnt") & "")
                        If lvCheckCnt > 0 Then
                            If gvCustApp = "A1" Then
                                lvSumAvgAmt = Math.Round(lvNetSales / lvCheckCnt, 1)
                            Else
                                lvSumAvgAmt = (lvNetSales / lvCheckCnt)
                            End If
                        Else
                            lvSumAvgAmt = 0
                        End If

                        If (.CurrentY < 15000) Then
                            .CurrentY = .CurrentY + 100
                        End If
                        moPrintForm.AddFGLine("")

                        .FontSize = 10
                        .FontBold = False
                        OrderAmt3 = _T("帳單數:") & lvCheckCnt & _T(" /平均額:") & FormatFS(lvSumAvgAmt, "#,##0")
                        .Paragraph = OrderAmt3
                        moPrintForm.AddFGLine(OrderAmt3)
                        .FontSize = 10 : .FontBold = False
                        mvAR01SendBuf = mvAR01SendBuf & OrderAmt3 & vbCrLf
                    End If
                End If

                ' The PayAmt3 amounts print negated and their NI portion prints positive, each
                ' only when nonzero. Both were already applied to net sales above.
                If SumDinnerC_K <> 0 Then
                    OrderAmt3 = "   " & _T("公司招待") & ": " & FormatFS((SumDinnerC_K * -1), gAmtFmt)
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                End If

                If SumDinnerC_K_NI <> 0 Then
                    OrderAmt3 = "   " & _T("公招(NI)") & ": " & FormatFS(SumDinnerC_K_NI, gAmtFmt)
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                End If
                '空一行
                .DrawLine(.CurrentX, .CurrentY, .CurrentX + Line1, .CurrentY)
                .Paragraph = ""
                moPrintForm.AddFGLine("")

                If lvSumTax <> 0 And msDRTaxIsSales <> "Y" Then
                    If (.CurrentY < 15000) Then
                        .CurrentY = .CurrentY + 200
                    End If
                    .FontSize = 10
                    .FontBold = True
                    OrderAmt3 = "   " & _T("溢收合計") & ":" & FormatFS(lvSumTax, gAmtFmt)
                    .Paragraph = OrderAmt3
                    If (.CurrentY < 15000) Then
                        .CurrentY = .CurrentY + 100
                    End If
                    moPrintForm.AddFGLine(OrderAmt3)
                    moPrintForm.AddFGLine("")
                    fgSlip.AddItem("C" & vbTab & _T("代小加計") & vbTab & lvSumTax)
                End If
                muDaySum.Tax = lvSumTax

                '扣抵項目
                vSQL = "SELECT TypeNo, ItemName "
                vSQL &= "   , Sum(Qty) as SumQty"
                vSQL &= "   , Sum(Amt) as SumAmt"
                vSQL &= " From ORDERI"
                vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL &= "   AND RefCheckNo <> ''"
                vSQL &= "   AND Price < 0 "
                vSQL = vSQL & "   AND ItemName <> " & QuotStr(_T("併桌結帳-轉出"))
                vSQL &= "   AND (RefKPType is NULL or RefKPType = '' ) "
                vSQL = vSQL & "   AND not (ItemName like " & QuotStr(_T("支出") & "%") & ")"
                vSQL &= " GROUP BY TypeNo, ItemName "
                vSQL &= " ORDER BY TypeNo, ItemName "
                rs = goFC.Execute(vSQL)

                .FontSize = 10 : .FontBold = False
                OrderAmt1 = "<1250#>550#>900;"
                RcptAmt = _T(" 扣抵項#數量#金額;")
                If rs.EOF = False Then
                    .AddTable(OrderAmt1, "", RcptAmt)
                    moPrintForm.AddFGLine(RcptAmt)
                End If

                SumOrderAmt2 = 0 : lvTotalIAmt = 0
                Do While Not rs.EOF
                    ItemName = rs.Value("ItemName") & ""
                    Qty = ValFS(rs.Value("SumQty") & "")
                    SumAmt = ValFS(rs.Value("SumAmt") & "")
                    If LeftFS(ItemName, 4) = _T("訂金沖抵") Then
                        SumOrderAmt2 = SumOrderAmt2 + SumAmt
                    Else
                        lvTotalIAmt = lvTotalIAmt + SumAmt
                        OrderAmt3 = "" : OrderAmt3 &= ItemName & "#"
                        OrderAmt3 &= Qty & "#"
                        OrderAmt3 &= FormatFS(SumAmt, gAmtFmt) & "#"
                        .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                        moPrintForm.AddFGLine(OrderAmt3)
                        fgSlip.AddItem("D" & vbTab & ItemName & vbTab & SumAmt * -1)
                    End If
                    rs.MoveNext()
                Loop

                ' Deposit offsets are listed again per ItemName, ItemType and Remark, and an
                ' ItemType of IA marks the remark with *IA. Each offset adds into lvTotalIAmt, so
                ' the deduction total covers both ordinary deductions and deposit offsets.
                If SumOrderAmt2 <> 0 Then
                    vSQL = "SELECT ItemName, ItemType, Remark "
                    vSQL &= "   , Sum(Qty) as SumQty"
                    vSQL &= "   , Sum(Amt) as SumAmt"
                    vSQL &= " From ORDERI"
                    vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                    vSQL &= "   AND RefCheckNo <> ''"
                    vSQL &= "   AND Price < 0 "
                    vSQL &= "   AND (RefKPType is NULL or RefKPType = '' ) "
                    vSQL = vSQL & "   AND ItemName like " & QuotStr(_T("訂金沖抵") & "%")
                    vSQL &= " GROUP BY ItemName, ItemType, Remark "
                    vSQL &= " ORDER BY ItemName, ItemType, Remark "
                    rs = goFC.Execute(vSQL)
                    Do While Not rs.EOF
                        ItemName = rs.Value("ItemName") & ""
                        ItemType = rs.Value("ItemType") & ""
                        Remark = rs.Value("Remark") & ""
                        Qty = ValFS(rs.Value("SumQty") & "")
                        SumAmt = ValFS(rs.Value("SumAmt") & "")
                        If ItemType = "IA" Then
                            Remark = Remark & "*IA"
                        End If
                        lvTotalIAmt = lvTotalIAmt + SumAmt
                        OrderAmt3 = ItemName & "-" & Remark & "#"
                        OrderAmt3 = OrderAmt3 & FormatFS(SumAmt, gAmtFmt) & "#"
                        .AddTable("<1900#>1000;", RcptAmt, OrderAmt3, , , True)
                        moPrintForm.AddFGLine(OrderAmt3)
                        fgSlip.AddItem("D" & vbTab & ItemName & vbTab & SumAmt * -1 & vbTab & Remark)
                        rs.MoveNext()
                    Loop
                End If

                '儲值抵扣 & 補點
                If lvSumDeductAmt <> 0 Then
                    ' Stored-value deductions are listed one row per check. Each row shows the
                    ' gvDeductAmtCap caption plus the check number from its eighth character on
                    ' (an 11-character CheckNo contributes its last four), the VIP number in
                    ' brackets when present, and the amount negated.
                    OrderAmt1 = "<1800#>900;"
                    vSQL = "SELECT CheckNo, DeductAmt, VipNo "
                    vSQL &= " From OCHECK"
                    vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                    vSQL &= "   AND BillTime <> '' "
                    vSQL &= "   AND DeductAmt <> 0 "
                    rs = goFC.Execute(vSQL)
                    Do While Not rs.EOF
                        ItemName = gvDeductAmtCap & Mid(rs.Value("CheckNo") & "", 8)
                        If (rs.Value("VIPNo") & "") <> "" Then
                            ItemName = ItemName & "(" & rs.Value("VIPNo") & ")"
                        End If
                        SumAmt = ValFS(rs.Value("DeductAmt") & "") * -1
                        OrderAmt3 = "" : OrderAmt3 &= ItemName & "#"
                        OrderAmt3 &= FormatFS(SumAmt, gAmtFmt) & ";"
                        .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                        moPrintForm.AddFGLine(OrderAmt3)
                        rs.MoveNext()
                    Loop

                    .CurrentY = .CurrentY + 100
                    .FontSize = 10 : .FontBold = True
                    OrderAmt3 = "" & gvDeductAmtCap & ":" & FormatFS((lvSumDeductAmt * -1), gAmtFmt)
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                    fgSlip.AddItem("D" & vbTab & _T("儲值抵扣") & vbTab & lvSumDeductAmt)
                End If

                .FontSize = 10 : .FontBold = True
                .CurrentY = .CurrentY - 250  '空兩行
                ' The deduction total combines the deduction items, which are already negative,
                ' minus the stored-value deductions and BackOrderAmt, which is zero here. Items of
                ' -200, deposit offsets of -300 and deductions of 100 give -600.
                ' muDaySum.PrePayAmt stores the same figure without BackOrderAmt.
                lvPrePayAmt = (lvTotalIAmt - lvSumDeductAmt - BackOrderAmt)
                OrderAmt3 = _T("   扣抵合計:") & FormatFS(lvPrePayAmt, gAmtFmt)
                .Paragraph = OrderAmt3
                moPrintForm.AddFGLine(OrderAmt3)
                moPrintForm.AddFGLine("")
                .Paragraph = "" : .CurrentY = .CurrentY - 250  '空兩行
                muDaySum.DeductAmt = lvSumDeductAmt
                muDaySum.PrePayAmt = (lvTotalIAmt - lvSumDeductAmt)

                '預代收項目
                SumOrderAmt3 = 0
                ' All four NI totals are zeroed first, so a run with chkNILists checked stores
                ' only NIAmt. The three category totals are filled only in the other branch.
                muDaySum.NIAmt = 0
                muDaySum.NIAmt1 = 0
                muDaySum.NIAmt2 = 0
                muDaySum.NIAmt3 = 0
                If chkNILists.Checked Then
                    ' With chkNILists checked, NI items (price not negative, excluding the 併桌結帳
                    ' item) are listed per shift, check and item name, each shown by the last four
                    ' characters of its check number. This branch adds no slip rows.
                    vSQL = "SELECT c.ShiftID, c.ShiftName, c.CheckNo, i.ItemName, sum(i.Qty) as sumQty, sum(i.Amt) as sumAmt "
                    vSQL &= "  FROM ORDERI i LEFT JOIN OCHECK c "
                    vSQL &= "    ON i.RefCheckNo = c.CheckNo  "
                    vSQL = vSQL & "  Where i.OPDate = " & goFC.QuotDate(SalesReportDate)
                    vSQL &= "   AND i.RefCheckNo <> ''"
                    vSQL = vSQL & "   AND ( i.RefKPType = 'NI' or i.ItemType = 'NI' ) "
                    vSQL = vSQL & "   AND i.Price >= 0 "
                    vSQL = vSQL & "   AND i.ItemName <> " & QuotStr(_T("併桌結帳"))
                    vSQL = vSQL & " GROUP BY c.ShiftID, c.ShiftName, c.CheckNo, i.ItemName "
                    vSQL = vSQL & " ORDER BY c.ShiftID, c.ShiftName, c.CheckNo, i.ItemName "
                    rs = goFC.Execute(vSQL)
                    .FontSize = 10 : .FontBold = False
                    OrderAmt1 = "<800#<1100#>800;"
                    RcptAmt = _T("班別#收支單號#金額;")
                    .AddTable(OrderAmt1, "", RcptAmt)
                    moPrintForm.AddFGLine(RcptAmt)

                    lvTotalIAmt = 0 : B2CCheckNo = 0
                    Do While Not rs.EOF
                        CheckNo = rs.Value("CheckNo") & ""
                        ItemName = rs.Value("ItemName") & ""
                        Qty = ValFS(rs.Value("SumQty") & "")
                        SumAmt = ValFS(rs.Value("SumAmt") & "")
                        ShiftName = rs.Value("ShiftName") & ""
                        ' Groups whose quantity and amount are both zero jump to EXIT_NILIST,
                        ' which still advances the recordset, so they are neither printed nor
                        ' summed.
                        If Qty = 0 And SumAmt = 0 Then GoTo EXIT_NILIST

                        ' The Remark of every matching row is joined with "/ ", then trimmed and
                        ' stripped of its last slash, so "a/ b/ " becomes "a/ b".
                        vSQL = ""
                        vSQL &= "SELECT i.ItemName, i.Remark  "
                        vSQL &= "  FROM ORDERI i "
                        vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(SalesReportDate)
                        vSQL = vSQL & "   AND i.RefCheckNo = " & QuotStr(CheckNo)
                        vSQL = vSQL & "   AND i.ItemName = " & QuotStr(ItemName)
                        rs1 = goFC.Execute(vSQL)
                        lvRemark = ""
                        Do While Not rs1.EOF
                            lvRemark = lvRemark & rs1.Value("Remark") & "/ "
                            rs1.MoveNext()
                        Loop
                        lvRemark = Trim(lvRemark)
                        If RightFS(lvRemark, 1) = "/" Then
                            lvRemark = Mid(lvRemark, 1, Len(lvRemark) - 1)
                        End If

                        SumOrderAmt3 = SumOrderAmt3 + SumAmt

                        ItemName = "[" & RightFS(CheckNo & "", 4) & "]"
                        OrderAmt3 = "" : OrderAmt3 &= ShiftName & "#"
                        OrderAmt3 &= ItemName & "#"
                        ' Amounts above 99999 are appended as they are, without gAmtFmt.
                        If ValFS(SumAmt) > 99999 Then
                            OrderAmt3 &= SumAmt & "#"
                        Else
                            OrderAmt3 &= FormatFS(SumAmt, gAmtFmt) & "#"
                        End If
                        .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                        moPrintForm.AddFGLine(OrderAmt3)
EXIT_NILIST:
                        rs.MoveNext()
                    Loop

                Else
                    ' Otherwise NI items are grouped by name and Remark, and a non-empty Remark is
                    ' shown in brackets after the name. Each row also goes to the slip. Names
                    ' beginning with 禮券, 簽帳 or 訂金 add to NIAmt2, NIAmt3 or NIAmt1; the prefixes
                    ' differ, so a row lands in at most one of them.
                    vSQL = ""
                    vSQL = vSQL & "SELECT i.ItemName, i.Remark, Sum(i.Qty) as SumQty, Sum(i.Amt) as SumAmt "
                    vSQL = vSQL & "  FROM ORDERI i "
                    vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(SalesReportDate)
                    vSQL = vSQL & "   AND i.RefCheckNo <> ''"
                    vSQL = vSQL & "   AND ( i.RefKPType = 'NI' or i.ItemType = 'NI' ) "
                    vSQL = vSQL & "   AND i.Price >= 0 "
                    vSQL = vSQL & "   AND i.ItemName <> " & QuotStr(_T("併桌結帳"))
                    vSQL = vSQL & " GROUP BY i.ItemName, i.Remark "
                    vSQL = vSQL & " ORDER BY i.ItemName, i.Remark "
                    rs = goFC.Execute(vSQL)
                    .FontSize = 10 : .FontBold = False
                    OrderAmt1 = "<1300#>550#>850;"
                    RcptAmt = _T("預代收#數量#金 額;")
                    If rs.EOF = False Then
                        .AddTable(OrderAmt1, "", RcptAmt)
                        moPrintForm.AddFGLine(RcptAmt)
                    End If

                    Do While Not rs.EOF
                        ItemName = rs.Value("ItemName") & ""
                        SNo = Trim(rs.Value("Remark") & "")
                        Qty = ValFS(rs.Value("SumQty") & "")
                        SumAmt = ValFS(rs.Value("SumAmt") & "")
                        If Qty = 0 And SumAmt = 0 Then GoTo EXIT_NILIST2
                        SumOrderAmt3 = SumOrderAmt3 + SumAmt

                        OrderAmt3 = ""
                        If SNo <> "" Then
                            OrderAmt3 &= ItemName & "(" & SNo & ")#"
                        Else
                            OrderAmt3 &= ItemName & "#"
                        End If
                        OrderAmt3 &= Qty & "#"
                        OrderAmt3 &= FormatFS(SumAmt, gAmtFmt) & ";"
                        .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                        moPrintForm.AddFGLine(OrderAmt3)
                        fgSlip.AddItem("C" & vbTab & ItemName & vbTab & SumAmt)

                        If LeftFS(ItemName, 2) = _T("禮券") Then
                            muDaySum.NIAmt2 = muDaySum.NIAmt2 + SumAmt
                        End If
                        If LeftFS(ItemName, 2) = _T("簽帳") Then
                            muDaySum.NIAmt3 = muDaySum.NIAmt3 + SumAmt
                        End If
                        If LeftFS(ItemName, 2) = _T("訂金") Then
                            muDaySum.NIAmt1 = muDaySum.NIAmt1 + SumAmt
                        End If
EXIT_NILIST2:
                        rs.MoveNext()
                    Loop

                End If

                ' The prepaid total is printed and put in the send buffer only when positive,
                ' while muDaySum.NIAmt below takes it whatever its sign.
                If SumOrderAmt3 > 0 Then
                    .FontSize = 10 : .FontBold = True
                    .CurrentY = .CurrentY + 100
                    OrderAmt3 = _T("   預收代收: ") & FormatFS(SumOrderAmt3, gAmtFmt)
                    .Paragraph = OrderAmt3
                    .Paragraph = ""
                    .CurrentY = .CurrentY - 250  '空兩行
                    moPrintForm.AddFGLine(OrderAmt3)
                    moPrintForm.AddFGLine("")
                    mvAR01SendBuf = mvAR01SendBuf & OrderAmt3 & vbCrLf
                End If

                muDaySum.NIAmt = SumOrderAmt3

                '支出項目 (跑馬燈)(無Remark)
                vSQL = "SELECT c.ShiftID, c.ShiftName, c.CheckNo, i.ItemName, i.Remark , i.Amt"
                vSQL &= "  FROM ORDERI i LEFT JOIN OCHECK c "
                vSQL &= "    ON i.RefCheckNo = c.CheckNo "
                vSQL = vSQL & "  Where c.OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL = vSQL & "  AND i.ItemName like " & QuotStr(_T("支出") & "%")
                vSQL &= "  Order By c.ShiftID, c.CheckNo"
                rs = goFC.Execute(vSQL)
                OrderAmt1 = "<700#<1300#>700;"
                RcptAmt = _T("班別#支出#金額;")
                If rs.EOF = False Then
                    .FontSize = 9 : .FontBold = False
                    .AddTable(OrderAmt1, "", RcptAmt)
                    moPrintForm.AddFGLine(RcptAmt)
                End If

                lvTotalIAmt = 0
                Do While Not rs.EOF
                    CheckNo = Mid(rs.Value("CheckNo") & "", 8)
                    ItemName = rs.Value("ItemName") & "" & CheckNo & " " & rs.Value("Remark")
                    SumAmt = ValFS(rs.Value("Amt") & "")
                    ShiftName = rs.Value("ShiftName") & ""
                    lvTotalIAmt = lvTotalIAmt + SumAmt

                    OrderAmt3 = "" : OrderAmt3 &= ShiftName & "#"
                    OrderAmt3 &= ItemName & "#"
                    OrderAmt3 &= FormatFS(SumAmt, gAmtFmt) & "#"
                    .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                    moPrintForm.AddFGLine(OrderAmt3)
                    rs.MoveNext()
                Loop
                ' lvSumCashOut keeps the expense total for the reconciliation. The slip and
                ' muDaySum.CashOut take it negated, and the send buffer gets the total line only
                ' when it is nonzero.
                lvSumCashOut = lvTotalIAmt

                .FontSize = 10 : .FontBold = True
                OrderAmt3 = _T("   支出合計:") & FormatFS(lvTotalIAmt, gAmtFmt)
                .CurrentY = .CurrentY + 100
                .Paragraph = OrderAmt3
                moPrintForm.AddFGLine(OrderAmt3)
                .CurrentY = .CurrentY + 100
                moPrintForm.AddFGLine("")
                fgSlip.AddItem("D" & vbTab & _T("支出") & vbTab & lvTotalIAmt * -1)
                muDaySum.CashOut = lvTotalIAmt * -1

                If lvTotalIAmt <> 0 Then
                    mvAR01SendBuf = mvAR01SendBuf & OrderAmt3 & vbCrLf
                End If

                ' The reconciliation rebuilds the checks' total from net sales, tax (unless
                ' already inside net sales), expenses, prepaid items and deductions. With
                ' chkPayType3NI, the PayAmt3 amounts are put back less their NI part. Net sales of
                ' 1,040, no tax, expenses of -100, prepaid of 200 and deductions of -600 give 540;
                ' against a check total of 560, a difference of 20 is logged, printed and put on
                ' the slip.
                If msDRTaxIsSales = "Y" Then
                    SumPayAmtAdj = lvNetSales + lvSumCashOut + SumOrderAmt3 + lvPrePayAmt
                Else
                    SumPayAmtAdj = lvNetSales + lvSumTax + lvSumCashOut + SumOrderAmt3 + lvPrePayAmt
                End If
                If chkPayType3NI.Checked Then
                    SumPayAmtAdj = SumPayAmtAdj + SumDinnerC_K - SumDinnerC_K_NI
                End If
                muDaySum.CheckAmt = lvSumCheckAmt
                .DrawLine(.CurrentX, .CurrentY, .CurrentX + Line1, .CurrentY)
                .FontSize = 7
                .Paragraph = ""
                If ValFS(SumPayAmtAdj) <> ValFS(lvSumCheckAmt) Then
                    OrderAmt3 = _T("(檢核誤差:") & (lvSumCheckAmt - SumPayAmtAdj) & ")"
                    WriteLog(OrderAmt3)
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                    fgSlip.AddItem("C" & vbTab & _T("檢核誤差") & vbTab & lvSumCheckAmt - SumPayAmtAdj)
                End If
                .FontSize = 10
                .FontBold = True
                ' The closing POS total prints the rebuilt figure, not the check total, so any
                ' mismatch shows only in the difference line above it.
                OrderAmt3 = _T("POS結帳總額:") & FixLenRight(Format(SumPayAmtAdj, gAmtFmt), 7)
                .Paragraph = OrderAmt3
                moPrintForm.AddFGLine(OrderAmt3)

                moPrintForm.AddFGLine("")

                ' Lists the day's orders that have no check number or no bill time, except those
                ' on the 換桌 table. An order whose OrderAmt is zero is skipped, even when it
                ' carries the void remark.
                vSQL = "SELECT * FROM ORDERH"
                vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL = vSQL & "   AND (CHECKNO = '' OR BILLTIME = '')"
                vSQL = vSQL & "   AND TblName <> " & QuotStr(_T("換桌")) & ""
                rs = goFC.Execute(vSQL)
                If Not rs.EOF Then
                    .FontSize = 7
                    .Paragraph = ""
                End If
                Do While Not rs.EOF
                    If rs.Value("Remark") = _T("點單作廢") Then
                        OrderAmt3 = "[" & rs.Value("OrderPID") & _T("]點單作廢")
                    Else
                        OrderAmt3 = "[" & rs.Value("OrderPID") & _T("]未買單:") & rs.Value("OrderAmt")
                    End If
                    If ValFS(rs.Value("OrderAmt") & "") <> 0 Then
                        .Paragraph = OrderAmt3
                        moPrintForm.AddFGLine(OrderAmt3)
                    End If
                    rs.MoveNext()
                Loop
                .FontSize = 7
                .Paragraph = ""

                Dim lvAmount3 As Decimal = 0
                Dim lvAmount4 As Decimal = 0
                Dim lvAmount5 As Decimal = 0
                Dim lvAmount6 As Decimal = 0
                Dim lvAmount7 As Decimal = 0
                Dim lvTotal_LineDiscAmt As Decimal = 0
                AvgCountOrder1 = 0
                ' When mvShiftReportByPOSID is Y, sales are broken down per POSID; otherwise they
                ' are broken down per non-empty ShiftID.
                If mvShiftReportByPOSID = "Y" Then
                    vSQL = "SELECT POSID, Sum(CheckAmt) as SumAmt  "
                    vSQL &= " FROM OCHECK"
                    vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                    vSQL &= "   AND BillTime <> '' "
                    vSQL &= " GROUP BY POSID"
                    vSQL &= " Order By POSID"
                    rs = goFC.Execute(vSQL)
                    OrderAmt1 = "<800#>900#>1100;"
                    RcptAmt = _T("POS#客數#營收額;")
                    .FontSize = 10 : .FontBold = False
                    .AddTable(OrderAmt1, "", RcptAmt)
                    moPrintForm.AddFGLine(RcptAmt)

                    Dim lvUserName As String = ""
                    lvTotalIAmt = 0
                    Do While Not rs.EOF
                        POSID = rs.Value("POSID") & ""
                        If GetCodeDscp("POSID", POSID, lvUserName) = False Then lvUserName = POSID

                        ' The customer count and amount printed for each POS come from
                        ' AvgCountOrder1 and lvTotal_LineDiscAmt after the CalcPOSSales call,
                        ' while the grouped SumAmt only feeds lvTotalIAmt. Every earlier total
                        ' that reads lvSumCheckAmt2, lvSumTax or lvSumDeductAmt is already
                        ' computed by this point.
                        CalcPOSSales(SalesReportDate, POSID, lvSumCheckAmt2, lvSumTax, _
                                    lvAmount6, lvAmount3, lvAmount7, _
                                    lvSumDeductAmt, lvTotal_LineDiscAmt, AvgCountOrder1)

                        SumAmt = ValFS(rs.Value("SumAmt") & "")
                        lvTotalIAmt = lvTotalIAmt + SumAmt
                        OrderAmt3 = ""
                        OrderAmt3 = OrderAmt3 & lvUserName & "#"
                        OrderAmt3 = OrderAmt3 & AvgCountOrder1 & "#"
                        OrderAmt3 = OrderAmt3 & FormatFS(lvTotal_LineDiscAmt, gAmtFmt) & ";"
                        .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                        moPrintForm.AddFGLine(OrderAmt3)

                        ' When the first main pay type matches the 信用卡 label, each POS gets an
                        ' extra line with its summed PayAmt1, or 0 when the query returns no row.
                        If lvMainPayType1 = _T("信用卡") Then
                            vSQL = ""
                            vSQL = vSQL & "SELECT Sum(PayAmt1) as SumAmt  "
                            vSQL = vSQL & " FROM OCHECK "
                            vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                            vSQL = vSQL & "   AND BillTime <> '' "
                            vSQL = vSQL & "   And POSID = " & QuotStr(POSID)
                            rs1 = goFC.Execute(vSQL)
                            AvgCountOrder = 0
                            If Not rs1.EOF Then
                                AvgCountOrder = ValFS(rs1.Value("SumAmt") & "")
                            End If
                            OrderAmt3 = "" : OrderAmt3 = OrderAmt3 & "" & "#"
                            OrderAmt3 = OrderAmt3 & _T("  信用卡:") & FormatFS(AvgCountOrder, gAmtFmt) & ";"
                            .AddTable("<800#<2000;", RcptAmt, OrderAmt3, , , True)
                            moPrintForm.AddFGLine(OrderAmt3)
                        End If

                        rs.MoveNext()
                    Loop
                Else
                    vSQL = "SELECT ShiftID, ShiftName, Sum(CheckAmt) as SumAmt  "
                    vSQL = vSQL & " FROM OCHECK"
                    vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                    vSQL = vSQL & "   AND BillTime <> '' "
                    vSQL = vSQL & "   AND ShiftID <> '' "
                    vSQL = vSQL & " GROUP BY ShiftID, ShiftName "
                    vSQL = vSQL & " Order By ShiftID, ShiftName"
                    rs = goFC.Execute(vSQL)
                    If rs.EOF = False Then
                        OrderAmt1 = "<700#>900#^500#>600;"
                        RcptAmt = _T("班別#當班營收#客數#客單;")
                        .FontSize = 9 : .FontBold = False
                        .AddTable(OrderAmt1, "", RcptAmt)
                        moPrintForm.AddFGLine(RcptAmt)
                        lvTotalIAmt = 0
                        Do While Not rs.EOF
                            ShiftID = rs.Value("ShiftID") & ""
                            ShiftName = rs.Value("ShiftName") & ""
                            ' CalcDailySales plays the same role per shift. Its row shows
                            ' lvTotal_LineDiscAmt as shift revenue, AvgCountOrder1 as customers
                            ' and lvSumAvgAmt as the average, rounded to one decimal when not
                            ' whole.
                            CalcDailySales(SalesReportDate, ShiftID, lvSumCheckAmt2, lvAmount3, _
                                        lvAmount4, lvAmount5, _
                                        lvSumDeductAmt, _
                                        lvTotal_LineDiscAmt, AvgCountOrder1, lvSumAvgAmt)

                            SumAmt = ValFS(rs.Value("SumAmt") & "")
                            lvTotalIAmt = lvTotalIAmt + SumAmt
                            OrderAmt3 = ""
                            OrderAmt3 = OrderAmt3 & ShiftName & "#"
                            OrderAmt3 = OrderAmt3 & FormatFS(lvTotal_LineDiscAmt, gAmtFmt) & "#"
                            OrderAmt3 = OrderAmt3 & AvgCountOrder1 & "#"
                            If lvSumAvgAmt <> Int(lvSumAvgAmt) Then
                                lvSumAvgAmt = Math.Round(lvSumAvgAmt, 1)
                            End If
                            OrderAmt3 = OrderAmt3 & FormatFS(lvSumAvgAmt, gAmtFmt) & ";"
                            .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                            moPrintForm.AddFGLine(OrderAmt3)
                            rs.MoveNext()
                        Loop
                    End If
                End If

                '列印點單數量
                .FontSize = 10 : .FontBold = False
                ' The order count prints only when msDRPrintTblType is Y. It counts distinct
                ' OrderPID and OrderTime pairs on tables whose tbltype is not 收支, stepping through
                ' the rows one by one.
                If msDRPrintTblType <> "Y" Then
                Else
                    .Paragraph = ""
                    moPrintForm.AddFGLine("")
                    vSQL = "Select Distinct OrderPID, OrderTime"
                    vSQL = vSQL & "  From OrderI i Left Join TBLINFO ti"
                    vSQL = vSQL & "    on i.TblName = ti.TblName"
                    vSQL = vSQL & "  Where OPDate = " & goFC.QuotDate(SalesReportDate)
                    vSQL = vSQL & "  AND ti.tbltype <> " & QuotStr(_T("收支")) & ""
                    rs = goFC.Execute(vSQL)
                    CountTbl = 0
                    Do While Not rs.EOF
                        CountTbl = CountTbl + 1
                        rs.MoveNext()
                    Loop
                    .FontSize = 10
                    OrderAmt3 = _T(" 點單數: ") & CountTbl
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                    .FontSize = 9 : .FontBold = False
                End If
                .Paragraph = ""
                moPrintForm.AddFGLine("")

                ' Returns are lines with a positive price and a negative quantity, and both sums
                ' are negated for display. Int floors before the negation, so a sum of -12.5
                ' becomes -13 and then 13.
                vSQL = "SELECT " & QuotStr(_T("退單")) & " as RType, Sum(Qty) as SumQty, Sum(Amt) as SumAmt"
                vSQL &= "  From ORDERI"
                vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL &= "   AND Price > 0 AND Qty < 0 "
                rs = goFC.Execute(vSQL)

                If Not rs.EOF Then
                    .FontSize = 10
                    .FontBold = True
                    Qty = ValFS(rs.Value("SumQty") & "") * -1
                    SumAmt = Int(Val(rs.Value("SumAmt") & "")) * -1
                    If Qty <> 0 Then
                        OrderAmt3 = _T(" 退單量: ") & Qty & _T(" / 金額: ") & FormatFS(SumAmt, gAmtFmt)
                        .Paragraph = OrderAmt3
                        moPrintForm.AddFGLine(OrderAmt3)
                    End If
                End If

                ' chkReturnList adds one row per returned line, showing its name, quantity and
                ' remark.
                If chkReturnList.Checked Then

                    .FontSize = 9
                    .FontBold = False
                    vSQL = ""
                    vSQL = vSQL & " SELECT i.* "
                    vSQL = vSQL & " FROM ORDERI i LEFT JOIN OCHECK c "
                    vSQL = vSQL & "      ON i.RefCheckno = c.Checkno "
                    vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(SalesReportDate)
                    vSQL = vSQL & "   AND ( i.Price > 0 AND i.Qty < 0 ) "

                    rs = goFC.Execute(vSQL)

                    If rs.EOF = False Then
                        OrderAmt1 = "<1400#>500#>800;"
                        RcptAmt = _T(" 品 項#數#備 註;")
                        .AddTable(OrderAmt1, "", RcptAmt)
                        moPrintForm.AddFGLine(RcptAmt)
                    End If
                    Do While Not rs.EOF
                        OrderAmt3 = ""
                        OrderAmt3 = OrderAmt3 & rs.Value("ItemName") & "#"
                        OrderAmt3 = OrderAmt3 & rs.Value("Qty") & "#"
                        OrderAmt3 = OrderAmt3 & rs.Value("Remark") & ";"
                        .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                        moPrintForm.AddFGLine(OrderAmt3)
                        rs.MoveNext()
                    Loop
                End If

                .FontSize = 10
                .FontBold = True
                ' The free-item amount is printed here whenever it is positive, whether or not
                ' chkFreeAmt2 added it into the base.
                If ItemFreeAmt > 0 Then
                    .Paragraph = ""
                    OrderAmt3 = _T("單品招待金額") & ": "
                    OrderAmt3 &= FormatFS(ItemFreeAmt, gAmtFmt)
                    .Paragraph = OrderAmt3
                    moPrintForm.AddFGLine(OrderAmt3)
                End If
                .CurrentY = .CurrentY + 100
                ' msDRPrintFreeAmtSum lists free value per department. The inner join to OCHECK
                ' counts only items tied to an existing check, and an empty RefKPType is labelled
                ' 其他.
                If msDRPrintFreeAmtSum = "Y" Then
                    vSQL = ""
                    vSQL = vSQL & "SELECT i.RefKPType as KPType, Sum(i.Qty) as SumQty, Sum(i.Price *     i.Qty) as SumAmt "
                    vSQL = vSQL & " From ( OrderI i inner Join Ocheck c on i.RefCheckNo = c.CheckNo )"
                    vSQL = vSQL & "       Left Join MenuItem mi "
                    vSQL = vSQL & "   ON i.TypeNo = mi.TypeNo and i.ItemName = mi.ItemName "
                    vSQL = vSQL & " Where c.OPDate = " & goFC.QuotDate(SalesReportDate)
                    vSQL = vSQL & "   AND ( i.RefKPType is NULL or i.RefKPType <> 'NI' )"
                    vSQL = vSQL & "   AND i.Amt = 0 "
                    vSQL = vSQL & "    AND i.Price > 0 "
                    vSQL = vSQL & " GROUP BY i.RefKPType"

                    rs = goFC.Execute(vSQL)
                    .FontSize = 10 : .FontBold = False
                    OrderAmt1 = "<1400#>1200;"
                    RcptAmt = _T("部門別招待#金額;")
                    If rs.EOF = False Then
                        .AddTable(OrderAmt1, "", RcptAmt)
                        moPrintForm.AddFGLine(RcptAmt)
                    End If

                    Line4 = 0
                    Do While Not rs.EOF
                        KPTYPE = rs.Value("KPtype") & ""
                        Qty = ValFS(rs.Value("SumQty") & "")
                        SumAmt = ValFS(rs.Value("SumAmt") & "")

                        If OrderI1Amt3 <= 0 Then
                            PayAmtAR = ""
                        Else
                            PayAmtAR = Int(SumAmt * 100 / OrderI1Amt3)
                        End If

                        If KPTYPE = "" Then
                            KPTPDSCP = _T("其他")
                        Else
                            If chkPrintItemCodeType.Checked Then
                                KPTPDSCP = KPTYPE & _T("部門")
                            ElseIf (GetCodeDscp("KPType", KPTYPE, KPTPDSCP) = False) Then
                                KPTPDSCP = KPTYPE & _T("部門")
                            Else
                                KPTPDSCP = KPTYPE & "-" & KPTPDSCP
                            End If
                        End If

                        Line4 = Line4 + SumAmt
                        OrderAmt3 = KPTPDSCP & "#"
                        OrderAmt3 = OrderAmt3 & FormatFS(SumAmt, gAmtFmt) & "#"

                        .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                        moPrintForm.AddFGLine(OrderAmt3)

                        rs.MoveNext()
                    Loop
                End If

                .FontSize = 9
                .FontBold = False
                ' Every free item (positive price, zero Amt) on the day's checks is then listed by
                ' name and remark with its total quantity, regardless of chkFreeAmt2.
                vSQL = ""
                vSQL = vSQL & " SELECT i.itemname, i.remark, sum(Qty) as Qty "
                vSQL = vSQL & " FROM ORDERI i LEFT JOIN OCHECK c "
                vSQL = vSQL & "      ON i.RefCheckno = c.Checkno "
                vSQL = vSQL & " Where c.OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL = vSQL & "   AND ( i.Price > 0 AND i.Amt = 0 ) "
                vSQL = vSQL & " Group By  i.ItemName , i.Remark"
                vSQL = vSQL & " Order By i.ItemName , i.Remark"
                rs = goFC.Execute(vSQL)

                If rs.EOF = False Then
                    OrderAmt1 = "<1400#>500#>800;"
                    RcptAmt = _T(" 品 項#數#備 註;")
                    .AddTable(OrderAmt1, "", RcptAmt)
                    moPrintForm.AddFGLine(RcptAmt)
                End If
                Do While Not rs.EOF
                    OrderAmt3 = ""
                    OrderAmt3 = OrderAmt3 & rs.Value("ItemName") & "#"
                    OrderAmt3 = OrderAmt3 & FormatFS(rs.Value("Qty") & "", "##0") & "#"
                    OrderAmt3 = OrderAmt3 & rs.Value("Remark") & ";"
                    .AddTable(OrderAmt1, RcptAmt, OrderAmt3, , , True)
                    moPrintForm.AddFGLine(OrderAmt3)
                    rs.MoveNext()
                Loop


                '品項銷售排行列印
                If mvDailyReportItemSum = "Y" Then
                    ' Item ranking and the invoice summary are handled by DailyReportItemSum and
                    ' DailyInvoiceSum, each behind its own Y setting.
                    Call DailyReportItemSum(SalesReportDate, "Y")
                End If

                If msDRInvoiceSum = "Y" Then
                    Call DailyInvoiceSum(SalesReportDate)
                End If


                ' This check count uses the same filter as the per-check average and is stored
                ' whichever average branch ran above.
                vSQL = "Select count(*) as CheckCnt from ocheck "
                vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL &= "   AND BillTime <> '' "
                vSQL &= "   AND CheckAmt >= 0 "
                vSQL &= "   AND DelMark <> 'X' "
                rs = goFC.Execute(vSQL)
                If rs.EOF Then
                    muDaySum.CheckCount = 0
                Else
                    muDaySum.CheckCount = ValFS(rs.Value("CheckCnt") & "")
                End If

                ' The table count covers billed orders that have a check number, excluding tables
                ' whose names start with 收支 or 支出.
                vSQL = "Select count(*) as TblCnt from orderh h "
                vSQL = vSQL & " Where h.OPDate = " & goFC.QuotDate(SalesReportDate)
                vSQL &= "   AND h.BillTime <> '' "
                vSQL &= "   AND h.CheckNo <> '' "
                vSQL = vSQL & "   AND not (h.TblName like " & QuotStr(_T("收支") & "%") & ")"
                vSQL = vSQL & "   AND not (h.TblName like " & QuotStr(_T("支出") & "%") & ")"
                rs = goFC.Execute(vSQL)
                If rs.EOF Then
                    muDaySum.TblCount = 0
                Else
                    muDaySum.TblCount = ValFS(rs.Value("TblCnt") & "")
                End If

                muDaySum.POSID = gPOSID
                muDaySum.UserID = gUserID
                ' GetSetting reads IDMENUTITLE from section ID of SYS, returning an empty string
                ' when the value is absent.
                lvCheckSA = GetSetting("SYS", "ID", "IDMENUTITLE", "")
                If lvCheckSA <> "APClient" Then
                    GoTo ExitSub
                End If
            End With
        End If

ExitSub:
        ' Resume Next before Exit Sub keeps an error raised on the way out from jumping back into
        ' the handler.
        On Error Resume Next
        Exit Sub

DefaultErrorHandler:
        ' ErrorProc receives the method name, and control then returns to ExitSub, so every path
        ' out of the method goes through the same exit.
        ErrorProc("DailySum58mm")
        GoTo ExitSub
        Resume Next
    End Sub

End Class
