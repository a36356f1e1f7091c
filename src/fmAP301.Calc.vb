Option Compare Text

Partial Public Class fmAP301

    ''' <summary>
    ''' The sums of the day's billed checks (BillTime not empty, not voided) that psWhere picks,
    ''' its values being the parameters from @p1 on: CheckAmt, Tax, Service, Discount, DeductAmt,
    ''' CashAmt, PayAmt1-4, OrderAmt, SaleAmt (OrderAmt + Service - Discount, the revenue),
    ''' CustTotal, CheckCnt.
    ''' </summary>
    Private Function SumChecks(ByVal pvOPDate As Object, ByVal psWhere As String, ParamArray pvParams() As Object) As FitsRS
        Dim lvParams As New List(Of Object) From {CVDate(pvOPDate)}
        lvParams.AddRange(pvParams)
        Return goFC.Query("select coalesce(sum(CheckAmt), 0) as CheckAmt, coalesce(sum(Tax), 0) as Tax," &
                          " coalesce(sum(Service), 0) as Service, coalesce(sum(Discount), 0) as Discount," &
                          " coalesce(sum(DeductAmt), 0) as DeductAmt, coalesce(sum(CashAmt), 0) as CashAmt," &
                          " coalesce(sum(PayAmt1), 0) as PayAmt1, coalesce(sum(PayAmt2), 0) as PayAmt2," &
                          " coalesce(sum(PayAmt3), 0) as PayAmt3, coalesce(sum(PayAmt4), 0) as PayAmt4," &
                          " coalesce(sum(OrderAmt), 0) as OrderAmt, coalesce(sum(OrderAmt + Service - Discount), 0) as SaleAmt," &
                          " coalesce(sum(CustTotal), 0) as CustTotal, count(*) as CheckCnt" &
                          " from OCheck c where c.OPDate = @p0 and c.BillTime <> '' and c.DelMark <> 'X' and " & psWhere, lvParams.ToArray)
    End Function

    ''' <summary>
    ''' Fills the outputs from SumChecks' row: check amount, tax, discount, net (check amount
    ''' less tax), service, deduction, revenue, guests and checks.
    ''' </summary>
    Private Sub TakeSums(ByVal rs As FitsRS, ByRef pvCheckAmt As Object, ByRef pvTaxAmt As Object, ByRef pvDiscount As Object,
                         ByRef pvNetAmt As Object, ByRef pvService As Object, ByRef pvDeductAmt As Object,
                         ByRef pvSaleAmt As Object, ByRef pvCustTotal As Object, ByRef pvCheckCnt As Object)
        pvCheckAmt = ValFS(rs("CheckAmt"))
        pvTaxAmt = ValFS(rs("Tax"))
        pvDiscount = ValFS(rs("Discount"))
        pvNetAmt = pvCheckAmt - pvTaxAmt
        pvService = ValFS(rs("Service"))
        pvDeductAmt = ValFS(rs("DeductAmt"))
        pvSaleAmt = ValFS(rs("SaleAmt"))
        pvCustTotal = CInt(ValFS(rs("CustTotal")))
        pvCheckCnt = CInt(ValFS(rs("CheckCnt")))
    End Sub

    ''' <summary>One terminal's checks of the day: revenue pvSaleAmt and guests pvCustTotal, with the other sums.</summary>
    Private Sub CalcPOSSales(ByVal pvOPDate As Object, ByVal pvPOSID As Object, ByRef pvCheckAmt As Object, ByRef pvTaxAmt As Object,
                             ByRef pvDiscount As Object, ByRef pvNetAmt As Object, ByRef pvService As Object,
                             ByRef pvDeductAmt As Object, ByRef pvSaleAmt As Object, ByRef pvCustTotal As Object)
        Dim lvCnt As Object = 0
        TakeSums(SumChecks(pvOPDate, "c.POSID = @p1", pvPOSID & ""), pvCheckAmt, pvTaxAmt, pvDiscount, pvNetAmt, pvService, pvDeductAmt, pvSaleAmt, pvCustTotal, lvCnt)
    End Sub

    ''' <summary>
    ''' One shift's checks of the day (of one terminal too when pvPOSID is given): revenue,
    ''' guests and revenue per guest, net, payments by other pay types (pvOtherPay), checks and service.
    ''' </summary>
    Private Sub CalcDailySales(ByVal pvOPDate As Object, ByVal pvShiftID As Object, ByRef pvCheckAmt As Object, ByRef pvNetAmt As Object,
                               ByRef pvDiscount As Object, ByRef pvOtherPay As Object, ByRef pvDeductAmt As Object,
                               ByRef pvSaleAmt As Object, ByRef pvCustTotal As Object, ByRef pvCustAmt As Object,
                               Optional ByVal pvPOSID As Object = "", Optional ByRef pvCheckCnt As Object = 0, Optional ByRef pvService As Object = 0)
        Dim rs As FitsRS = SumChecks(pvOPDate, "c.ShiftID = @p1 and (@p2 = '' or c.POSID = @p2)", pvShiftID & "", pvPOSID & "")
        Dim lvTax As Object = 0
        TakeSums(rs, pvCheckAmt, lvTax, pvDiscount, pvNetAmt, pvService, pvDeductAmt, pvSaleAmt, pvCustTotal, pvCheckCnt)
        pvOtherPay = pvCheckAmt - ValFS(rs("CashAmt")) - ValFS(rs("PayAmt1")) - ValFS(rs("PayAmt2")) -
                     ValFS(rs("PayAmt3")) - ValFS(rs("PayAmt4")) - pvDeductAmt
        pvCustAmt = IIf(pvCustTotal > 0, pvSaleAmt / pvCustTotal, 0)
    End Sub

    ''' <summary>
    ''' The checks of one table type (TblInfo.TblType of the check's table) of the day, of one
    ''' shift and terminal when they are given: revenue, guests and checks, with the other sums.
    ''' </summary>
    Private Sub CalcTblSales(ByVal pvOPDate As Object, ByVal pvShiftID As Object, ByVal pvTblType As Object,
                             ByRef pvCheckAmt As Object, ByRef pvTaxAmt As Object, ByRef pvDiscount As Object,
                             ByRef pvNetAmt As Object, ByRef pvService As Object, ByRef pvDeductAmt As Object,
                             ByRef pvSaleAmt As Object, ByRef pvCustTotal As Object, ByRef pvCheckCnt As Object,
                             ByRef pvServiceAmt As Object, ByVal pvPOSID As Object)
        Dim rs As FitsRS = SumChecks(pvOPDate, "(@p1 = '' or c.ShiftID = @p1) and (@p2 = '' or c.POSID = @p2)" &
                                     " and exists (select 1 from TblInfo t where t.TblNo = c.TblNo and t.TblType = @p3)",
                                     pvShiftID & "", pvPOSID & "", pvTblType & "")
        TakeSums(rs, pvCheckAmt, pvTaxAmt, pvDiscount, pvNetAmt, pvService, pvDeductAmt, pvSaleAmt, pvCustTotal, pvCheckCnt)
        pvServiceAmt = pvService
    End Sub

    ''' <summary>The checks billed between pvTimeB and pvTimeE (HH:mm, both included): revenue, guests and checks.</summary>
    Private Sub CalcTimeSales(ByVal pvOPDate As Object, ByVal pvTimeB As Object, ByVal pvTimeE As Object,
                              ByRef pvCheckAmt As Object, ByRef pvTaxAmt As Object, ByRef pvDiscount As Object,
                              ByRef pvNetAmt As Object, ByRef pvService As Object, ByRef pvDeductAmt As Object,
                              ByRef pvSaleAmt As Object, ByRef pvCustTotal As Object, ByRef pvCheckCnt As Object)
        Dim rs As FitsRS = SumChecks(pvOPDate, "substr(c.BillTime, 1, 5) between @p1 and @p2", pvTimeB & "", pvTimeE & "")
        TakeSums(rs, pvCheckAmt, pvTaxAmt, pvDiscount, pvNetAmt, pvService, pvDeductAmt, pvSaleAmt, pvCustTotal, pvCheckCnt)
    End Sub

    ''' <summary>
    ''' One zone (table type; "" for checks whose table has no type) of the day: tables (checks),
    ''' guests, consumption, complimentary items at menu price, service, price discounts
    ''' (negative-price lines), discount, net, tax collected, deductions, the rest collected (the
    ''' check amount being net + tax - deductions + the rest), check amount, cash, pay types 1-4
    ''' and others. Merged bills (併桌結帳) are listed in pFG (check, count of its tables in
    ''' OrderH, amount) below a row 0 of no bill, and counted in pvMerged.
    ''' </summary>
    Private Sub CalcTblType(ByVal pvOPDate As Object, ByVal pvTblType As Object, ByVal pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic,
                            ByRef pvTables As Object, ByRef pvGuests As Object, ByRef pvSaleAmt As Object, ByRef pvFreeAmt As Object,
                            ByRef pvSvcAmt As Object, ByRef pvPriceOff As Object, ByRef pvDiscount As Object, ByRef pvNetAmt As Object,
                            ByRef pvTaxAmt As Object, ByRef pvDeductAmt As Object, ByRef pvRestAmt As Object, ByRef pvCheckAmt As Object,
                            ByRef pvCash As Object, ByRef pvPay1 As Object, ByRef pvPay2 As Object, ByRef pvPay3 As Object,
                            ByRef pvPay4 As Object, ByRef pvOther As Object, ByRef pvMerged As Object)
        Dim lsZone As String = "coalesce((select max(t.TblType) from TblInfo t where t.TblNo = c.TblNo), '') = @p1"
        Dim rs As FitsRS = SumChecks(pvOPDate, lsZone, pvTblType & "")
        pvTables = CInt(ValFS(rs("CheckCnt")))
        pvGuests = CInt(ValFS(rs("CustTotal")))
        pvSaleAmt = ValFS(rs("OrderAmt"))
        pvSvcAmt = ValFS(rs("Service"))
        pvDiscount = ValFS(rs("Discount"))
        pvTaxAmt = ValFS(rs("Tax"))
        pvDeductAmt = ValFS(rs("DeductAmt"))
        pvCheckAmt = ValFS(rs("CheckAmt"))
        pvCash = ValFS(rs("CashAmt"))
        pvPay1 = ValFS(rs("PayAmt1")) : pvPay2 = ValFS(rs("PayAmt2"))
        pvPay3 = ValFS(rs("PayAmt3")) : pvPay4 = ValFS(rs("PayAmt4"))
        pvOther = pvCheckAmt - pvCash - pvPay1 - pvPay2 - pvPay3 - pvPay4 - pvDeductAmt

        Dim lvParams() As Object = {CVDate(pvOPDate), pvTblType & ""}
        rs = goFC.Query("select coalesce(sum(case when i.Price = 0 then i.Qty * coalesce(m.Price1, 0) else 0 end), 0) as FreeAmt," &
                        " coalesce(sum(case when i.Amt < 0 then -i.Amt else 0 end), 0) as PriceOff" &
                        " from OrderI i join OCheck c on c.CheckNo = i.CheckNo and c.OPDate = i.OPDate" &
                        " left join MenuItem m on m.TypeNo = i.TypeNo and m.ItemNo = i.ItemNo" &
                        " where c.OPDate = @p0 and c.BillTime <> '' and c.DelMark <> 'X' and " & lsZone, lvParams)
        pvFreeAmt = ValFS(rs("FreeAmt"))
        pvPriceOff = ValFS(rs("PriceOff"))
        pvNetAmt = pvSaleAmt + pvSvcAmt - pvPriceOff - pvDiscount
        pvRestAmt = pvCheckAmt - pvNetAmt - pvTaxAmt + pvDeductAmt

        pvMerged = 0
        If pFG.Rows = 0 Then pFG.AddItem("")
        rs = goFC.Query("select c.CheckNo, (select count(distinct h.TblName) from OrderH h where h.CheckNo = c.CheckNo) as Tables, c.CheckAmt" &
                        " from OCheck c where c.OPDate = @p0 and c.BillTime <> '' and c.DelMark <> 'X'" &
                        " and c.Remark = '併桌結帳' and " & lsZone & " order by c.CheckNo", lvParams)
        Do Until rs.EOF
            pFG.AddItem(rs("CheckNo") & vbTab & rs("Tables") & vbTab & rs("CheckAmt"))
            pvMerged += 1
            rs.MoveNext()
        Loop
    End Sub

    ''' <summary>
    ''' The day's production figures: pvProdAmt the products sold at production price
    ''' (ProdRpt SaleQty x Price), pvPriceDiff what they sold for above it, pvFirmAmt the sales of
    ''' items not produced (non-production departments) and pvFirmAdj their returns (negative
    ''' lines), pvTotalAmt all of them; pFG gets a row (item, sold, at price, difference) for each
    ''' product whose sales differ from its production price.
    ''' </summary>
    Private Sub CalcProdDiffAmt(ByVal pvOPDate As Object, ByVal pFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic,
                                ByRef pvTotalAmt As Object, ByRef pvProdAmt As Object, ByRef pvPriceDiff As Object,
                                ByRef pvFirmAmt As Object, ByRef pvFirmAdj As Object)
        Dim ldDate As Date = CVDate(pvOPDate)
        Dim rs As FitsRS = goFC.Query("select p.ItemName, sum(p.SaleQty * p.Price) as ProdAmt," &
                                      " coalesce((select sum(i.Amt) from OrderI i where i.OPDate = @p0 and i.ItemName = p.ItemName), 0) as SoldAmt" &
                                      " from ProdRpt p where p.ProdDate = @p0 group by p.ItemName order by p.ItemName", ldDate)
        pvProdAmt = 0 : pvPriceDiff = 0
        pFG.Rows = pFG.FixedRows
        If pFG.Cols < 4 Then pFG.Cols = 4
        Do Until rs.EOF
            Dim ldProd As Double = ValFS(rs("ProdAmt")), ldSold As Double = ValFS(rs("SoldAmt"))
            pvProdAmt += ldProd
            pvPriceDiff += ldSold - ldProd
            If ldSold <> ldProd Then pFG.AddItem(rs("ItemName") & vbTab & ldSold & vbTab & ldProd & vbTab & (ldSold - ldProd))
            rs.MoveNext()
        Loop
        rs = goFC.Query("select coalesce(sum(case when i.Amt >= 0 then i.Amt else 0 end), 0) as FirmAmt," &
                        " coalesce(sum(case when i.Amt < 0 then i.Amt else 0 end), 0) as FirmAdj" &
                        " from OrderI i where i.OPDate = @p0 and not exists (select 1 from ProdRpt p where p.ProdDate = @p0 and p.ItemName = i.ItemName)", ldDate)
        pvFirmAmt = ValFS(rs("FirmAmt"))
        pvFirmAdj = ValFS(rs("FirmAdj"))
        pvTotalAmt = pvProdAmt + pvPriceDiff + pvFirmAmt + pvFirmAdj
    End Sub

    ''' <summary>
    ''' Compares each billed check of the day with its valid invoices; False when any differs,
    ''' with psMsg listing them (check: paid / invoiced).
    ''' </summary>
    Private Function InvAmtCheck(ByVal pvOPDate As Object, ByRef psMsg As String) As Boolean
        Dim rs As FitsRS = goFC.Query("select c.CheckNo, c.CheckAmt, coalesce(v.InvAmt, 0) as InvAmt from OCheck c" &
                                      " left join (select CheckNo, sum(InvAmt) as InvAmt from Invoice where OPDate = @p0 and DelMark = ''" &
                                      " group by CheckNo) v on v.CheckNo = c.CheckNo" &
                                      " where c.OPDate = @p0 and c.BillTime <> '' and c.DelMark = ''" &
                                      " and c.CheckAmt <> coalesce(v.InvAmt, 0) order by c.CheckNo", CVDate(pvOPDate))
        psMsg = ""
        Do Until rs.EOF
            psMsg &= IIf(psMsg = "", "", vbCrLf) & rs("CheckNo") & ": " & FormatFS(rs("CheckAmt"), gAmtFmt) & " / " & FormatFS(rs("InvAmt"), gAmtFmt)
            rs.MoveNext()
        Loop
        Return psMsg = ""
    End Function

    ''' <summary>
    ''' Lists in psMsg the billed checks of the report's day (txtDateB) whose amount is not
    ''' OrderAmt + Service - Discount + Tax - DeductAmt, with the difference.
    ''' </summary>
    Private Sub FindBalanceError(ByRef psMsg As Object)
        Dim rs As FitsRS = goFC.Query("select CheckNo, CheckAmt - (OrderAmt + Service - Discount + Tax - DeductAmt) as Diff from OCheck" &
                                      " where OPDate = @p0 and BillTime <> '' and DelMark <> 'X' and CheckAmt <> OrderAmt + Service - Discount + Tax - DeductAmt" &
                                      " order by CheckNo", CVDate(txtDateB.Text))
        psMsg = ""
        Do Until rs.EOF
            psMsg &= IIf(psMsg = "", "", " ") & "[" & rs("CheckNo") & "]" & FormatFS(rs("Diff"), gAmtFmt)
            rs.MoveNext()
        Loop
    End Sub
End Class
