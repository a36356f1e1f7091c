' Builds a 58mm-wide daily sales report for one operating date. It writes the report into the
' shared print form's printer document (vsp) and mirrors most lines into its grid through
' AddFGLine. Every OCHECK row for the date is read in bill-number order; each bill adds to counts
' and totals and, unless chkTotalOnly is checked, prints as one table row. Lookups to INVOICE and
' Orderi for each bill refine the payment text. DailySum58mm runs after the header and
' PrintPaySum58mm after the bill list, and both write into the same document between StartDoc and
' EndDoc. Option Compare Text makes the "X" and remark comparisons case-insensitive.
Option Compare Text
Imports VSPrinter8Lib

Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    Sub PrintDailyRpt58mm(ByVal pvOPDate As String, Optional ByVal pbSilent As Boolean = False)
        ' Any runtime error jumps to EH, which records it and then goes to ExitProc, so the cursor
        ' and chkTotalOnly are restored on both the normal and the failure path.
        On Error GoTo EH
        Dim lvMsg As String = ""
        ' A silent run checks chkTotalOnly for its own build; its state is put back at ExitProc.
        Dim lbTotalOnly As Boolean = chkTotalOnly.Checked
        Dim s58mmLine As String
        Dim sFGLine As String
        Dim sLine As String          ' 此為FlexGrid的欄位
        Dim rs As FitsRS
        Dim rs1 As FitsRS
        Dim rs2 As FitsRS
        Dim ln, lvCheckDate, lvOPDate, lvPayDscp, lvPayoutAmt
        Dim lvBillTime, lvCheckNo, lvPayType, lvRemark As Object

        ' local column variables --------------------------------------------------------------------------begin
        Dim lvPayAmt1, lvPayAmt2, lvPayAmt3, lvPayAmt4 As Decimal
        Dim lvOrderAmt, lvCustTotal, lvCheckAmt, lvCashAmt, lvDeductAmt As Object
        Dim lvPayTypeAmt As Object
        Dim lvService, lvDiscount, lvTax As Object           ' 服務費/折扣/稅
        Dim sDelMark As Object
        Dim lvCardType As Object
        Dim lvCopyInvCash As Object
        Dim lvInvoCnt, lvZeroCnt, lvCreditCnt, lvEMPCnt, lvOtherCnt, lvCancelCnt, lvInvAmt As Object
        Dim lvZeroAmt, lvCreditAmt, lvEMPAmt, lvOtherAmt As Decimal
        Dim lvCheckCnt, lvCustAmt As Integer
        Dim lvOrderTotal, lvCheckTotal, lvCashTotal, lvServiceTotal, lvDiscountTotal, lvTaxTotal As Decimal
        lvOrderTotal = 0 : lvServiceTotal = 0 : lvDiscountTotal = 0 : lvTaxTotal = 0
        lvCustAmt = 0 : lvCheckTotal = 0 : lvCashTotal = 0 : lvCheckCnt = 0
        Dim lvMainPayType1 As String = "", lvMainPayType2 As String = "", lvMainPayType3 As String = "", lvMainPayType4 As String = ""
        ' local column variables -----------------------------------------------------------------------------end

        Me.Cursor = Cursors.WaitCursor
        ' In every format and row string passed to AddTable below, "#" separates columns and ";"
        ' ends a row.
        moPrintForm.vsp.TableSep = "#;"
        moPrintForm.vsp.StartDoc()
        lvOPDate = pvOPDate

        Call getMainPayType(lvMainPayType1, lvMainPayType2, lvMainPayType3, lvMainPayType4)

        ' 取出 OCHECK 之資料,若沒有則表示:招待
        vSQL = " SELECT  CheckNo, BillTime, CheckDate "
        vSQL = vSQL & ", OrderAmt, CustTotal, CheckAmt, CashAmt, DeductAmt "
        vSQL = vSQL & " , PayAmt1, PayAmt2, PayAmt3, PayAmt4 "
        vSQL = vSQL & ", Service,Discount,Tax,PayType "
        ' The database computes PayTypeAmt as the non-cash part of the bill, e.g. CheckAmt 500 and
        ' CashAmt 200 give 300.
        vSQL = vSQL & ", (CheckAmt-CashAmt) as PayTypeAmt, Remark, DelMark, CustNo "
        vSQL = vSQL & "  From OCHECK "
        vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(lvOPDate)
        vSQL = vSQL & "  ORDER BY CheckNo "

        rs = goFC.Execute(vSQL)

        ' With no bills the message is logged or shown, but execution continues, so the headers,
        ' summary sections and a count of 0 still print.
        If rs.EOF Then
            lvMsg = _T("沒有找到資料")
            If pbSilent Then
                WriteLog(lvMsg)
            Else
                frmMsg.ShowMsg(lvMsg)
            End If
        End If

        moPrintForm.fvHeader = _T("日報表") & FormatFS(lvOPDate, "YYYYMMDD")
        With moPrintForm.vsp
            .MarginLeft = 250
            .MarginRight = 250
            .MarginTop = 700
            .FontName = "Tahoma"
            .FontBold = True
            .FontSize = 11
            .LineSpacing = 120 : .SpaceBefore = 70
            .TextAlign = TextAlignSettings.taJustBottom
            ' This second alignment setting is the one in effect for the title paragraph.
            .TextAlign = TextAlignSettings.taLeftTop

            ln = "   " & _T("營業日報表")
            .Paragraph = ln
            moPrintForm.AddFGLine(ln)

            .TextAlign = TextAlignSettings.taLeftTop
            ln = _T("店名") & ": " & gStoreID
            .Paragraph = ln
            moPrintForm.AddFGLine(ln)

            ln = _T("營業日") & ": " & lvOPDate & "(" & CWeekDay(lvOPDate) & ")"
            .Paragraph = ln
            moPrintForm.AddFGLine(ln)

            moPrintForm.AddFGLine("")

            '-- 取出從 invoice2 來之資料
            Call DailySum58mm(lvOPDate, gStoreID)

            ' Print FlexGrid Table    =====
            If pbSilent Then
                ' Silent builds list no individual bills; ExitProc puts the checkbox back.
                chkTotalOnly.Checked = True
            End If
            .CurrentY = .CurrentY + 200
            .FontBold = False
            .FontSize = 9 : .TextAlign = TextAlignSettings.taJustBottom
            ' "<" left-aligns and ">" right-aligns a column, giving bill number 700 wide, amount
            ' 800 wide and remark/payment 1200 wide.
            s58mmLine = "<700#>800#<1200;"
            sFGLine = _T("單號#結帳額#備註/付款;")
            sLine = sFGLine
            ' The column header prints only when bills are listed; in silent mode it is always
            ' skipped because the box was just checked.
            If Not chkTotalOnly.Checked Then
                .AddTable(s58mmLine, "", sLine)
                moPrintForm.AddFGLine(sLine)
            End If
            ' === 檢查收入   
            lvInvoCnt = 0 : lvZeroCnt = 0 : lvCreditCnt = 0 : lvEMPCnt = 0
            lvOtherCnt = 0 : lvCancelCnt = 0 : lvInvAmt = 0
            Do Until rs.EOF

                lvBillTime = rs("BillTime") & ""
                lvCheckNo = rs("CheckNo") & ""
                sDelMark = rs("DelMark") & ""
                lvCustTotal = ValFS(rs("CustTotal") & "")
                lvCheckDate = rs("CheckDate") & ""
                lvOrderAmt = ValFS(rs("OrderAmt") & "")
                lvService = ValFS(rs("Service") & "")
                lvDeductAmt = ValFS(rs("DeductAmt") & "")      ' 成 本
                lvDiscount = ValFS(rs("Discount") & "")      ' 折 扣
                lvTax = ValFS(rs("Tax") & "")                ' 稅 捐
                lvCheckAmt = ValFS(rs("CheckAmt") & "")
                lvCashAmt = ValFS(rs("CashAmt") & "")
                lvDeductAmt = ValFS(rs("DeductAmt") & "")
                lvPayAmt1 = ValFS(rs("PayAmt1") & "") : lvPayAmt2 = ValFS(rs("PayAmt2") & "")
                lvPayAmt3 = ValFS(rs("PayAmt3") & "") : lvPayAmt4 = ValFS(rs("PayAmt4") & "")
                lvPayType = rs("PayType") & ""
                lvPayDscp = ""
                ' A failed lookup leaves the description blank rather than keeping stale text from
                ' the previous bill.
                If Not GetCodeDscp("PayType", lvPayType, lvPayDscp) Then lvPayDscp = ""           ' 找不到時為空白 避免異常
                ' Any positive deduction replaces the looked-up description with "-DM", though
                ' later steps can still overwrite it or append to it.
                If lvDeductAmt > 0 Then
                    lvPayDscp = "-DM"
                End If
                lvPayTypeAmt = ValFS(rs("PayTypeAmt") & "")
                lvRemark = rs("Remark") & ""
                If sDelMark = "X" Then
                    lvCancelCnt = lvCancelCnt + 1                ' 取消單數
                End If
                ' Cancelled bills (DelMark "X") are still counted and still add to every total.
                lvCheckCnt = lvCheckCnt + 1
                lvOrderTotal = lvOrderTotal + lvOrderAmt
                lvCustAmt = lvCustAmt + lvCustTotal
                lvCheckTotal = lvCheckTotal + lvCheckAmt
                lvCashTotal = lvCashTotal + lvCashAmt
                lvServiceTotal = lvServiceTotal + lvService
                lvDiscountTotal = lvDiscountTotal + lvDiscount
                lvTaxTotal = lvTaxTotal + lvTax
                lvCopyInvCash = 0
                lvCardType = ""
                ' INVOICE is queried per bill only when chkInvCash is checked or gvInputCardType
                ' is "Y"; otherwise lvCopyInvCash stays 0 and the bill's cash never reaches
                ' lvInvAmt.
                If chkInvCash.Checked Or gvInputCardType = "Y" Then
                    vSQL = "SELECT * FROM INVOICE "
                    vSQL = vSQL & " WHERE CheckNo = " & QuotStr(lvCheckNo)
                    vSQL = vSQL & "   AND DelMark <> 'X' "
                    rs2 = goFC.Execute(vSQL)
                    Do Until rs2.EOF
                        lvCopyInvCash = lvCopyInvCash + 1
                        ' Card types of all non-deleted invoices are concatenated, so two invoices
                        ' with types "V" and "M" give "VM".
                        lvCardType = lvCardType & rs2("CardType") & ""
                        rs2.MoveNext()
                    Loop
                    If lvPayDscp = _T("信用卡") And lvCardType <> "" Then
                        lvPayDscp = lvCardType
                    End If
                End If
                ' lvInvoCnt counts every bill with cash, while lvInvAmt adds that cash only when
                ' at least one live invoice was found.
                If lvCashAmt > 0 Then
                    lvInvoCnt = lvInvoCnt + 1
                    If lvCopyInvCash > 0 Then
                        lvInvAmt = lvInvAmt + lvCashAmt
                    End If
                End If
                lvPayoutAmt = 0
                ' For a negative bill, Orderi lines with a negative price and an item name
                ' starting with the payout text are summed through refCheckNo. A negative sum
                ' replaces the description with the payout label.
                If lvCheckAmt < 0 Then
                    vSQL = "Select Sum(Amt) as SumAmt"
                    vSQL = vSQL & "   From Orderi "
                    vSQL = vSQL & "  Where OPDate = " & goFC.QuotDate(lvOPDate)
                    vSQL = vSQL & "    And refCheckNo = " & QuotStr(lvCheckNo)
                    vSQL = vSQL & "    And Price < 0 "
                    vSQL = vSQL & "    And ItemName Like '" & _T("支出") & "%' "
                    rs1 = goFC.Execute(vSQL)
                    If Not rs1.EOF Then
                        lvPayoutAmt = ValFS(rs1("SumAmt") & "") '-取消的支出收款
                    End If
                    If lvPayoutAmt < 0 Then
                        lvPayDscp = _T("支出")
                    End If
                End If
                ' Types "1", "2" and "3" each add the non-cash part to their own total, e.g. type
                ' "2" with CheckAmt 1000 and CashAmt 400 adds 600 to lvCreditAmt. Type "X" spreads
                ' PayAmt1 to PayAmt4 over the four totals, and any other non-empty type goes to
                ' Other.
                Select Case lvPayType
                    Case ""
                        'Do nothing
                    Case "1"
                        lvZeroAmt = lvZeroAmt + (lvCheckAmt - lvCashAmt)   ' 零用金 
                        lvZeroCnt = lvZeroCnt + 1
                    Case "2"
                        lvCreditAmt = lvCreditAmt + (lvCheckAmt - lvCashAmt)   ' 掛帳金
                        lvCreditCnt = lvCreditCnt + 1
                    Case "3"
                        lvEMPAmt = lvEMPAmt + (lvCheckAmt - lvCashAmt)   ' 員工健保金
                        lvEMPCnt = lvEMPCnt + 1
                    Case "X"
                        lvZeroAmt = lvZeroAmt + lvPayAmt1
                        lvCreditAmt = lvCreditAmt + lvPayAmt2
                        lvEMPAmt = lvEMPAmt + lvPayAmt3
                        lvOtherAmt = lvOtherAmt + lvPayAmt4
                        lvOtherCnt = lvOtherCnt + 1
                    Case Else
                        lvOtherAmt = lvOtherAmt + (lvCheckAmt - lvCashAmt)
                        lvOtherCnt = lvOtherCnt + 1
                End Select

                ' Cash is appended only to bills that also have a pay type, giving text such as
                ' the card description, the cash label and then the amount.
                If lvPayType <> "" And lvCashAmt > 0 Then
                    If lvCashAmt > 0 Then
                        lvPayDscp = lvPayDscp & _T("+現金") & CStr(lvCashAmt)
                    End If
                End If

                ' A cancelled bill's remark is cut to two characters: characters 3–4 when its
                ' first four characters match the cancel text, otherwise the first two.
                If sDelMark = "X" Then
                    Select Case LeftFS(lvRemark, 4)
                        Case _T("帳單取消")
                            lvRemark = Mid(lvRemark, 3, 2)
                        Case Else
                            lvRemark = LeftFS(lvRemark, 2)
                    End Select
                End If

                ' The row holds the bill number, the amount in gAmtFmt and "remark/payment" in the
                ' three columns set by s58mmLine.
                sLine = ""
                sLine = sLine & lvCheckNo & "#"
                sLine = sLine & FormatFS(lvCheckAmt, gAmtFmt) & "#"
                sLine = sLine & lvRemark & "/" & lvPayDscp & ";"
                If Not chkTotalOnly.Checked Then
                    .AddTable(s58mmLine, sFGLine, sLine, "", "", True)
                    moPrintForm.AddFGLine(sLine)
                End If

                rs.MoveNext()
            Loop

            ' The summary shows the bill count, the void count only when nonzero, and the customer
            ' total formatted with thousands separators.
            sLine = "" : sLine = sLine & _T("帳單共") & lvCheckCnt & _T("筆")
            If lvCancelCnt > 0 Then
                sLine = sLine & _T("(作廢") & CStr(lvCancelCnt) & _T("筆)")
            End If
            sLine = sLine & _T(", 客數:") & FormatFS(lvCustAmt, "#,##0") & ";"
            ' The summary uses one centred column 2700 wide.
            s58mmLine = "^2700;"
            .TextAlign = TextAlignSettings.taCenterBottom
            .AddTable(s58mmLine, "", sLine)
            moPrintForm.AddFGLine(sLine)

            .FontSize = 11
            .CurrentY = .CurrentY + 200
            .LineSpacing = 120 : .SpaceBefore = 70
            .TextAlign = TextAlignSettings.taLeftTop

            ' The payment summary is written into the same open document after the bill list,
            ' using the font and alignment just reset above.
            Call PrintPaySum58mm(lvOPDate, gStoreID)    ' 印付款統計

            .FontSize = 10
            .FontBold = False

            ' The print timestamp goes to the printer document only, while the date line after it
            ' is also added to the grid.
            ln = _T("列印") & ": " & FormatFS(Now(), "yyyy-MM-dd HH:mm")
            .Paragraph = ln
            .CurrentY = .CurrentY + 300
            ln = _T("日期") & ": " & lvOPDate & "(" & CWeekDay(lvOPDate) & ")"
            .Paragraph = ln
            moPrintForm.AddFGLine(ln)

        End With
        ' Print FlexGrid Tabl End =====
        moPrintForm.vsp.EndDoc()
        Me.Cursor = Cursors.Default
        '--------------------------------------
        If pbSilent Then
        Else
            ' Outside silent mode the report prints directly only when the executable is AP209 and
            ' chkNoPreview is checked; otherwise it shows the preview dialog. Silent runs neither
            ' print nor show.
            If UCase(App.EXEName) = "AP209" And chkNoPreview.Checked Then
                moPrintForm.vsp.PrintDoc()
            Else
                moPrintForm.ShowDialog()        ' no thing for Console,Service process
            End If
        End If

ExitProc:
        ' Resume Next keeps a failure while restoring state from re-entering EH.
        On Error Resume Next
        Me.Cursor = Cursors.Default
        ' This puts back the checkbox state captured on entry, undoing the silent-mode override.
        chkTotalOnly.Checked = lbTotalOnly
        Exit Sub
EH:
        ' Silent runs record the error through ErrorSave, while interactive runs go through
        ' ErrorProc.
        If pbSilent Then
            ErrorSave("fmAP301_PrintDailyRpt58mm")
        Else
            ErrorProc("fmAP301_PrintDailyRpt58mm")
        End If
        GoTo ExitProc
        Resume Next
    End Sub

End Class
