' Prints the daily payment-type summary for one operating date onto the shared preview
' moPrintForm.vsp. Each printed row is mirrored to moPrintForm.AddFGLine, and short summary lines
' go to fgSlip and mvAR01SendBuf. One pass over the date's OCHECK rows with a non-empty BillTime
' builds per-payment-type counts and amounts, looks up invoices, and can list deleted or changed
' checks. Further queries then print cash income and expenses, the payment-type rows, the grand
' total, optional discount and price-cap breakdowns, the VCard and exception logs, and a
' configured signature block. Option Compare Text makes the file's =, <>, InStr and Select Case
' string tests case-insensitive.
Option Compare Text

Imports VSPrinter8Lib

Partial Public Class fmAP301
    Inherits Form

#Region "｜｜｜｜｜｜｜｜  Print PayTypeSum ｜｜｜｜｜｜｜｜"
    ''' <summary>
    ''' pvStoreID is used only when the VCard log is printed. The routine only appends to
    ''' moPrintForm, fgSlip and mvAR01SendBuf and never clears them, so it adds to whatever they
    ''' already hold.
    ''' </summary>
    Private Sub PRINTPAYTYPESUM(ByVal pvOPDate As Object, ByVal pvStoreID As Object)
        ' Any runtime error jumps to ErrorHandler, which reports it and resumes at nextdate.
        ' Everything after the failing step is skipped, while rows already added stay in the
        ' preview.
        On Error GoTo ErrorHandler
        Dim rs As FitsRS
        Dim rsx As FitsRS
        Dim rs2 As FitsRS
        Dim layoutA As String
        Dim sTitleA As String = ""
        Dim sTitleA2 As String = ""

        Dim X0 As Integer
        Dim OrderAmt As Object
        ' TotalA0 to TotalA4, TotalAX and TotalOther count checks per payment bucket: cash, types
        ' 1 to 4, split payment "X", and any other code. Pay1 to Pay4 hold the matching amounts.
        Dim TotalA0 As Object
        Dim TotalAN As Object
        Dim TotalA1 As Object
        Dim TotalA2 As Object
        Dim TotalA3 As Object
        Dim TotalA4 As Object
        Dim TotalAX As Object
        Dim TotalOther As Object

        Dim CheckDate As Object
        Dim BillTime As Object
        Dim OPDate As Object
        Dim CheckNo As Object
        Dim PayType As Object
        Dim PayTypeT As Decimal
        Dim PayTypeN As Object
        Dim PayTypeAmt As Object
        Dim DelMark As Object
        Dim MyMark As String = ""
        Dim Remark As Object
        Dim R As String = ""
        Dim vLine As Object
        Dim Qty8 As Integer
        ' Amt8 and Cash8 sum CheckAmt and CashAmt over the non-deleted checks. Amt8 becomes the
        ' printed grand total, and Cash8 becomes the cash-register figure.
        Dim Amt8 As Decimal
        Dim Cash8 As Decimal
        Dim PayAmt As Object
        Dim PayAmt1 As Decimal
        Dim PayAmt2 As Decimal
        Dim PayAmt3 As Decimal
        Dim PayAmt4 As Decimal
        Dim CheckAmt1 As Object
        Dim CustTotal As Object
        Dim FormatStr As String
        Dim Pay1 As Decimal
        Dim Pay2 As Decimal
        Dim Pay3 As Decimal
        Dim Pay4 As Decimal
        Dim PayX As Decimal
        Dim Service8 As Object
        Dim Discount8 As Object
        Dim Tax8 As Object
        Dim SumOrder As Decimal
        Dim SumService As Decimal
        Dim SumDiscount As Decimal
        Dim SumTax As Decimal
        Dim CntM As Object
        Dim MainName1 As String
        Dim MainName2 As String
        Dim MainName3 As String
        Dim MainName4 As String
        Dim DiscAmt3 As Object
        Dim DiscCnt3 As Object
        Dim CashAmt1 As Object

        Dim sWriteSlip As String
        Dim sWriteInvoice As String
        Dim sHS_TXNDetail As String
        Dim sAppLine As Object
        Dim sLogFileName As Object
        Dim sSign0301 As String

        Dim MiscAmt1 As Object
        Dim MiscType1 As Object

        Dim CountExpense As Object
        Dim CashIncome As Decimal
        Dim PriceCap8 As Object
        Dim rsDiscType As FitsRS

        ' WriteSlip is upper-cased so the later "HOLA" test matches however the parameter was
        ' typed. A missing parameter leaves it empty.
        sWriteSlip = ""
        If Not FitsDB.goFC.GetParamValue("WriteSlip", sWriteSlip) Then
            sWriteSlip = ""
        Else
            sWriteSlip = UCase(sWriteSlip)
        End If

        OPDate = pvOPDate
        ' PayTypeAmt is computed by the query as the non-cash part of each check. Ordering by
        ' CheckNo fixes the order of the change-list rows printed during the loop.
        vSQL = " SELECT  CheckNo, BillTime, CheckDate "
        vSQL = vSQL & ", OrderAmt, CustTotal, CheckAmt, CashAmt "
        vSQL = vSQL & ",  PayAmt1, PayAmt2, PayAmt3, PayAmt4 "
        vSQL = vSQL & ", Service,Discount,Tax,PayType "
        vSQL = vSQL & ", (CheckAmt-CashAmt) as PayTypeAmt, Remark, DelMark "
        vSQL = vSQL & "  From OCHECK "
        vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(OPDate)
        vSQL = vSQL & "   AND BillTime <> ''"
        vSQL = vSQL & "  ORDER BY CheckNo "
        rs = FitsDB.goFC.Execute(vSQL, 0)
        ' With no checks for a past date, the whole report is skipped. For the current gOPDate it
        ' still prints, with every total at zero.
        If rs.EOF Then
            If OPDate <> gOPDate Then GoTo nextdate
        End If

        ' The Object-typed counters are set to 0 so arithmetic on them starts from a number. The
        ' Decimal and Integer sums begin at zero as fresh locals on each call.
        TotalAN = 0
        PayTypeN = 0
        TotalA0 = 0
        TotalAX = 0
        TotalOther = 0
        TotalA1 = 0
        TotalA2 = 0
        TotalA3 = 0
        TotalA4 = 0
        Pay1 = 0
        Pay2 = 0
        Pay3 = 0
        Pay4 = 0
        PayTypeT = 0
        CntM = 0
        DiscCnt3 = 0
        DiscAmt3 = 0

        ' Two columns, left-aligned 1700 and right-aligned 1100 wide. Every row string built below
        ' uses '#' between cells and ';' to end a row.
        layoutA = "<1700#>1100;"
        sTitleA = _T("帳單異動明細#備 註;", "")

        ' Print rs
        Do While Not rs.EOF
            ' Appending "" turns a database null into an empty string before the value is tested
            ' or passed to ValFS.
            BillTime = rs("BillTime") & ""
            CheckNo = rs("CheckNo") & ""
            CustTotal = ValFS(rs("CustTotal") & "")
            CheckDate = rs("CheckDate") & ""
            OrderAmt = ValFS(rs("OrderAmt") & "")
            Service8 = ValFS(rs("Service") & "")

            Discount8 = ValFS(rs("Discount") & "")
            Tax8 = ValFS(rs("Tax") & "")
            CheckAmt1 = ValFS(rs("CheckAmt") & "")
            CashAmt1 = ValFS(rs("CashAmt") & "")
            PayAmt1 = ValFS(rs("PayAmt1") & "")
            PayAmt2 = ValFS(rs("PayAmt2") & "")
            PayAmt3 = ValFS(rs("PayAmt3") & "")
            PayAmt4 = ValFS(rs("PayAmt4") & "")
            PayType = rs("PayType") & ""
            DelMark = rs("DelMark") & ""

            ' This runs before the DelMark test, so the discount count and amount also include
            ' deleted checks. They are printed only in the YZX block.
            If Discount8 <> 0 Then
                DiscAmt3 += Discount8
                DiscCnt3 += 1
            End If

            MyMark = ""
            ' A blank or "-" payment type, or a code with no xxCODE row, leaves MyMark empty.
            If PayType = "" Or PayType = "-" Then
            Else
                vSQL = "SELECT * FROM xxCODE "
                ' On Postgres a plain string equality is case-sensitive, so the code type is
                ' compared in upper case there.
                If FitsDB.goFC.Dscp = DBType.Postgres Then
                    vSQL = vSQL & " WHERE upper(CodeType) = 'PAYTYPE' "
                Else
                    vSQL = vSQL & " WHERE CodeType = 'PayType' "
                End If
                vSQL = vSQL & "   AND Code = " & bmBase.QuotStr(PayType, False)
                rs2 = FitsDB.goFC.Execute(vSQL, 0)
                If Not rs2.EOF Then
                    MyMark = rs2("Dscp") & ""
                End If
            End If

            PayTypeAmt = ValFS(rs("PayTypeAmt") & "")
            Remark = rs("Remark") & ""

            ' Every invoice number of the check is appended to Remark, deleted or not, but only
            ' non-deleted invoices add to PayTypeT. Example: an empty remark with invoices A1 and
            ' A2 gives "/A1", then "/A1" + line break + "/A2".
            vSQL = "SELECT * FROM INVOICE "
            vSQL = vSQL & " WHERE CheckNo = " & bmBase.QuotStr(CheckNo, False)
            rsx = FitsDB.goFC.Execute(vSQL, 0)
            Do While Not rsx.EOF
                If rsx("DelMark") & "" = "" Then
                    PayTypeT = PayTypeT + ValFS(rsx("InvAmt") & "")
                End If
                If Remark <> "" Then
                    Remark = Remark & vbCrLf & "/" & rsx("InvNo")
                Else
                    Remark = Remark & "/" & rsx("InvNo")
                End If
                rsx.MoveNext()
            Loop

            ' The change list prints only when chkTotalOnly is ticked. chkNoCheckUpdList hides its
            ' rows, but CntM still counts them, so the count line is still sent.
            If chkTotalOnly.Checked Then
                If DelMark = "X" Then
                    If chkNoCheckUpdList.Checked Then
                    Else
                        ' A deleted check whose remark starts with the 作廢 marker is labelled with
                        ' that word. Any other deleted check is labelled 取消.
                        If LeftFS(Remark, 2) = _T("作廢", "") Then
                            R = CheckNo & "#" & _T("作廢", "") & ";"
                        Else
                            R = CheckNo & "#" & _T("取消", "") & ";"
                        End If
                        ' The first row starts a new table with its header. Later rows pass True
                        ' for the last AddTable argument, so they are appended under the same
                        ' header instead of repeating it.
                        If CntM = 0 Then
                            moPrintForm.vsp.AddTable(layoutA, sTitleA, R)
                            moPrintForm.AddFGLine(R) '20140602
                        Else
                            moPrintForm.vsp.AddTable(layoutA, sTitleA, R, "", "", True)
                            moPrintForm.AddFGLine(R) '20140602
                        End If
                    End If
                    CntM = CntM + 1
                    ' Deleted checks skip every total below, not just the rest of this block.
                    GoTo NextX0
                End If

                ' A 12-character check number containing "-", e.g. "ABCDEFG-1234", is listed with
                ' its amount as a changed check. Unlike deleted checks, it still falls through and
                ' is counted in the totals.
                If Len(CheckNo) = 12 And InStr(1, CheckNo, "-") > 0 Then
                    If chkNoCheckUpdList.Checked Then
                    Else
                        R = CheckNo & "#" & CheckAmt1 & ";"
                        If CntM = 0 Then
                            moPrintForm.vsp.AddTable(layoutA, sTitleA, R)
                            moPrintForm.AddFGLine(R) '20140602
                        Else
                            moPrintForm.vsp.AddTable(layoutA, sTitleA, R, "", "", True)
                            moPrintForm.AddFGLine(R) '20140602
                        End If
                    End If
                    CntM = CntM + 1
                End If
            End If

            ' Deleted checks are excluded from the totals even when chkTotalOnly is off.
            If DelMark = "X" Then GoTo NextX0

            X0 += 1
            SumOrder += OrderAmt
            Qty8 += CustTotal
            Amt8 += CheckAmt1
            Cash8 += CashAmt1
            SumService += Service8
            SumDiscount += Discount8
            SumTax += Tax8

            ' The NI amount is the sum of ORDERI items tied to this check with RefKPType 'NI',
            ' capped at PayAmt3. Example: items summing to 500 with PayAmt3 of 300 add 300.
            If chkPayType3NI.Checked Then
                vSQL = "Select Sum(Amt) as SumAmt From Orderi"
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(OPDate)
                vSQL = vSQL & "   AND RefCheckNo = " & bmBase.QuotStr(CheckNo, False)
                vSQL = vSQL & "   AND RefKPType = 'NI' "
                rsx = FitsDB.goFC.Execute(vSQL, 0)
                TotalAN = ValFS(rsx("SumAmt") & "")
                If TotalAN > PayAmt3 Then TotalAN = PayAmt3
                PayTypeN += TotalAN
            End If

            ' Cash-only checks ("") add no amount here because cash is already in Cash8. They
            ' count only when CashAmt is positive. Types 1 to 4 add the non-cash part: CheckAmt
            ' 1000 with CashAmt 200 and type "2" adds 800 to Pay2 and 1 to TotalA2.
            Select Case PayType
                Case ""
                    If CashAmt1 > 0 Then
                        TotalA0 += 1
                    End If
                Case "1"
                    Pay1 += CheckAmt1 - CashAmt1
                    TotalA1 += 1
                Case "2"
                    Pay2 += CheckAmt1 - CashAmt1
                    TotalA2 += 1
                Case "3"
                    Pay3 += CheckAmt1 - CashAmt1
                    TotalA3 += 1
                Case "4"
                    Pay4 += CheckAmt1 - CashAmt1
                    TotalA4 += 1
                ' A split payment adds each PayAmtN to its own bucket but normally counts only in
                ' TotalAX. Under HOLA, each positive part also adds 1 to that bucket's count, so
                ' one check can be counted several times.
                Case "X"
                    Pay1 = Pay1 + PayAmt1
                    Pay2 = Pay2 + PayAmt2
                    Pay3 = Pay3 + PayAmt3
                    Pay4 = Pay4 + PayAmt4
                    TotalAX = TotalAX + 1
                    If sWriteSlip = "HOLA" Then
                        If CashAmt1 > 0 Then
                            TotalA0 += 1
                        End If
                        If PayAmt1 > 0 Then
                            TotalA1 += 1
                        End If
                        If PayAmt2 > 0 Then
                            TotalA2 += 1
                        End If
                        If PayAmt3 > 0 Then
                            TotalA3 += 1
                        End If
                        If PayAmt4 > 0 Then
                            TotalA4 += 1
                        End If
                    End If
                ' Unknown codes, including "-", are counted in TotalOther. Their rows are later
                ' rebuilt from a grouped query, not from PayX.
                Case Else
                    PayX += CheckAmt1 - CashAmt1
                    TotalOther += 1
            End Select
            If PayType <> "" And CashAmt1 > 0 Then
                If CashAmt1 > 0 Then
                    MyMark = MyMark & _T("+現金", "") & CashAmt1
                End If
            End If

' Jump target for deleted checks, so the record pointer still advances.
NextX0:
            rs.MoveNext()
        Loop

        ' The change count goes into mvAR01SendBuf, followed by a blank line, only when at least
        ' one change was counted.
        If CntM > 0 Then
            vLine = " *" & _T("帳單異動筆數", "") & ": " & CntM & vbCrLf
            mvAR01SendBuf = mvAR01SendBuf & vLine & vbCrLf
        End If

        With moPrintForm.vsp
            ' For the YZX app, the discount count and amount are printed. Freight is also printed,
            ' taken as the summed PO_H MiscAmt for orders dated on this day.
            If gvCustApp = "YZX" Then
                layoutA = "<1250#>1400;"
                vLine = _T("折扣筆數", "") & "#" & DiscCnt3
                .AddTable(layoutA, "", vLine & ";")
                moPrintForm.AddFGLine(vLine)

                vLine = _T("折扣金額", "") & "#" & FormatFS(DiscAmt3, gAmtFmt)
                .AddTable(layoutA, "", vLine & ";")
                moPrintForm.AddFGLine(vLine)
                CashIncome = 0
                vSQL = "Select Sum(MiscAmt) as MiscAmt From PO_H"
                vSQL = vSQL & " Where OrderDate = " & FitsDB.goFC.QuotDate(OPDate)
                rs = FitsDB.goFC.Execute(vSQL, 0)
                If Not rs.EOF Then
                    CashIncome = ValFS(rs("MiscAmt") & "")
                End If
                vLine = _T("運費金額", "") & "#" & FormatFS(CashIncome, gAmtFmt)
                .AddTable(layoutA, "", vLine & ";")
                moPrintForm.AddFGLine(vLine)
            End If

            .TextAlign = TextAlignSettings.taRightMiddle

            MiscAmt1 = 0
            ' Expense items are ORDERI rows whose name starts with 支出. The BillTime test in the
            ' WHERE clause drops items with no matching check, so the LEFT JOIN keeps only items
            ' on checks with a BillTime.
            vSQL = "SELECT Count(i.ItemName) as CountExpense, Sum(i.Amt) as SumExpense "
            vSQL = vSQL & "  FROM ORDERI i LEFT JOIN OCHECK c ON i.Refcheckno = c.checkno "
            vSQL = vSQL & "  Where i.OPDate = " & FitsDB.goFC.QuotDate(OPDate)
            vSQL = vSQL & "  AND i.ItemName like " & bmBase.QuotStr(_T("支出", "") & "%", False)
            vSQL = vSQL & "  AND c.BillTime <> '' "
            rs = FitsDB.goFC.Execute(vSQL, 0)
            If Not rs.EOF Then
                CountExpense = ValFS(rs("CountExpense") & "")
                MiscAmt1 = ValFS(rs("SumExpense") & "")
            End If

            ' Cash income is shown net of expenses: Cash8 of 1500 with 200 of expenses prints 1300
            ' and 200. The register-cash row below still shows the gross 1500.
            If MiscAmt1 <> 0 Then
                .FontBold = False
                layoutA = "<1250#>1400;"
                vLine = _T("現金收入", "") & "#" & FormatFS(Cash8 - MiscAmt1, gAmtFmt)
                .AddTable(layoutA, "", vLine & ";")
                moPrintForm.AddFGLine(vLine)
                vLine = _T("現金支出", "") & "#" & FormatFS(MiscAmt1, gAmtFmt)
                .AddTable(layoutA, "", vLine & ";")
                moPrintForm.AddFGLine(vLine)
            End If

            If sWriteSlip = "HOLA" Then
            End If

            ' The payment rows are printed bold at size 11 after a small gap. The empty AddFGLine
            ' mirrors that gap in the grid copy.
            .FontSize = 11
            .FontBold = True
            .CurrentY = .CurrentY + 100
            moPrintForm.AddFGLine("")

            .TextAlign = TextAlignSettings.taRightMiddle

            MainName1 = ""
            MainName2 = ""
            MainName3 = ""
            MainName4 = ""
            ' The four labels come from getMainPayType. The payment-type rows below print their
            ' labels in this order.
            getMainPayType(MainName1, MainName2, MainName3, MainName4)

            ' Three columns: label, count with the 筆 suffix, and amount formatted with gAmtFmt.
            FormatStr = "<1200#>900#>1300;"
            ' The cash row is always printed, even when both its count and amount are zero.
            vLine = _T("收銀現金", "") & "#" & TotalA0 & _T("筆", "") & "#" & FormatFS(Cash8, gAmtFmt)
            .AddTable(FormatStr, "", vLine & ";")
            moPrintForm.AddFGLine(vLine)
            ' A bucket row is skipped only when its count, amount and label are all empty. A
            ' labelled bucket with nothing in it still prints as 0筆 and 0.
            If TotalA1 = 0 And Pay1 = 0 And MainName1 = "" Then
            Else
                vLine = MainName1 & "#" & TotalA1 & _T("筆", "") & "#" & FormatFS(Pay1, gAmtFmt)
                .AddTable(FormatStr, "", vLine & ";")
                moPrintForm.AddFGLine(vLine)
            End If

            If TotalA2 = 0 And Pay2 = 0 And MainName2 = "" Then
            Else
                vLine = MainName2 & "#" & TotalA2 & _T("筆", "") & "#" & FormatFS(Pay2, gAmtFmt)
                .AddTable(FormatStr, "", vLine & ";")
                moPrintForm.AddFGLine(vLine)
            End If

            If TotalA3 = 0 And Pay3 = 0 And MainName3 = "" Then
            Else
                vLine = MainName3 & "#" & TotalA3 & _T("筆", "") & "#" & FormatFS(Pay3, gAmtFmt)
                .AddTable(FormatStr, "", vLine & ";")
                moPrintForm.AddFGLine(vLine)
            End If

            If TotalA4 = 0 And Pay4 = 0 And MainName4 = "" Then
            Else
                vLine = MainName4 & "#" & TotalA4 & _T("筆", "") & "#" & FormatFS(Pay4, gAmtFmt)
                .AddTable(FormatStr, "", vLine & ";")
                moPrintForm.AddFGLine(vLine)
            End If

            ' The split-payment row shows only a count, because its amounts are already included
            ' in buckets 1 to 4.
            If TotalAX > 0 Then
                vLine = "複式" & TotalAX & _T("筆", "") & "##"
                .AddTable(FormatStr, "", vLine & ";")
                moPrintForm.AddFGLine(vLine)
            End If

            If TotalOther > 0 Then
                ' This repeats the loop's filters and excludes the handled codes, so each other
                ' payment type gets its own count and non-cash sum.
                vSQL = "SELECT PayType, Count(*) as CountPayType "
                vSQL = vSQL & "    , Sum(CheckAmt - CashAmt) as PayAmt "
                vSQL = vSQL & " From OCHECK"
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(OPDate)
                vSQL = vSQL & "   AND BillTime <> ''"
                vSQL = vSQL & "   AND DelMark <> 'X'"
                vSQL = vSQL & "   and PayType <> ''"
                vSQL = vSQL & "   and PayType <> '1'"
                vSQL = vSQL & "   and PayType <> '2'"
                vSQL = vSQL & "   and PayType <> '3'"
                vSQL = vSQL & "   and PayType <> '4'"
                vSQL = vSQL & "   and PayType <> 'X'"
                vSQL = vSQL & " group by paytype "
                vSQL = vSQL & " order by PayType"
                rs = FitsDB.goFC.Execute(vSQL, 0)
                Do While Not rs.EOF
                    PayType = rs("PayType") & ""
                    R = ""

                    ' When a description is found, it replaces the code as the row label.
                    ' Otherwise the raw code is printed.
                    If GetCodeDscp("PayType", PayType, MyMark, "", Nothing) = False Then
                    Else
                        PayType = MyMark & ""
                    End If

                    PayAmt = rs("PayAmt") & ""

                    vLine = PayType & "#" & rs("CountPayType") & _T("筆", "") & "#" & FormatFS(PayAmt, gAmtFmt)
                    .AddTable(FormatStr, "", vLine & ";")
                    moPrintForm.AddFGLine(vLine)

                    rs.MoveNext()
                Loop
            End If

            ' The grand total is the CheckAmt sum of the non-deleted checks, which includes the
            ' cash and every payment bucket.
            vLine = _T("結帳總額##", "") & FormatFS(Amt8, gAmtFmt)
            .AddTable(FormatStr, "", vLine & ";")
            moPrintForm.AddFGLine(vLine)

            ' fgSlip gets a "D" row with tab-separated label and amount: always for cash, and for
            ' a bucket only when it has a label.
            fgSlip.AddItem("D" & vbTab & _T("現金收入", "") & vbTab & Cash8)
            If MainName1 <> "" Then fgSlip.AddItem("D" & vbTab & MainName1 & vbTab & ValFS(Pay1))
            If MainName2 <> "" Then fgSlip.AddItem("D" & vbTab & MainName2 & vbTab & ValFS(Pay2))
            If MainName3 <> "" Then fgSlip.AddItem("D" & vbTab & MainName3 & vbTab & ValFS(Pay3))
            If MainName4 <> "" Then fgSlip.AddItem("D" & vbTab & MainName4 & vbTab & ValFS(Pay4))

            ' mvAR01SendBuf always gets the cash line, but gets a bucket line only when that
            ' bucket's amount is positive.
            vLine = "=>" & _T("現金收入", "") & ": " & Cash8
            mvAR01SendBuf = mvAR01SendBuf & vLine & vbCrLf
            If ValFS(Pay1) > 0 Then
                vLine = "=>" & MainName1 & ": " & Pay1
                mvAR01SendBuf = mvAR01SendBuf & vLine & vbCrLf
            End If
            If ValFS(Pay2) > 0 Then
                vLine = "=>" & MainName2 & ": " & Pay2
                mvAR01SendBuf = mvAR01SendBuf & vLine & vbCrLf
            End If
            If ValFS(Pay3) > 0 Then
                vLine = "=>" & MainName3 & ": " & Pay3
                mvAR01SendBuf = mvAR01SendBuf & vLine & vbCrLf
            End If
            If ValFS(Pay4) > 0 Then
                vLine = "=>" & MainName4 & ": " & Pay4
                mvAR01SendBuf = mvAR01SendBuf & vLine & vbCrLf
            End If

            '********************
            '折扣異動清單
            '********************
            .CurrentY = .CurrentY + 100
            ' The discount breakdown groups the non-deleted checks by the stored Remark column,
            ' without the invoice numbers added in the loop. The header prints only if rows exist,
            ' and groups whose amount sums to zero are skipped.
            If chkSumByDiscType.Checked Then
                vSQL = "SELECT Remark, Count(*) as CountRemark, Sum(CheckAmt) as SumCheckAmt "
                vSQL = vSQL & " From OCHECK"
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(OPDate)
                vSQL = vSQL & "   AND BillTime <> '' "
                vSQL = vSQL & "   AND delmark <> 'X'"
                vSQL = vSQL & " GROUP BY Remark"
                vSQL = vSQL & " order By Remark"
                rs = FitsDB.goFC.Execute(vSQL, 0)
                If Not rs.EOF Then
                    .CurrentY = .CurrentY + 200
                    FormatStr = "<1100#>800#>900;"
                    sTitleA2 = _T("折扣異動#筆數#業績;", "")
                    .AddTable(FormatStr, "", sTitleA2)
                    moPrintForm.AddFGLine(sTitleA2) '20140609
                End If
                layoutA = "<1100#>800#>900;"

                Do While Not rs.EOF
                    MiscType1 = rs("Remark") & ""
                    If ValFS(rs("sumCheckAmt") & "") = 0 Then
                    Else
                        R = ""
                        R = R & rs("Remark") & "#"
                        R = R & rs("CountRemark") & _T("筆", "") & "#"
                        R = R & FormatFS(ValFS(rs("sumCheckAmt") & ""), gAmtFmt) & ";"
                        .AddTable(FormatStr, sTitleA2, R, "", "", True)
                        moPrintForm.AddFGLine(R) '20140603
                    End If
                    rs.MoveNext()
                Loop

                ' Distinct price caps of discount items ('D') for this date drive a second
                ' breakdown. It is printed only when at least one cap exists.
                vSQL = "select distinct pricecap from orderi "
                vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(OPDate)
                vSQL = vSQL & "   and pricetype = 'D' "
                vSQL = vSQL & " order by pricecap "
                rsDiscType = FitsDB.goFC.Execute(vSQL, 0)

                If Not rsDiscType.EOF Then
                    .CurrentY = .CurrentY + 200
                    FormatStr = "<1100#>800#>900;"
                    sTitleA2 = _T("折價異動#筆數#業績;", "")
                    .AddTable(FormatStr, "", sTitleA2)
                    moPrintForm.AddFGLine(sTitleA2)

                    ' The first row, with a blank label, covers checks that have no discount item.
                    ' An aggregate query always returns one row, so no EOF test is needed.
                    vSQL = "SELECT Count(*) as CountRemark, Sum(CheckAmt) as SumCheckAmt "
                    vSQL = vSQL & " From OCHECK"
                    vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(OPDate)
                    vSQL = vSQL & "   AND BillTime <> '' "
                    vSQL = vSQL & "   AND delmark <> 'X'"
                    vSQL = vSQL & "   And checkno not in ( "
                    vSQL = vSQL & " select distinct refcheckno from orderi "
                    vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(OPDate)
                    vSQL = vSQL & "   and pricetype = 'D' "
                    vSQL = vSQL & " )"
                    rs = FitsDB.goFC.Execute(vSQL, 0)
                    If Not ValFS(rs("sumCheckAmt") & "") = 0 Then
                        R = ""
                        R = R & "" & "#"
                        R = R & rs("CountRemark") & _T("筆#", "")
                        R = R & FormatFS(ValFS(rs("sumCheckAmt") & ""), gAmtFmt) & ";"
                        .AddTable(FormatStr, sTitleA2, R, "", "", True)
                        moPrintForm.AddFGLine(R)
                    End If
                End If

                ' One row per price cap covers checks holding an item with that cap. A check with
                ' items of two caps is counted in both rows.
                Do While Not rsDiscType.EOF
                    PriceCap8 = rsDiscType("PriceCap") & ""
                    vSQL = "SELECT Count(*) as CountRemark, Sum(CheckAmt) as SumCheckAmt "
                    vSQL = vSQL & " From OCHECK"
                    vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(OPDate)
                    vSQL = vSQL & "   AND BillTime <> '' "
                    vSQL = vSQL & "   AND delmark <> 'X'"
                    vSQL = vSQL & "   And checkno in ( "
                    vSQL = vSQL & " select distinct refcheckno from orderi "
                    vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(OPDate)
                    vSQL = vSQL & "   and pricetype = 'D' "
                    vSQL = vSQL & "   and pricecap = " & bmBase.QuotStr(PriceCap8, False)
                    vSQL = vSQL & " )"
                    rs = FitsDB.goFC.Execute(vSQL, 0)
                    If Not ValFS(rs("sumCheckAmt") & "") = 0 Then
                        R = ""
                        R = R & PriceCap8 & "#"
                        R = R & rs("CountRemark") & _T("筆", "") & "#"
                        R = R & FormatFS(ValFS(rs("sumCheckAmt") & ""), gAmtFmt) & ";"
                        .AddTable(FormatStr, sTitleA2, R, "", "", True)
                        moPrintForm.AddFGLine(R) '20140603
                    End If
                    rsDiscType.MoveNext()
                Loop
            End If
            '********************
            '折扣異動清單 END
            '********************

            If mvBatchKey <> "" Then
                ' When a batch key is set, the VCard log for this date and store follows after a
                ' small gap.
                .CurrentY = .CurrentY + 100
                PrintVCardLog(OPDate, pvStoreID)
            End If

            ' Exception entries are matched by ProgID, built as the date in YYYYMMDD form followed
            ' by "LOG". They print in FileDate order, as ActionID and message.
            sLogFileName = FormatFS(pvOPDate, "YYYYMMDD") & "LOG"
            vSQL = "Select * From xxAPLog"
            vSQL = vSQL & " Where ProgID = " & bmBase.QuotStr(sLogFileName, False)
            vSQL = vSQL & " Order By FileDate "
            rs = FitsDB.goFC.Execute(vSQL, 0)
            If Not rs.EOF Then
                .CurrentY = .CurrentY + 200
                .FontSize = 10
                .FontBold = False
                FormatStr = "<1400#<2000;"
                sTitleA2 = _T(" 異常記錄#  說  明;", "")
                .AddTable(FormatStr, "", sTitleA2)
                moPrintForm.AddFGLine(sTitleA2)
                Do While Not rs.EOF
                    R = ""
                    R = R & rs("ActionID") & "#"
                    R = R & rs("LogMsg") & ";"
                    .AddTable(FormatStr, sTitleA2, R, "", "", True)
                    moPrintForm.AddFGLine(R)
                    rs.MoveNext()
                Loop
                .CurrentY = .CurrentY + 200
            End If

            ' The Sign0301 text is trimmed, and each literal \n becomes a line break. Example:
            ' "Cashier\nManager" prints as two lines in bold size 14 after an empty paragraph.
            sSign0301 = ""
            If Not FitsDB.goFC.GetParamValue("Sign0301", sSign0301) Then
                sSign0301 = ""
            Else
                sSign0301 = Trim(sSign0301)
                sSign0301 = Replace(sSign0301, "\n", vbCrLf)
            End If
            If sSign0301 <> "" Then
                .FontSize = 14
                .FontBold = True
                .Paragraph = ""
                R = sSign0301
                .Paragraph = R
            End If

            .TextAlign = TextAlignSettings.taRightMiddle
        End With

        sAppLine = GetSetting("SYS", "ID", "IDMENUTITLE", "")
        sWriteInvoice = ""
        sHS_TXNDetail = ""

        If Not FitsDB.goFC.GetParamValue("WriteInvoice", sWriteInvoice) Then
            sWriteInvoice = ""
        Else
            sWriteInvoice = UCase(sWriteInvoice)
        End If

        If Not FitsDB.goFC.GetParamValue("HS_TXNDetail", sHS_TXNDetail) Then
            sHS_TXNDetail = ""
        Else
            sHS_TXNDetail = UCase(sHS_TXNDetail)
        End If

        Select Case sWriteInvoice
            Case "WISE"
            Case "ANGL"
        End Select

' Shared exit for a normal finish, for the early skip when a past date has no checks, and for the
' error path.
nextdate:
        On Error Resume Next
        Exit Sub
' The error is reported under this routine's name, and execution resumes at nextdate, which ends
' the routine.
ErrorHandler:
        ErrorProc("fmAP301_PrintPayTypeSum")
        Resume nextdate
        Resume Next
    End Sub
#End Region

End Class
