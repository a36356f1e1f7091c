' Prints the payment summary of a 58mm daily slip for one operating date. It walks every check in
' OCHECK for the date that has a BillTime, in CheckNo order, and adds up cash, four main payment
' slots, split payments and other pay codes, and may list changed or cancelled checks along the
' way. Each printed row goes both to the moPrintForm.vsp table and, through AddFGLine, to the
' form's grid, so the two stay in step. Totals are also appended to mvAR01SendBuf and to fgSlip.
' Later sections add expenses, optional discount and price-cap breakdowns, the date's log entries
' and a signature. Option Compare Text makes every = test, Select Case and InStr here
' case-insensitive, so "x" matches "X".
Option Compare Text

Partial Public Class fmAP301
    Inherits Form

    Private Sub PrintPaySum58mm(ByVal pvOPDate, ByVal pvStoreID)

        Dim oRS As FitsRS, loRS As FitsRS, loRS2 As FitsRS
        Dim lcBillTime As String, lcCheckNo As String
        Dim lnCustTotal As Integer, lcCheckDate As String
        Dim lnOrderAmt As Decimal, lnCheckAmt As Decimal, lnCashAmt As Decimal
        Dim lnPayAmt1 As Decimal, lnPayAmt2 As Decimal, lnPayAmt3 As Decimal, lnPayAmt4 As Decimal
        Dim lctmpStr As Object, lcFormat As String, lcHeader As String
        Dim lnCountDay As Integer, lnSumDay As Integer, lnCountNight As Integer, lnSumNight As Integer
        Dim lvMark As Object, lvNICnt As Object, lvNISum As Object
        Dim lvCntDay As Object, lvSumDay As Object, lvCntNight As Object, lvSumNight As Object
        Dim lvCntP1 As Object, lvCntP2 As Object, lvCntP3 As Object, lvCntP4 As Object
        Dim lvCntPX As Object, lcDelMark As Object, lvDiscSum As Object, lvDiscCnt As Object
        Dim lvCntPO As Object, lvOPDate As Object, lvDate As Object
        Dim lnPayAmt As Decimal, lnITotal As Decimal, lvTotalCnt As Integer, lnTotalCustCnt As Integer, lnTotalAmt As Decimal
        Dim lnTotalDayCashAmt As Decimal, lnTotalNightCashAmt As Decimal
        Dim lnSumDayCash As Decimal, lnSumNightCash As Decimal, lnSumP1 As Decimal, lnSumP2 As Decimal, lnSumP3 As Decimal, lnSumP4 As Decimal, lcSumPX As Decimal
        Dim lnService As Decimal, lnTax As Decimal, lnDiscount As Decimal, lcPayType As String, lcPayDscp As String
        Dim lnSumDiscount As Decimal, lnDiscCount As Decimal, lnITotal1 As Decimal, lnDisc1 As Decimal
        Dim lcRemark As String, lnPayTypeAmt As Decimal, lcDscp As String
        Dim lnTotalService As Decimal, lnTotalDiscount As Decimal, lnTotalTax As Decimal, lnInvAmt As Decimal
        Dim lcPriceCap As String, lcPriceCapList As String, lvPriceCnt As Object, lvPriceSum As Object
        ' Any runtime error jumps to ErrorHandler, which reports and exits; rows already added to
        ' the printer and grid stay there.
        On Error GoTo ErrorHandler
        Dim tcSlip As String
        tcSlip = ""
        ' The WriteSlip parameter is only tested later against "HOLA", to decide whether split
        ' payments also raise the per-slot counts.
        If goFC.GetParamValue("WriteSlip", tcSlip) = False Then
            tcSlip = ""
        Else
            tcSlip = UCase(tcSlip)
        End If
        lvOPDate = pvOPDate

        ' Two columns, the first left-aligned and 1600 wide, the second right-aligned and 1100
        ' wide; '#' separates cells and ';' ends a row, the same separators every row string below
        ' uses.
        lcFormat = "<1600#>1100;"
        lcHeader = _T("帳單異動#備 註;")
        lvMark = Nothing : lvNICnt = Nothing : lvNISum = Nothing
        lvCntDay = Nothing : lvSumDay = Nothing
        lvCntNight = Nothing : lvSumNight = Nothing
        lvCntP1 = Nothing : lvCntP2 = Nothing : lvCntP3 = Nothing : lvCntP4 = Nothing
        lvCntPX = Nothing : lcDelMark = Nothing
        lvDiscSum = Nothing : lvDiscCnt = Nothing

        lnTotalDayCashAmt = 0 : lnTotalNightCashAmt = 0
        lnSumDayCash = 0 : lnSumNightCash = 0
        lnSumP1 = 0 : lnSumP2 = 0 : lnSumP3 = 0 : lnSumP4 = 0 : lcSumPX = 0
        lnTotalCustCnt = 0
        lnTotalAmt = 0 : lnITotal = 0 : lnITotal1 = 0 : lnDisc1 = 0
        lnTotalService = 0 : lnTotalDiscount = 0 : lnTotalTax = 0

        lnSumDiscount = 0 : lnDiscCount = 0
        lvDiscCnt = 0 : lvDiscSum = 0

        '依付款分類小計
        bmADODB.vSQL = " SELECT  CheckNo, BillTime, CheckDate " &
                      ", OrderAmt, CustTotal, CheckAmt, CashAmt " &
                      ",  PayAmt1, PayAmt2, PayAmt3, PayAmt4 " &
                      ", Service,Discount,Tax,PayType " &
                      ", (CheckAmt-CashAmt) as PayTypeAmt, Remark, DelMark " &
                      "  From OCHECK "
        ' Only checks with a non-empty BillTime are read. CheckNo order fixes the order of the
        ' change list.
        bmADODB.vSQL = bmADODB.vSQL & " Where OPDate = " & goFC.QuotDate(lvOPDate)
        bmADODB.vSQL = bmADODB.vSQL & "   AND BillTime <> ''"
        bmADODB.vSQL = bmADODB.vSQL & "  ORDER BY CheckNo "
        oRS = goFC.Execute(bmADODB.vSQL)
        ' With no checks, a past date exits without printing anything. The current operating date
        ' (gOPDate) goes on and prints a summary of zeros plus the log and signature.
        If (oRS.EOF) Then
            If lvOPDate <> gOPDate Then GoTo ExitProc
        End If

        ' The late-bound Object counters must start at 0 here, because they are used in arithmetic
        ' below. lvMark counts changed checks and also decides whether a change row opens its
        ' table.
        lnCustTotal = 0 : lnOrderAmt = 0 : lnCustTotal = 0 : lnCheckAmt = 0 : lnCashAmt = 0
        lnPayAmt1 = 0 : lnPayAmt2 = 0 : lnPayAmt3 = 0 : lnPayAmt4 = 0
        lnService = 0 : lnDiscount = 0 : lnTax = 0

        lnSumDiscount = 0 : lnDiscCount = 0
        lcRemark = "" : lcPayType = "" : lcPayDscp = "" : lnPayTypeAmt = 0
        lvNISum = 0 : lvNICnt = 0 : lvCntDay = 0 : lvCntPX = 0 : lvCntPO = 0
        lvCntP1 = 0 : lvCntP2 = 0 : lvCntP3 = 0 : lvCntP4 = 0 : lcSumPX = 0 : lnTotalAmt = 0
        lnITotal = 0 : lnITotal1 = 0 : lnDisc1 = 0
        lnSumDayCash = 0 : lnSumNightCash = 0
        lnSumP1 = 0 : lnSumP2 = 0 : lnSumP3 = 0 : lnSumP4 = 0
        lnTotalService = 0 : lnTotalDiscount = 0 : lnTotalTax = 0
        lnInvAmt = 0 : lvMark = 0
        lcPriceCap = "" : lcPriceCapList = ""

        'SET 總筆數
        While Not oRS.EOF
            ' Appending "" turns a null field into an empty string before ValFS or any string
            ' compare sees it.
            lcBillTime = oRS("BillTime") & ""
            lcCheckNo = oRS("CheckNo") & ""
            lnCustTotal = ValFS(oRS("CustTotal") & "")
            lcCheckDate = oRS("CheckDate") & ""
            lnOrderAmt = ValFS(oRS("OrderAmt") & "")
            lnService = ValFS(oRS("Service") & "")
            lnDiscount = ValFS(oRS("Discount") & "")
            lnTax = ValFS(oRS("Tax") & "")
            lnCheckAmt = ValFS(oRS("CheckAmt") & "")
            lnCashAmt = ValFS(oRS("CashAmt") & "")
            lnPayAmt1 = ValFS(oRS("PayAmt1") & "")
            lnPayAmt2 = ValFS(oRS("PayAmt2") & "")
            lnPayAmt3 = ValFS(oRS("PayAmt3") & "")
            lnPayAmt4 = ValFS(oRS("PayAmt4") & "")
            lcPayType = oRS("PayType") & ""
            lcDelMark = oRS("DelMark") & ""

            If lnDiscount <> 0 Then
                lvDiscCnt = lvDiscCnt + lnDiscount
                lvDiscSum = lvDiscSum + 1
            End If

            lcPayDscp = ""
            ' An empty or "-" pay type skips the code lookup, and lcPayDscp stays empty.
            If lcPayType = "" Or lcPayType = "-" Then

            Else
                ' 付款方式
                bmADODB.vSQL = "SELECT * FROM xxCODE "
                ' On Postgres the CodeType match is done on upper-case text. Other databases
                ' compare against 'PayType' as written.
                If goFC.Dscp = DBType.Postgres Then
                    bmADODB.vSQL = bmADODB.vSQL & " WHERE upper(CodeType) = 'PAYTYPE' "
                Else
                    bmADODB.vSQL = bmADODB.vSQL & " WHERE CodeType = 'PayType' "
                End If
                bmADODB.vSQL = bmADODB.vSQL & "   AND Code = " & QuotStr(lcPayType)
                loRS = goFC.Execute(bmADODB.vSQL)
                ' If the code is not in xxCODE, the description stays empty.
                If loRS.EOF = False Then lcPayDscp = loRS("Dscp") & ""
            End If
            ' PayTypeAmt is computed in the query as CheckAmt minus CashAmt.
            lnPayTypeAmt = ValFS(oRS("PayTypeAmt") & "")
            lcRemark = oRS("Remark") & ""

            ' Every invoice of the check is visited. Only rows with an empty DelMark add to
            ' lnInvAmt, which is never reset between checks, so it runs across the whole date.
            bmADODB.vSQL = "SELECT * FROM INVOICE "
            bmADODB.vSQL = bmADODB.vSQL & " WHERE CheckNo = " & QuotStr(lcCheckNo)
            loRS2 = goFC.Execute(bmADODB.vSQL)
            While Not loRS2.EOF
                If loRS2("DelMark") & "" = "" Then
                    lnInvAmt = lnInvAmt + ValFS(loRS2("InvAmt") & "")
                End If
                ' Each invoice number is appended to the remark, including deleted invoices. For
                ' example, an empty remark with invoices A and B becomes "/A", then "/A" CRLF
                ' "/B", because the remark is no longer empty for the second one.
                If lcRemark <> "" Then
                    lcRemark = lcRemark & vbCrLf & "/" & loRS2("InvNo")
                Else
                    lcRemark = lcRemark & "/" & loRS2("InvNo")
                End If
                loRS2.MoveNext()
            End While
            ' The change list is built only when chkTotalOnly is checked. chkNoCheckUpdList only
            ' hides the rows; lvMark still counts them.
            If chkTotalOnly.Checked Then
                ' For a deleted check, the row reads 作廢 when the remark starts with it and 取消
                ' otherwise. The remark tested already carries any appended invoice numbers, so an
                ' empty remark with invoices starts with "/" and gives 取消.
                If lcDelMark = "X" Then
                    If chkNoCheckUpdList.Checked = False Then
                        If LeftFS(lcRemark, 2) = _T("作廢") Then
                            lcDscp = lcCheckNo & "#" & _T("作廢") & ";"
                        Else
                            lcDscp = lcCheckNo & "#" & _T("取消") & ";"        '取消,折讓,作廢
                        End If

                        ' The first changed check opens the table with lcHeader. Later checks use
                        ' the "", "", True call shape, the same one used below for follow-on rows.
                        If lvMark = 0 Then
                            moPrintForm.vsp.AddTable(lcFormat, lcHeader, lcDscp)
                            moPrintForm.AddFGLine(lcDscp)
                        Else
                            moPrintForm.vsp.AddTable(lcFormat, lcHeader, lcDscp, "", "", True)
                            moPrintForm.AddFGLine(lcDscp)
                        End If
                    End If
                    lvMark = lvMark + 1
                    ' A deleted check jumps past all totals, so it adds to no sum or count.
                    GoTo NextCheck
                Else
                    ' A non-deleted check whose number is 12 characters long and contains a hyphen
                    ' is listed with its CheckAmt and counted in lvMark. It still falls through
                    ' into the totals below.
                    If Len(lcCheckNo) = 12 And InStr(1, lcCheckNo, "-", vbTextCompare) > 0 Then
                        If chkNoCheckUpdList.Checked = False Then
                            lcDscp = lcCheckNo & "#" & lnCheckAmt & ";"
                            If lvMark = 0 Then
                                moPrintForm.vsp.AddTable(lcFormat, lcHeader, lcDscp)
                                moPrintForm.AddFGLine(lcDscp)
                            Else
                                moPrintForm.vsp.AddTable(lcFormat, lcHeader, lcDscp, "", "", True)
                                moPrintForm.AddFGLine(lcDscp)
                            End If
                        End If
                        lvMark = lvMark + 1
                    End If
                End If
            End If

            ' Deleted checks reach this test only when chkTotalOnly is unchecked, and are excluded
            ' from the totals here.
            If lcDelMark = "X" Then
            Else
                lnCountDay = lnCountDay + 1
                lnITotal = lnITotal + lnOrderAmt
                lnTotalCustCnt = lnTotalCustCnt + lnCustTotal
                lnTotalAmt = lnTotalAmt + lnCheckAmt
                ' Cash from every counted check goes into lnTotalDayCashAmt. That is the amount
                ' printed on the 收銀現金 row and written to the slip and the send buffer.
                lnTotalDayCashAmt = lnTotalDayCashAmt + lnCashAmt
                lnTotalService = lnTotalService + lnService
                lnTotalDiscount = lnTotalDiscount + lnDiscount
                lnTotalTax = lnTotalTax + lnTax

                ' The NI amount is the sum of this check's Orderi rows marked RefKPType NI, capped
                ' at PayAmt3. For example, an NI sum of 500 with PayAmt3 = 300 adds 300. The
                ' aggregate query always returns one row, so it is read without an EOF test.
                If chkPayType3NI.Checked Then
                    ' Get NI Amount
                    bmADODB.vSQL = "Select Sum(Amt) as SumAmt From Orderi"
                    bmADODB.vSQL = bmADODB.vSQL & " Where OPDate = " & goFC.QuotDate(lvOPDate)
                    bmADODB.vSQL = bmADODB.vSQL & "   AND RefCheckNo = " & QuotStr(lcCheckNo)
                    bmADODB.vSQL = bmADODB.vSQL & "   AND RefKPType = 'NI' "
                    loRS2 = goFC.Execute(bmADODB.vSQL)
                    lvNISum = ValFS(loRS2("SumAmt") & "")
                    If lvNISum > lnPayAmt3 Then lvNISum = lnPayAmt3
                    lvNICnt = lvNICnt + lvNISum
                End If

                ' Pay type "" is cash only, so it counts the check but adds no amount; the cash is
                ' already in lnTotalDayCashAmt. Types 1–4 put the non-cash part into their slot:
                ' CheckAmt 1000, CashAmt 200 and type "2" add 800 to lnSumP2 and 1 to lvCntP2.
                Select Case lcPayType
                    Case "" '現金
                        If lnCashAmt > 0 Then lvCntDay = lvCntDay + 1
                    Case "1" : lnSumP1 = lnSumP1 + (lnCheckAmt - lnCashAmt) : lvCntP1 = lvCntP1 + 1
                    Case "2" : lnSumP2 = lnSumP2 + (lnCheckAmt - lnCashAmt) : lvCntP2 = lvCntP2 + 1
                    Case "3" : lnSumP3 = lnSumP3 + (lnCheckAmt - lnCashAmt) : lvCntP3 = lvCntP3 + 1
                    Case "4" : lnSumP4 = lnSumP4 + (lnCheckAmt - lnCashAmt) : lvCntP4 = lvCntP4 + 1
                    ' A split payment ("X") adds each PayAmtN to its own slot but raises only
                    ' lvCntPX. The per-slot counts go up only when WriteSlip is HOLA and that part
                    ' is positive.
                    Case "X" : lnSumP1 = lnSumP1 + lnPayAmt1
                        lnSumP2 = lnSumP2 + lnPayAmt2
                        lnSumP3 = lnSumP3 + lnPayAmt3
                        lnSumP4 = lnSumP4 + lnPayAmt4
                        lvCntPX = lvCntPX + 1
                        If tcSlip = "HOLA" Then
                            If lnCashAmt > 0 Then lvCntDay = lvCntDay + 1
                            If lnPayAmt1 > 0 Then lvCntP1 = lvCntP1 + 1
                            If lnPayAmt2 > 0 Then lvCntP2 = lvCntP2 + 1
                            If lnPayAmt3 > 0 Then lvCntP3 = lvCntP3 + 1
                            If lnPayAmt4 > 0 Then lvCntP4 = lvCntP4 + 1
                        End If
                    ' Any other code is gathered in lcSumPX and lvCntPO. Those amounts are printed
                    ' further down from a separate grouped query, not from these sums.
                    Case Else : lcSumPX = lcSumPX + (lnCheckAmt - lnCashAmt) : lvCntPO = lvCntPO + 1
                End Select

                If lcPayType <> "" And lnCashAmt > 0 Then
                    If lnCashAmt > 0 Then lcPayDscp = lcPayDscp & _T("+現金") & lnCashAmt
                End If
            End If
NextCheck:
            oRS.MoveNext()
        End While

        '帳單異動筆數
        If lvMark > 0 Then
            lctmpStr = " *" & _T("帳單異動筆數") & ": " & lvMark & vbCrLf
            mvAR01SendBuf = mvAR01SendBuf & lctmpStr & vbCrLf
        End If

        Dim lvCnt As Object, lvCCnt As Object, lvCSum As Object

        With moPrintForm.vsp
            '支出記錄
            .TextAlign = CType(6, VSPrinter8Lib.TextAlignSettings)
            lvCSum = 0
            ' Expenses are Orderi items whose ItemName starts with 支出. The join to OCHECK keeps
            ' only items on checks with a BillTime. lvCSum stays 0 when no row comes back.
            bmADODB.vSQL = "SELECT Count(i.ItemName) as CountExpense, Sum(i.Amt) as SumExpense "
            bmADODB.vSQL = bmADODB.vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c ON i.Refcheckno = c.checkno "
            bmADODB.vSQL = bmADODB.vSQL & "  Where i.OPDate = " & goFC.QuotDate(lvOPDate)
            bmADODB.vSQL = bmADODB.vSQL & "  AND i.ItemName like " & QuotStr(_T("支出") & "%")
            bmADODB.vSQL = bmADODB.vSQL & "  AND c.BillTime <> '' "
            oRS = goFC.Execute(bmADODB.vSQL)
            If oRS.EOF = False Then
                lvCnt = ValFS(oRS("CountExpense") & "")
                lvCSum = ValFS(oRS("SumExpense") & "")
            End If
            If lvCSum <> 0 Then
            End If
            .FontSize = 10 : .FontBold = True
            ' The 100-unit gap on the page is matched by an empty grid line, which keeps the grid
            ' in line with the printout.
            .CurrentY = .CurrentY + 100
            moPrintForm.AddFGLine("")

            '依付款方式加總
            .TextAlign = CType(6, VSPrinter8Lib.TextAlignSettings)
            Dim lvMainPayType1 As String = "", lvMainPayType2 As String = "", lvMainPayType3 As String = "", lvMainPayType4 As String = ""
            ' The four names returned here label slots 1 to 4. An empty name lets a slot with zero
            ' count and zero sum be left out.
            Call bmBK3.getMainPayType(lvMainPayType1, lvMainPayType2, lvMainPayType3, lvMainPayType4)

            ' Three columns: label, count and amount.
            lcFormat = "<1100#>700#>900;"
            lctmpStr = _T("收銀現金") & "#" & lvCntDay & _T("筆") & "#" & FormatFS(lnTotalDayCashAmt, gAmtFmt)
            .AddTable(lcFormat, "", lctmpStr & ";")
            moPrintForm.AddFGLine(lctmpStr)

            ' A slot row is skipped only when its count, sum and name are all empty or zero, so a
            ' named slot prints even with nothing taken.
            If lvCntP1 = 0 And lnSumP1 = 0 And lvMainPayType1 = "" Then
            Else
                lctmpStr = lvMainPayType1 & "#" & lvCntP1 & _T("筆") & "#" & FormatFS(lnSumP1, gAmtFmt)
                .AddTable(lcFormat, "", lctmpStr & ";")
                moPrintForm.AddFGLine(lctmpStr)
            End If
            If lvCntP2 = 0 And lnSumP2 = 0 And lvMainPayType2 = "" Then
            Else
                lctmpStr = lvMainPayType2 & "#" & lvCntP2 & _T("筆") & "#" & FormatFS(lnSumP2, gAmtFmt)
                .AddTable(lcFormat, "", lctmpStr & ";")
                moPrintForm.AddFGLine(lctmpStr)
            End If
            If lvCntP3 = 0 And lnSumP3 = 0 And lvMainPayType3 = "" Then
            Else
                lctmpStr = lvMainPayType3 & "#" & lvCntP3 & _T("筆") & "#" & FormatFS(lnSumP3, gAmtFmt)
                .AddTable(lcFormat, "", lctmpStr & ";")
                moPrintForm.AddFGLine(lctmpStr)
            End If
            If lvCntP4 = 0 And lnSumP4 = 0 And lvMainPayType4 = "" Then
            Else
                lctmpStr = lvMainPayType4 & "#" & lvCntP4 & _T("筆") & "#" & FormatFS(lnSumP4, gAmtFmt)
                .AddTable(lcFormat, "", lctmpStr & ";")
                moPrintForm.AddFGLine(lctmpStr)
            End If

            If lvCntPX > 0 Then
                ' The split row shows only the count. Its amounts are already spread over slots
                ' 1–4, so the "##" leaves both amount cells empty.
                lctmpStr = "複式" & lvCntPX & _T("筆") & "##"
                .AddTable(lcFormat, "", lctmpStr & ";")
                moPrintForm.AddFGLine(lctmpStr)
            End If

            If lvCntPO > 0 Then
                ' This uses the same filters as the main loop (BillTime set, not deleted) and
                ' excludes every code handled above, grouped and ordered by PayType. Each group is
                ' labelled with its code description when GetCodeDscp finds one, and with the raw
                ' code otherwise.
                bmADODB.vSQL = "SELECT PayType, Count(*) as CountPayType "
                bmADODB.vSQL = bmADODB.vSQL & "    , Sum(CheckAmt - CashAmt) as PayAmt "
                bmADODB.vSQL = bmADODB.vSQL & " From OCHECK"
                bmADODB.vSQL = bmADODB.vSQL & " Where OPDate = " & goFC.QuotDate(lvOPDate)
                bmADODB.vSQL = bmADODB.vSQL & "   AND BillTime <> ''"
                bmADODB.vSQL = bmADODB.vSQL & "   AND DelMark <> 'X'"
                bmADODB.vSQL = bmADODB.vSQL & "   and PayType <> ''"
                bmADODB.vSQL = bmADODB.vSQL & "   and PayType <> '1'"
                bmADODB.vSQL = bmADODB.vSQL & "   and PayType <> '2'"
                bmADODB.vSQL = bmADODB.vSQL & "   and PayType <> '3'"
                bmADODB.vSQL = bmADODB.vSQL & "   and PayType <> '4'"
                bmADODB.vSQL = bmADODB.vSQL & "   and PayType <> 'X'"
                bmADODB.vSQL = bmADODB.vSQL & " group by paytype "
                bmADODB.vSQL = bmADODB.vSQL & " order by PayType"
                oRS = goFC.Execute(bmADODB.vSQL)
                While Not oRS.EOF
                    lcPayType = oRS("PayType") & ""
                    lcDscp = ""

                    If bmADODB.GetCodeDscp("PayType", lcPayType, lcPayDscp) = False Then
                    Else
                        lcPayType = lcPayDscp & ""
                    End If
                    lvCCnt = oRS("PayAmt") & ""
                    lctmpStr = lcPayType & "#" & oRS("CountPayType") & _T("筆") & "#" & FormatFS(lvCCnt, gAmtFmt)
                    .AddTable(lcFormat, "", lctmpStr & ";")
                    moPrintForm.AddFGLine(lctmpStr)

                    oRS.MoveNext()
                End While
            End If

            ' The grand total is the sum of CheckAmt over every counted check.
            lctmpStr = _T("結帳總額##") & FormatFS(lnTotalAmt, gAmtFmt)
            .AddTable(lcFormat, "", lctmpStr & ";")
            moPrintForm.AddFGLine(lctmpStr)

            ' fgSlip rows are "D", a label and an amount separated by tabs. Cash is always added;
            ' a slot is added only when it has a name, even if its sum is 0.
            fgSlip.AddItem("D" & vbTab & _T("現金收入") & vbTab & lnTotalDayCashAmt)
            If lvMainPayType1 <> "" Then fgSlip.AddItem("D" & vbTab & lvMainPayType1 & vbTab & ValFS(lnSumP1))
            If lvMainPayType2 <> "" Then fgSlip.AddItem("D" & vbTab & lvMainPayType2 & vbTab & ValFS(lnSumP2))
            If lvMainPayType3 <> "" Then fgSlip.AddItem("D" & vbTab & lvMainPayType3 & vbTab & ValFS(lnSumP3))
            If lvMainPayType4 <> "" Then fgSlip.AddItem("D" & vbTab & lvMainPayType4 & vbTab & ValFS(lnSumP4))

            ' Cash always goes into the send buffer. A slot line is added only when its sum is
            ' above 0, and then even if the slot name is empty, for example "=>: 500".
            lctmpStr = "=>" & _T("現金收入") & ": " & lnTotalDayCashAmt
            mvAR01SendBuf = mvAR01SendBuf & lctmpStr & vbCrLf
            If ValFS(lnSumP1) > 0 Then
                lctmpStr = "=>" & lvMainPayType1 & ": " & lnSumP1
                mvAR01SendBuf = mvAR01SendBuf & lctmpStr & vbCrLf
            End If

            If ValFS(lnSumP2) > 0 Then
                lctmpStr = "=>" & lvMainPayType2 & ": " & lnSumP2
                mvAR01SendBuf = mvAR01SendBuf & lctmpStr & vbCrLf
            End If

            If ValFS(lnSumP3) > 0 Then
                lctmpStr = "=>" & lvMainPayType3 & ": " & lnSumP3
                mvAR01SendBuf = mvAR01SendBuf & lctmpStr & vbCrLf
            End If

            If ValFS(lnSumP4) > 0 Then
                lctmpStr = "=>" & lvMainPayType4 & ": " & lnSumP4
                mvAR01SendBuf = mvAR01SendBuf & lctmpStr & vbCrLf
            End If

            '依折扣分類加總
            .CurrentY = .CurrentY + 100

            ' Checks are grouped by Remark, excluding deleted ones. The header is printed only if
            ' at least one group exists.
            If chkSumByDiscType.Checked Then
                ' Get Discount Type
                bmADODB.vSQL = "SELECT Remark, Count(*) as CountRemark, Sum(CheckAmt) as SumCheckAmt "
                bmADODB.vSQL = bmADODB.vSQL & " From OCHECK"
                bmADODB.vSQL = bmADODB.vSQL & " Where OPDate = " & goFC.QuotDate(lvOPDate)
                bmADODB.vSQL = bmADODB.vSQL & "   AND BillTime <> '' "
                bmADODB.vSQL = bmADODB.vSQL & "   AND delmark <> 'X'"
                bmADODB.vSQL = bmADODB.vSQL & " GROUP BY Remark"
                bmADODB.vSQL = bmADODB.vSQL & " order By Remark"
                oRS = goFC.Execute(bmADODB.vSQL)
                If oRS.EOF = False Then
                    .CurrentY = .CurrentY + 200
                    lcFormat = "<1100#>800#>900;"
                    lcHeader = _T("折扣異動#筆數#業績;")
                    .AddTable(lcFormat, "", lcHeader)
                    moPrintForm.AddFGLine(lcHeader)
                End If

                lcFormat = "<1100#>800#>900;"
                While Not oRS.EOF
                    lcPriceCap = oRS("Remark") & ""
                    ' A group whose CheckAmt sum is 0 is left out, but it still counts as a row
                    ' for the header test above.
                    If ValFS(oRS("sumCheckAmt") & "") = 0 Then GoTo NextRemark
                    lcDscp = ""
                    lcDscp = lcDscp & oRS("Remark") & "#"
                    lcDscp = lcDscp & oRS("CountRemark") & _T("筆") & "#"
                    lcDscp = lcDscp & FormatFS(ValFS(oRS("sumCheckAmt") & ""), gAmtFmt) & ";"
                    .AddTable(lcFormat, lcHeader, lcDscp, "", "", True)
                    moPrintForm.AddFGLine(lcDscp)

NextRemark:
                    oRS.MoveNext()
                End While

                '依價格限制分類加總
                bmADODB.vSQL = "select distinct pricecap from orderi "
                bmADODB.vSQL = bmADODB.vSQL & " Where OPDate = " & goFC.QuotDate(lvOPDate)
                bmADODB.vSQL = bmADODB.vSQL & "   and pricetype = 'D' "
                bmADODB.vSQL = bmADODB.vSQL & " order by pricecap "
                loRS = goFC.Execute(bmADODB.vSQL)
                If loRS.EOF = False Then
                    .CurrentY = .CurrentY + 200
                    lcFormat = "<1100#>800#>900;"
                    lcHeader = _T("折價異動#筆數#業績;")
                    .AddTable(lcFormat, "", lcHeader)
                    moPrintForm.AddFGLine(lcHeader)

                    'Add Data
                    bmADODB.vSQL = "SELECT Count(*) as CountRemark, Sum(CheckAmt) as SumCheckAmt "
                    bmADODB.vSQL = bmADODB.vSQL & " From OCHECK"
                    bmADODB.vSQL = bmADODB.vSQL & " Where OPDate = " & goFC.QuotDate(lvOPDate)
                    bmADODB.vSQL = bmADODB.vSQL & "   AND BillTime <> '' "
                    bmADODB.vSQL = bmADODB.vSQL & "   AND delmark <> 'X'"
                    bmADODB.vSQL = bmADODB.vSQL & "   And checkno not in ( "
                    bmADODB.vSQL = bmADODB.vSQL & " select distinct refcheckno from orderi "
                    bmADODB.vSQL = bmADODB.vSQL & " Where OPDate = " & goFC.QuotDate(lvOPDate)
                    bmADODB.vSQL = bmADODB.vSQL & "   and pricetype = 'D' "
                    bmADODB.vSQL = bmADODB.vSQL & " )"
                    oRS = goFC.Execute(bmADODB.vSQL)
                    If ValFS(oRS("sumCheckAmt") & "") <> 0 Then
                        lcDscp = ""
                        lcDscp = lcDscp & "#"
                        lcDscp = lcDscp & oRS("CountRemark") & _T("筆#")
                        lcDscp = lcDscp & FormatFS(ValFS(oRS("sumCheckAmt") & ""), gAmtFmt) & ";"
                        .AddTable(lcFormat, lcHeader, lcDscp, "", "", True)
                        moPrintForm.AddFGLine(lcDscp)
                    End If
                End If

                ' Each cap row counts checks that have at least one 'D' item at that cap. A check
                ' with items at two caps shows up in both rows. Caps whose CheckAmt sum is 0 are
                ' skipped.
                While Not loRS.EOF
                    '依價值限制分計算SQL
                    lcPriceCap = loRS("PriceCap") & ""
                    bmADODB.vSQL = "SELECT Count(*) as CountRemark, Sum(CheckAmt) as SumCheckAmt "
                    bmADODB.vSQL = bmADODB.vSQL & " From OCHECK"
                    bmADODB.vSQL = bmADODB.vSQL & " Where OPDate = " & goFC.QuotDate(lvOPDate)
                    bmADODB.vSQL = bmADODB.vSQL & "   AND BillTime <> '' "
                    bmADODB.vSQL = bmADODB.vSQL & "   AND delmark <> 'X'"
                    bmADODB.vSQL = bmADODB.vSQL & "   And checkno in ( "
                    bmADODB.vSQL = bmADODB.vSQL & " select distinct refcheckno from orderi "
                    bmADODB.vSQL = bmADODB.vSQL & " Where OPDate = " & goFC.QuotDate(lvOPDate)
                    bmADODB.vSQL = bmADODB.vSQL & "   and pricetype = 'D' "
                    bmADODB.vSQL = bmADODB.vSQL & "   and pricecap = " & QuotStr(lcPriceCap)
                    bmADODB.vSQL = bmADODB.vSQL & " )"
                    oRS = goFC.Execute(bmADODB.vSQL)
                    If ValFS(oRS("sumCheckAmt") & "") = 0 Then GoTo NextPriceCap
                    lcDscp = ""
                    lcDscp = lcDscp & lcPriceCap & "#"
                    lcDscp = lcDscp & oRS("CountRemark") & _T("筆") & "#"
                    lcDscp = lcDscp & FormatFS(ValFS(oRS("sumCheckAmt") & ""), gAmtFmt) & ";"
                    .AddTable(lcFormat, lcHeader, lcDscp, "", "", True)
                    moPrintForm.AddFGLine(lcDscp)

NextPriceCap:
                    loRS.MoveNext()
                End While
            End If

            '異常記錄
            lcPriceCap = FormatFS(pvOPDate, "YYYYMMDD") & "LOG"
            bmADODB.vSQL = "Select * From xxAPLog"
            bmADODB.vSQL = bmADODB.vSQL & " Where ProgID = " & QuotStr(lcPriceCap)
            bmADODB.vSQL = bmADODB.vSQL & " Order By FileDate "
            oRS = goFC.Execute(bmADODB.vSQL)
            If oRS.EOF = False Then
                .CurrentY = .CurrentY + 200
                .FontSize = 10 : .FontBold = False
                lcFormat = "<1400#<1300;"
                lcHeader = _T(" 異常記錄# 說 明;")
                .AddTable(lcFormat, "", lcHeader)
                moPrintForm.AddFGLine(lcHeader)
                ' Each entry prints its ActionID and LogMsg, in FileDate order, with a 200-unit
                ' gap after the list.
                While Not oRS.EOF
                    lcDscp = ""

                    lcDscp = lcDscp & oRS("ActionID") & "#"
                    lcDscp = lcDscp & oRS("LogMsg") & ";"

                    .AddTable(lcFormat, lcHeader, lcDscp, "", "", True)
                    moPrintForm.AddFGLine(lcDscp)

                    oRS.MoveNext()
                End While
                .CurrentY = .CurrentY + 200
            End If

            Dim lcSign As String

            lcSign = ""
            ' The Sign0301 text is trimmed, and each literal two-character "\n" becomes CRLF, so
            ' one parameter value can print several lines. An empty paragraph comes first to leave
            ' a blank line.
            If goFC.GetParamValue("Sign0301", lcSign) = False Then
                lcSign = ""
            Else
                lcSign = Trim(lcSign)
                lcSign = Replace(lcSign, "\n", vbCrLf)
            End If
            If lcSign <> "" Then
                .FontSize = 11 : .FontBold = True
                .Paragraph = ""
                lcDscp = lcSign
                .Paragraph = lcDscp
            End If

            .TextAlign = CType(6, VSPrinter8Lib.TextAlignSettings)
        End With

        lvDate = GetSetting("SYS", "ID", "IDMENUTITLE", "")

ExitProc:
        ' Errors are ignored from here on, so nothing in the exit path can re-enter the handler.
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ' The error is reported under this routine's name, and control then leaves through
        ' ExitProc.
        ErrorProc("fmAP301_PrintPaySum58mm")
        GoTo ExitProc
        Resume Next
    End Sub
End Class
