' Builds and outputs the daily business report for one operating date, using the print form held
' in moPrintForm. It reads every OCHECK bill for that date, prints a header, the summary sections,
' one table row per bill and a block of totals, then previews or prints the document. Each line
' drawn on moPrintForm.vsp is also passed to moPrintForm.AddFGLine. The 58mm setting hands the
' whole job to PrintDailyRpt58mm before anything is drawn. Silent runs temporarily force
' chkTotalOnly on, and the exit label restores its saved state.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' pvTM88Form "Y" selects the cashier printer and allows the 58mm path. pbSilent writes
    ''' problems to the log instead of showing dialogs, and leaves the finished document neither
    ''' previewed nor printed.
    ''' </summary>
    Sub PrintDailyRpt(ByVal pvOPDate As String, Optional ByVal pvTM88Form As String = "Y", Optional ByVal pbSilent As Boolean = False)
        ' Any runtime error jumps to L2, which records it and then goes to L1 so the cursor and
        ' checkbox are still restored.
        On Error GoTo L2

        Dim rs1 As FitsRS
        Dim rs2 As FitsRS
        Dim vE88Width As String
        Dim vE88Header As String
        Dim vE88Caption As String
        Dim vErrMsg As String = ""
        Dim vOPDate As Object
        Dim vCheckNo, vCustTotal, vBillTime, vCheckDate, vPayType, vRemark As Object
        Dim vOrderAmt, vCheckAmt, vCashAmt, vServiceAmt, vDiscountAmt, vTaxAmt As Object
        Dim vOutAmt, vPayDscp, vE88InvWidth As Object
        Dim vDeductAmt As Object
        Dim vPayAmt1, vPayAmt2, vPayAmt3, vPayAmt4 As Object
        Dim vPayTypeAmt As Object
        Dim vMainPayType1 As String
        Dim vMainPayType2 As String
        Dim vMainPayType3 As String
        Dim vMainPayType4 As String

        Dim vCashier As Object

        ' These Decimal totals start at zero and are summed over every bill row, voided rows
        ' included.
        Dim vCardAmt, vCashTotal, vCheckTotal As Decimal
        Dim vCount, vTotalCustNum As Integer
        Dim vDisAmt, vOrderTotal As Decimal
        Dim vCheckInAmt, vOtherAmt, vSvcAmt As Decimal
        Dim vBankAmt, vTaxTotal As Decimal
        ' A silent run checks chkTotalOnly for its own build; its state is put back at L1.
        Dim lbTotalOnly As Boolean = chkTotalOnly.Checked

        vOrderTotal = 0
        vSvcAmt = 0
        vDisAmt = 0
        vTaxTotal = 0
        vTotalCustNum = 0
        vCheckTotal = 0
        vCashTotal = 0
        vCount = 0
        vCardAmt = 0
        vBankAmt = 0
        vOtherAmt = 0
        vCheckInAmt = 0

        vMainPayType1 = ""
        vMainPayType2 = ""
        vMainPayType3 = ""
        vMainPayType4 = ""

        ' The cashier printer name comes from the AP7/KP/CPrinter setting, defaulting to empty.
        vCashier = GetSetting(AppName:="AP7", Section:="KP", Key:="CPrinter", Default:="")

        ' A new print form is created on every call, replacing whatever moPrintForm held before.
        moPrintForm = New frmVSPBlank
        moPrintForm.ResetPage(12, "")
        If pvTM88Form = "Y" Then
            ' A missing printer only raises a message; the run goes on without setting Device.
            If moPrintForm.IsPrinterInstalled(vCashier) = False Then
                vErrMsg = _T("帳單印表機未設定") & ":" & vCashier
                If pbSilent Then
                    WriteLog(vErrMsg)
                Else
                    frmMsg.ShowMsg(vErrMsg)
                End If
            Else
                moPrintForm.vsp.Device = vCashier
            End If
            Dim vPrint58Wks As String = GetSetting(AppName:="AP7", Section:="KP", Key:="PrintCheck58mm", Default:="")
            ' With PrintCheck58mm set to "Y", PrintDailyRpt58mm does all the work and the jump to
            ' L1 skips StartDoc and everything after it.
            If vPrint58Wks = "Y" Then

                vErrMsg = _T("[58mm列印程序]")
                DisplblMsg(lblMsg, vErrMsg)
                Call PrintDailyRpt58mm(pvOPDate, pbSilent)
                GoTo L1
            End If
        End If

        Me.Cursor = Cursors.WaitCursor

        ' "#" separates table columns and ";" ends a row, which is why every caption below is
        ' built with those characters.
        moPrintForm.vsp.TableSep = "#;"
        moPrintForm.vsp.StartDoc()

        vOPDate = pvOPDate
        ' getMainPayType fills the four pay type names, which label the parts of split ("X")
        ' payments.
        getMainPayType(vMainPayType1, vMainPayType2, vMainPayType3, vMainPayType4)

        vSQL = " SELECT  CheckNo, BillTime, CheckDate "
        vSQL = vSQL & ", OrderAmt, CustTotal, CheckAmt, CashAmt, DeductAmt "
        vSQL = vSQL & " , PayAmt1, PayAmt2, PayAmt3, PayAmt4 "
        vSQL = vSQL & ", Service,Discount,Tax,PayType "
        ' PayTypeAmt is the non-cash part of the bill, CheckAmt minus CashAmt.
        vSQL = vSQL & ", (CheckAmt-CashAmt) as PayTypeAmt, Remark, DelMark, CustNo "
        vSQL = vSQL & "  From OCHECK "
        ' Only bills with this OPDate are read, ordered by CheckNo so rows print in bill order;
        ' deleted bills are included.
        vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(vOPDate)
        vSQL = vSQL & "  ORDER BY CheckNo "
        rs1 = goFC.Execute(vSQL)
        ' An empty result only warns; the report is still built, with zero counts and totals.
        If rs1.EOF Then
            vErrMsg = _T("沒有找到資料")
            If pbSilent Then
                WriteLog(vErrMsg)
            Else
                frmMsg.ShowMsg(vErrMsg)
            End If
        End If

        moPrintForm.fvHeader = _T("日報表") & FormatFS(vOPDate, "YYYYMMDD")

        'User defined

        With moPrintForm.vsp
            ' The layout is chosen by page width: below 3900 uses narrow margins, above 9000 uses
            ' wider margins and two columns, and anything between, such as 4000, gets 350 margins.
            If .PageWidth < 3900 Then
                .MarginLeft = 150
                .MarginRight = 150
            ElseIf .PageWidth > 9000 Then
                .MarginLeft = 750
                .MarginRight = 750
                .Columns = 2
                .LineSpacing = 120
                .SpaceBefore = 70
            Else
                .MarginLeft = 350
                .MarginRight = 350
                .LineSpacing = 100
                .SpaceBefore = 20
                WriteLog("Default Mode:350/350/100/20")
            End If

            .MarginTop = 700
            .FontBold = True
            .FontSize = 12
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taLeftTop

            vE88Caption = "     " & _T("營業日報表")
            .Paragraph = vE88Caption
            moPrintForm.AddFGLine(vE88Caption)

            vE88Caption = _T("店名") & ": " & gStoreID
            .Paragraph = vE88Caption
            moPrintForm.AddFGLine(vE88Caption)

            vE88Caption = _T("營業日") & ": " & vOPDate _
                            & "(" & CWeekDay(vOPDate) & ")"
            .Paragraph = vE88Caption
            moPrintForm.AddFGLine(vE88Caption)

            moPrintForm.AddFGLine("")

            ' The product summary is printed only when gvProdAPP is "Y"; DailySummary always runs.
            If gvProdAPP = "Y" Then
                .CurrentY += 100
                DailyProdSum(vOPDate, gStoreID)
            End If
            DailySummary(vOPDate, gStoreID)
            ' Silent runs print totals only; L1 puts the checkbox back.
            If pbSilent Then
                ' Set after DailySummary has run, so it suppresses only the bill detail rows
                ' below.
                chkTotalOnly.Checked = True
            End If

            '帳單明細
            .CurrentY += 200
            .FontBold = False
            .FontSize = 9
            .MarginLeft = 200
            ' Four columns (bill number, amount, remark, pay description); "<" and ">" set left or
            ' right alignment before each width. For gvCustApp "8X21" the amount column widens
            ' from 850 to 1100.
            vE88Width = "<1300#>850#>700#<800;"
            vE88Header = _T("帳單號碼#結帳額#備 註#付款別;")

            If gvCustApp = "8X21" Then

                vE88Width = "<1300#>1100#>700#<800;"
                vE88Header = _T("帳單號碼#結帳額#備 註#付款別;")

            End If

            vE88Caption = vE88Header
            ' The header row is drawn only when detail rows will follow.
            If Not chkTotalOnly.Checked Then
                .AddTable(vE88Width, "", vE88Caption)
                moPrintForm.AddFGLine(vE88Caption)
            End If

            Dim vBillCount, vCardCount, vBankCount, vOtherCount, vCheckInCount, vVoid, vDelMark, vInvCashAmt As Object

            vBillCount = 0
            vCardCount = 0
            vBankCount = 0
            vOtherCount = 0
            vCheckInCount = 0
            vVoid = 0
            vInvCashAmt = 0
            ' One pass per bill: it adds to the totals, builds the pay description and remark, and
            ' draws the bill's detail rows.
            Do Until rs1.EOF
                vBillTime = rs1!BillTime & ""
                vCheckNo = rs1!CheckNo & ""
                vDelMark = rs1!DelMark & ""
                ' Appending "" turns a Null field into an empty string before ValFS converts it.
                vCustTotal = ValFS(rs1!CustTotal & "")
                vCheckDate = rs1!CheckDate & ""
                vOrderAmt = ValFS(rs1!OrderAmt & "")

                vServiceAmt = ValFS(rs1!Service & "")
                vDeductAmt = ValFS(rs1!DeductAmt & "")
                vDiscountAmt = ValFS(rs1!Discount & "")
                vTaxAmt = ValFS(rs1!Tax & "")
                vCheckAmt = ValFS(rs1!CheckAmt & "")
                vCashAmt = ValFS(rs1!CashAmt & "")
                vDeductAmt = ValFS(rs1!DeductAmt & "")

                vPayAmt1 = ValFS(rs1!PayAmt1 & "")
                vPayAmt2 = ValFS(rs1!PayAmt2 & "")
                vPayAmt3 = ValFS(rs1!PayAmt3 & "")
                vPayAmt4 = ValFS(rs1!PayAmt4 & "")

                vPayType = rs1!PayType & ""
                vPayDscp = ""
                ' An unknown pay type code leaves the description blank.
                If Not GetCodeDscp("PayType", vPayType, vPayDscp) Then
                    vPayDscp = ""
                End If
                ' Any positive DeductAmt replaces the looked-up description with "-DM".
                If vDeductAmt > 0 Then
                    vPayDscp = "-DM"
                End If
                vPayTypeAmt = ValFS(rs1!PayTypeAmt & "")
                vRemark = rs1!Remark & ""
                ' A deleted bill still counts in vCount and every total; vVoid only tallies it
                ' separately.
                If vDelMark = "X" Then vVoid = vVoid + 1
                vCount = vCount + 1 ', 計算 "帳單數"
                vOrderTotal += vOrderAmt
                vTotalCustNum += vCustTotal
                vCheckTotal += vCheckAmt
                vCashTotal += vCashAmt
                vSvcAmt += vServiceAmt
                vDisAmt += vDiscountAmt
                vTaxTotal += vTaxAmt

                Dim vInvCountT As Object = 0
                Dim vCredCardT As Object = ""

                ' vInvCountT counts the bill's non-deleted invoices, and vCredCardT joins their
                ' card types in row order. When neither flag is set both stay empty.
                If chkInvCash.Checked Or gvInputCardType = "Y" Then
                    vSQL = "SELECT * FROM INVOICE "
                    vSQL = vSQL & " WHERE CheckNo = " & QuotStr(vCheckNo)
                    vSQL = vSQL & "   AND DelMark <> 'X' "
                    rs2 = goFC.Execute(vSQL)

                    Do Until rs2.EOF
                        vInvCountT += 1
                        vCredCardT = vCredCardT & rs2!CardType & ""
                        rs2.MoveNext()
                    Loop

                    ' Only a credit card description is replaced, and only when the invoices carry
                    ' card types.
                    If vPayDscp = _T("信用卡") _
                        And vCredCardT <> "" Then
                        vPayDscp = vCredCardT
                    End If

                End If

                ' vBillCount counts bills with cash. Cash is added to vInvCashAmt only when the
                ' bill has at least one invoice, so with both flags off it stays 0.
                If vCashAmt > 0 Then
                    vBillCount += 1
                    If vInvCountT > 0 Then
                        vInvCashAmt += vCashAmt
                    End If
                End If

                vOutAmt = 0
                ' For a negative bill, the negative-price Orderi lines referring to it whose
                ' ItemName starts with 支出 are summed. A negative sum relabels the bill as 支出.
                If vCheckAmt < 0 Then
                    vSQL = "Select Sum(Amt) as SumAmt"
                    vSQL = vSQL & "   From Orderi "
                    vSQL = vSQL & "  Where OPDate = " & goFC.QuotDate(vOPDate)
                    vSQL = vSQL & "    And refCheckNo = " & QuotStr(vCheckNo)
                    vSQL = vSQL & "    And Price < 0 "
                    vSQL = vSQL & "    And ItemName Like '" & _T("支出") & "%' "

                    rs2 = goFC.Execute(vSQL)
                    If Not rs2.EOF Then
                        vOutAmt = ValFS(rs2!SumAmt & "")
                    End If

                    If vOutAmt < 0 Then
                        vPayDscp = _T("支出")
                    End If
                End If

                ' Codes "1", "2" and "3" add the non-cash part to the card, bank and other
                ' buckets. "X" spreads PayAmt1 to PayAmt4 across the four buckets. Any other
                ' non-empty code goes to check-in, and an empty code adds nothing. Example: type
                ' "1" with CheckAmt 1000 and CashAmt 300 adds 700 to vCardAmt.
                Select Case vPayType
                    Case ""
                    Case "1"
                        vCardAmt += vCheckAmt - vCashAmt
                        vCardCount += 1
                    Case "2"
                        vBankAmt += vCheckAmt - vCashAmt
                        vBankCount += 1
                    Case "3"
                        vOtherAmt += vCheckAmt - vCashAmt
                        vOtherCount += 1
                    Case "X"
                        vCardAmt += vPayAmt1
                        vBankAmt += vPayAmt2
                        vOtherAmt += vPayAmt3
                        vCheckInAmt += vPayAmt4
                        vCheckInCount += 1
                    Case Else
                        vCheckInAmt += vCheckAmt - vCashAmt
                        vCheckInCount += 1
                End Select
                ' A bill with both a pay type and cash gets the cash appended, for example
                ' 信用卡+現金300.
                If vPayType <> "" And vCashAmt > 0 Then
                    If vCashAmt > 0 Then
                        vPayDscp = vPayDscp & _T("+現金") _
                                            & CStr(vCashAmt)
                    End If
                End If
                ' Remarks on deleted bills are shortened. If the first four characters are 帳單取消,
                ' characters 3–4 are kept; otherwise the first two are kept.
                If vDelMark = "X" Then
                    Select Case LeftFS(vRemark, 4)
                        Case _T("帳單取消")
                            vRemark = Mid(vRemark, 3, 2)
                        Case Else
                            vRemark = LeftFS(vRemark, 2)
                    End Select
                End If

                ' Each OrderH row for the bill puts its TblName in front of the remark with a "."
                ' between them, so the last row read ends up leftmost.
                If chkT88TblName.Checked Then
                    vSQL = "Select TblName "
                    vSQL = vSQL & "   From OrderH "
                    vSQL = vSQL & "  Where OPDate = " & goFC.QuotDate(vOPDate)
                    vSQL = vSQL & "    And CheckNo = " & QuotStr(vCheckNo)
                    rs2 = goFC.Execute(vSQL)
                    Do Until rs2.EOF
                        If vRemark = "" Then
                            vRemark = rs2!TblName & ""
                        Else
                            vRemark = rs2!TblName & "." & vRemark
                        End If
                        rs2.MoveNext()
                    Loop
                End If

                ' Row layout: check number, formatted amount, remark, pay description.
                vE88Caption = ""
                vE88Caption = vE88Caption & vCheckNo & "#"
                vE88Caption = vE88Caption & FormatFS(vCheckAmt, gAmtFmt) & "#"
                vE88Caption = vE88Caption & vRemark & "#"
                vE88Caption = vE88Caption & vPayDscp & ";"
                If Not chkTotalOnly.Checked Then
                    .AddTable(vE88Width, vE88Header, vE88Caption, "", "", True)
                    moPrintForm.AddFGLine(vE88Caption)
                    ' A split payment adds a sub-row for each non-zero part. The leading "##"
                    ' leaves the first column empty, so the amount lands in the amount column and
                    ' its label in the remark column.
                    If vPayType = "X" Then

                        If vPayAmt1 <> 0 Then
                            ' When card type input is on, the first part is labelled with the
                            ' invoices' card types instead of the configured name.
                            If gvInputCardType = "Y" And vCredCardT <> "" Then
                                vE88Caption = "##" & FormatFS(vPayAmt1, "#,##0") & "#" & vCredCardT & ";"
                            Else
                                vE88Caption = "##" & FormatFS(vPayAmt1, "#,##0") & "#" & vMainPayType1 & ";"
                            End If

                            .AddTable(vE88Width, vE88Header, vE88Caption, "", "", True)
                            moPrintForm.AddFGLine(vE88Caption)
                        End If

                        If vPayAmt2 <> 0 Then
                            vE88Caption = "##" & FormatFS(vPayAmt2, "#,##0") & "#" & vMainPayType2 & ";"
                            .AddTable(vE88Width, vE88Header, vE88Caption, "", "", True)
                            moPrintForm.AddFGLine(vE88Caption)
                        End If

                        If vPayAmt3 <> 0 Then
                            vE88Caption = "##" & FormatFS(vPayAmt3, "#,##0") & "#" & vMainPayType3 & ";"
                            .AddTable(vE88Width, vE88Header, vE88Caption, "", "", True)
                            moPrintForm.AddFGLine(vE88Caption)
                        End If

                        If vPayAmt4 <> 0 Then
                            vE88Caption = "##" & FormatFS(vPayAmt4, "#,##0") & "#" & vMainPayType4 & ";"
                            .AddTable(vE88Width, vE88Header, vE88Caption, "", "", True)
                            moPrintForm.AddFGLine(vE88Caption)
                        End If
                    End If
                End If

                rs1.MoveNext()
            Loop

            ' Margins return to their pre-detail values, undoing the 200 left margin; the wide
            ' band keeps 200.
            If .PageWidth < 3900 Then
                .MarginLeft = 150
                .MarginRight = 150
            ElseIf .PageWidth > 9000 Then
            Else
                .MarginLeft = 350
            End If

            vE88Caption = ""
            ' Example: 25 bills with 2 deleted and 60 customers gives 帳單共25筆(作廢2筆), 客數:60.
            vE88Caption = vE88Caption & _T("帳單共") & CStr(vCount) & _T("筆")
            If vVoid > 0 Then
                vE88Caption = vE88Caption & _T("(作廢") & CStr(vVoid) & _T("筆)")
            End If
            vE88Caption = vE88Caption & _T(", 客數:") & FormatFS(vTotalCustNum, "#,##0") & ";"

            ' A single centred 3200-wide column holds the summary line.
            vE88Width = "^3200;"
            .AddTable(vE88Width, "", vE88Caption)
            moPrintForm.AddFGLine(vE88Caption)

            .FontSize = 11
            .CurrentY = .CurrentY + 200
            .LineSpacing = 120
            .SpaceBefore = 70
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taLeftTop

            vE88Width = "^1400#^600#>1400;"

            '------------- 現金發票
            Dim vInvSumAmt As Object = 0
            ' vInvSumAmt holds the day's summed invoice amount, including invoices on non-cash
            ' bills.
            If chkInvCash.Checked Then
                vSQL = "SELECT Sum(InvAmt) as SumAmt FROM INVOICE "
                vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(vOPDate)
                vSQL = vSQL & "   AND DelMark <> 'X' "
                rs2 = goFC.Execute(vSQL)
                If Not rs2.EOF Then
                    vInvSumAmt = ValFS(rs2!SumAmt & "")
                End If
                .FontBold = False
                vE88InvWidth = "<1250#>1400;"
                ' Cash invoices show cash on invoiced bills. 現金未開 is total cash minus that: with
                ' 5000 cash and 3200 invoiced, it prints 1800.
                vE88Caption = _T("現金發票") & "#" & FormatFS(vInvCashAmt, gAmtFmt)
                .AddTable(vE88InvWidth, "", vE88Caption & ";")
                moPrintForm.AddFGLine(vE88Caption)

                '------------- 現金帳單

                vE88Caption = _T("現金未開") & "#" & FormatFS(vCashTotal - vInvCashAmt, gAmtFmt)
                .AddTable(vE88InvWidth, "", vE88Caption & ";")
                moPrintForm.AddFGLine(vE88Caption)

                '-------------- 發票合計
                vE88Caption = _T("發票合計") & "#" & FormatFS(vInvSumAmt, gAmtFmt)
                .AddTable(vE88InvWidth, "", vE88Caption & ";")
                moPrintForm.AddFGLine(vE88Caption)
                .CurrentY += 100
            End If

            ' Pay type totals for the date are printed by PRINTPAYTYPESUM.
            PRINTPAYTYPESUM(vOPDate, gStoreID)


            '------PRINT TIME------'
            .FontSize = 10
            .FontBold = False
            vE88Caption = _T("列印時間") & ": " & FormatFS(Now, "yyyy-MM-dd HH:mm")
            .Paragraph = vE88Caption

            .CurrentY += 300
            vE88Caption = _T("營業日") & ": " & vOPDate _
                    & "(" & CWeekDay(vOPDate) & ")"
            .Paragraph = vE88Caption
            moPrintForm.AddFGLine(vE88Caption)
        End With

        ' EndDoc must close the document before it can be printed or previewed.
        moPrintForm.vsp.EndDoc()

        Me.Cursor = Cursors.Default

        ' A silent run stops here with the document built but not output.
        If pbSilent Then
        Else
            ' Under AP209 with no-preview checked, the document goes straight to the printer;
            ' otherwise a modal preview opens.
            If UCase(App.EXEName) = "AP209" And chkNoPreview.Checked Then
                moPrintForm.vsp.PrintDoc()
            Else
                moPrintForm.ShowDialog()

            End If
        End If

' Reached on normal completion, from the 58mm path and from the error handler. Errors are ignored
' here so the cleanup always finishes.
L1:
        On Error Resume Next
        Me.Cursor = Cursors.Default
        ' Restores the checkbox state saved on entry, undoing the silent-run override.
        chkTotalOnly.Checked = lbTotalOnly

        Exit Sub
L2:
        ' Silent runs record the error with ErrorSave; interactive runs use ErrorProc. Both then
        ' return to the cleanup at L1.
        If pbSilent Then
            ErrorSave("fmAP301_PrintDailyRpt")
        Else
            ErrorProc("fmAP301_PrintDailyRpt")
        End If

        GoTo L1
        Resume Next
    End Sub
End Class
