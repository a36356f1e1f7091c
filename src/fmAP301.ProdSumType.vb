Option Compare Text

Imports System.Math
Imports C1.C1Excel
Imports ADODB

Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prints one department's daily summary for pvOPDate to both the print page and the grid
    ''' listing. pvStoreID is not used in this method.
    ''' </summary>
    Private Sub DailyProdSumType(ByVal pvOPDate As String, ByVal pvStoreID As String _
                    , ByVal pvKPType As String, ByVal pvKPTypeName As String)
        ' Any runtime error below jumps to ErrorHandler, which reports it and then leaves through
        ' GoToEndProc, so a failed query ends this department's block partway, with whatever lines
        ' were already added to the page and grid left in place.
        On Error GoTo ErrorHandler
        Dim lvRS As FitsRS
        Dim lvParagraph As Object
        ' The string date is held as an Object so that the same value can go to goFC.QuotDate for
        ' both the PRODRPT query and the two orderi queries.
        Dim lvOPDate As Object = pvOPDate
        Dim lvPBBAmt, lvProdAmt, lvInAmt, lvOutAmt, lvAMTT, lvAMTG, lvODAmt As Object
        Dim lvSummaryTotal, lvAdjustPCAmt, lvAdjAmt, lvBBAmt As Object

        '取得昨日庫存
        bmADODB.vSQL = " Select Sum(PCQty * Price) as SumPCAmt "
        ' The query is started on bmADODB.vSQL but continued and run through plain vSQL, so the
        ' code relies on both names reaching the same variable.
        vSQL = vSQL & "  , Sum(BBQty * Price) As SumBBAmt"
        vSQL = vSQL & "  , Sum(Qty * Price) As SumProdAmt"
        vSQL = vSQL & "  , Sum(InQty * Price) As SumInAmt"
        vSQL = vSQL & "  , Sum(OutQty * Price) As SumOutAmt"
        vSQL = vSQL & "  , Sum(ODQty * Price) As SumODAmt"
        vSQL = vSQL & "  , Sum(GQty  * Price ) As SumGAmt"
        vSQL = vSQL & "  , Sum(TQty * Price) As SumTAmt"
        vSQL = vSQL & "  , Sum(AdjustQty * Price) As SumAdjustAmt"
        vSQL = vSQL & "  , Sum(SaleQty * Price) As SumSaleAmt"
        vSQL = vSQL & "  From PRODRPT "
        ' Every sum is per-product quantity times the PRODRPT price, taken for this date and
        ' department only.
        vSQL = vSQL & "  WHERE ProdDate = " & goFC.QuotDate(lvOPDate)
        vSQL = vSQL & "    and refKPType = " & QuotStr(pvKPType, False)
        lvRS = goFC.Execute(vSQL, 0)
        ' A zero for every amount here makes the all-zero test below true, so the department is
        ' skipped.
        If lvRS.EOF Then
            lvPBBAmt = 0
            lvAdjustPCAmt = 0
            lvProdAmt = 0
            lvInAmt = 0
            lvOutAmt = 0
            lvODAmt = 0
            lvAMTT = 0
            lvAMTG = 0
            lvSummaryTotal = 0
            lvAdjAmt = 0
        Else
            ' Appending "" turns a null sum, which comes from no matching rows, into a string
            ' before ValFS.
            lvPBBAmt = ValFS(lvRS("SumBBAmt") & "")
            lvProdAmt = ValFS(lvRS("SumProdAmt") & "")
            lvInAmt = ValFS(lvRS("SumInAmt") & "")
            lvOutAmt = ValFS(lvRS("SumOutAmt") & "")
            lvAMTG = ValFS(lvRS("SumGAmt") & "")
            lvAMTT = ValFS(lvRS("SumTAmt") & "")
            lvODAmt = ValFS(lvRS("SumODAmt") & "")
            ' SumSaleAmt becomes the sales total, and SumPCAmt below becomes today's stock.
            lvSummaryTotal = ValFS(lvRS("SumSaleAmt") & "")
            lvAdjustPCAmt = ValFS(lvRS("SumPCAmt") & "")
            lvAdjAmt = ValFS(lvRS("SumAdjustAmt") & "")
        End If

        ' A department with all these amounts at zero prints nothing. lvAdjAmt is not tested, so a
        ' count difference alone does not make the department print.
        If lvPBBAmt = 0 And lvSummaryTotal = 0 And lvAdjustPCAmt = 0 _
            AndAlso (lvProdAmt = 0 And lvInAmt = 0) _
            AndAlso (lvAMTG = 0 And lvAMTT = 0 And lvODAmt = 0 And lvOutAmt = 0) Then
            '20070324 暫時解決空白頁問題
        Else
            ' Yesterday's stock comes from BBQty on today's PRODRPT rows, not from the previous
            ' day's rows.
            lvBBAmt = lvPBBAmt
            ' vsp is the print page, and every line written to it is also passed to
            ' moPrintForm.AddFGLine, so that the page and the grid listing get the same lines in
            ' the same order.
            With moPrintForm.vsp
                .FontSize = 11
                .FontBold = True

                .FontSize = 11

                ' A 3400-wide rule opens each department block, and a 3650-wide rule closes it
                ' after the last line.
                .DrawLine(.CurrentX, .CurrentY, .CurrentX + 3400, .CurrentY)
                ' The blank paragraph on the page is matched by a blank grid line, which keeps the
                ' grid in step with the page.
                .Paragraph = ""
                lvParagraph = ""
                Call moPrintForm.AddFGLine(lvParagraph)

                ' Pulls the header back up over the blank paragraph that was just added.
                .CurrentY = .CurrentY - 200
                lvParagraph = "部門:" & pvKPType & "-" & pvKPTypeName
                .Paragraph = lvParagraph
                Call moPrintForm.AddFGLine(lvParagraph)

                '昨日庫存
                .CtlText = "昨日庫存: " & FixLenRight(Format(lvBBAmt, gAmtFmt), 10) & vbCrLf
                ' The page gets Format output passed through FixLenRight with width 10, while the
                ' grid gets FormatFS output, so the two listings can differ in spacing.
                lvParagraph = "昨日庫存: " & FormatFS(lvBBAmt, gAmtFmt)
                Call moPrintForm.AddFGLine(lvParagraph)

                '生產金額
                .CtlText = "生產金額: " & FixLenRight(Format(lvProdAmt, gAmtFmt), 10) & vbCrLf
                ' Yesterday's stock, production, sales total and today's stock always print, while
                ' transfers in and out, scrap, public relations, tasting, count difference and
                ' both price lines print only when they are non-zero.
                lvParagraph = "生產金額: " & FormatFS(lvProdAmt, gAmtFmt)
                Call moPrintForm.AddFGLine(lvParagraph)


                '轉入
                If lvInAmt <> 0 Then
                    .CtlText = "+ 轉入: " & FixLenRight(Format(lvInAmt, gAmtFmt), 10) & vbCrLf
                    lvParagraph = "+ 轉入: " & FormatFS(lvInAmt, gAmtFmt)
                    Call moPrintForm.AddFGLine(lvParagraph)
                End If

                '轉出金額 (−)
                If lvOutAmt <> 0 Then
                    .CtlText = "- 轉出: " & FixLenRight(Format(lvOutAmt, gAmtFmt), 10) & vbCrLf
                    lvParagraph = "- 轉出: " & FormatFS(lvOutAmt, gAmtFmt)
                    Call moPrintForm.AddFGLine(lvParagraph)
                End If

                '報廢金額
                If lvODAmt <> 0 Then
                    .CtlText = "- 報廢: " & FixLenRight(Format(lvODAmt, gAmtFmt), 10) & vbCrLf
                    lvParagraph = "- 報廢: " & FormatFS(lvODAmt, gAmtFmt)
                    Call moPrintForm.AddFGLine(lvParagraph)
                End If

                '公關金額
                If lvAMTG <> 0 Then
                    .CtlText = "- 公關: " & FixLenRight(Format(lvAMTG, gAmtFmt), 10) & vbCrLf
                    lvParagraph = "- 公關: " & FormatFS(lvAMTG, gAmtFmt)
                    Call moPrintForm.AddFGLine(lvParagraph)
                End If

                '試吃
                If lvAMTT <> 0 Then
                    .CtlText = "- 試吃: " & FixLenRight(Format(lvAMTT, gAmtFmt), 10) & vbCrLf
                    lvParagraph = "- 試吃: " & FormatFS(lvAMTT, gAmtFmt)
                    Call moPrintForm.AddFGLine(lvParagraph)
                End If

                '銷售總額
                .Paragraph = "銷售總額: " & FixLenRight(Format(lvSummaryTotal, gAmtFmt), 10)
                lvParagraph = "銷售總額: " & FormatFS(lvSummaryTotal, gAmtFmt)
                Call moPrintForm.AddFGLine(lvParagraph)


                '本日庫存
                .CtlText = "本日庫存: " & FixLenRight(Format(lvAdjustPCAmt, gAmtFmt), 10) & vbCrLf
                lvParagraph = "本日庫存: " & FormatFS(lvAdjustPCAmt, gAmtFmt)
                Call moPrintForm.AddFGLine(lvParagraph)

                '盤差金額
                If lvAdjAmt <> 0 Then
                    ' This line is not padded, so it does not line up with the amounts above.
                    .CtlText = "盤差金額: " & FormatFS(lvAdjAmt, gAmtFmt) & vbCrLf
                    lvParagraph = "盤差金額: " & FormatFS(lvAdjAmt, gAmtFmt)
                    Call moPrintForm.AddFGLine(lvParagraph)
                End If

                '價差金額

                bmADODB.vSQL = " Select sum( i.Qty * p.Price - i.Amt ) as sumAmt "
                ' For each order line, the term is quantity times the PRODRPT price minus the
                ' amount charged; for example, Qty 3 at a PRODRPT price of 50 with Amt 120 gives
                ' 30. With the left join, an order line that has no PRODRPT row for the same item
                ' and date has a null price, so its term is null and Sum ignores it.
                bmADODB.vSQL = bmADODB.vSQL & "   From orderi i left join prodrpt p "
                bmADODB.vSQL = bmADODB.vSQL & "     on (i.itemname = p.itemname and i.opdate = p.proddate ) "
                bmADODB.vSQL = bmADODB.vSQL & " WHERE i.OPDate = " & goFC.QuotDate(lvOPDate)
                ' Keeps rows that either have an amount or have both price and amount at zero.
                bmADODB.vSQL = bmADODB.vSQL & "   and ( (i.Price >= 0 and i.amt <> 0 ) or (i.Price = 0 and i.amt = 0 ) ) "
                ' For a department that is blank, NI, DO, R-prefixed, or K-prefixed without "Y",
                ' the sum comes back empty and no line prints.
                bmADODB.vSQL = bmADODB.vSQL & "   and i.refkptype <> '' "
                bmADODB.vSQL = bmADODB.vSQL & "   and i.refkptype <> 'NI' "
                bmADODB.vSQL = bmADODB.vSQL & "   and i.refkptype <> 'DO'"
                bmADODB.vSQL = bmADODB.vSQL & "   and i.refKPType = " & QuotStr(pvKPType, False)
                ' The K-prefixed departments are dropped only when mvWithKPTypeK is not "Y".
                If mvWithKPTypeK <> "Y" Then
                    bmADODB.vSQL = bmADODB.vSQL & "   and left(i.refkptype, 1) <> 'K'"
                End If

                bmADODB.vSQL = bmADODB.vSQL & "   and left(i.refkptype, 1) <> 'R'"
                ' This first sum covers only order lines whose pricetype is not '1'. The second
                ' sum below takes the pricetype '1' lines.
                bmADODB.vSQL = bmADODB.vSQL & "   and i.pricetype <> '1'"
                lvRS = goFC.Execute(vSQL, 0)
                ' The aggregate has no GROUP BY, so it returns one row, and a null sum goes
                ' through the same & "" step as the amounts above.
                Dim lvBPDiff As Object = ValFS(lvRS("SumAmt") & "")

                If lvBPDiff <> 0 Then
                    .CtlText = "價差金額: " & FormatFS(lvBPDiff, gAmtFmt) & vbCrLf
                    lvParagraph = "價差金額: " & FormatFS(lvBPDiff, gAmtFmt)
                    Call moPrintForm.AddFGLine(lvParagraph)
                End If

                '變價金額

                bmADODB.vSQL = " Select sum( i.Qty * p.Price - i.Amt ) as sumAmt "
                bmADODB.vSQL = bmADODB.vSQL & "   From orderi i left join prodrpt p "
                bmADODB.vSQL = bmADODB.vSQL & "     on (i.itemname = p.itemname and i.opdate = p.proddate ) "
                bmADODB.vSQL = bmADODB.vSQL & " WHERE i.OpDate = " & goFC.QuotDate(lvOPDate)
                bmADODB.vSQL = bmADODB.vSQL & "   and ( (i.Price >= 0 and i.amt <> 0 ) or (i.Price = 0 and i.amt = 0 ) ) "
                bmADODB.vSQL = bmADODB.vSQL & "   and i.refkptype <> ''"
                bmADODB.vSQL = bmADODB.vSQL & "   and i.refkptype <> 'NI'"
                bmADODB.vSQL = bmADODB.vSQL & "   and i.refkptype <> 'DO'"
                bmADODB.vSQL = bmADODB.vSQL & "   and i.refKPType = " & QuotStr(pvKPType, False)
                If mvWithKPTypeK <> "Y" Then
                    bmADODB.vSQL = bmADODB.vSQL & "   and left(i.refkptype, 1) <> 'K'"
                End If
                bmADODB.vSQL = bmADODB.vSQL & "   and left(i.refkptype, 1) <> 'R'"
                bmADODB.vSQL = bmADODB.vSQL & "   and i.pricetype = '1' "
                ' A null p.Price makes this comparison not true, so unlike the first sum, order
                ' lines with no PRODRPT match drop out here.
                bmADODB.vSQL = bmADODB.vSQL & "   and i.price <> p.price "
                lvRS = goFC.Execute(vSQL, 0)
                Dim lvBPDiff2 As Object = ValFS(lvRS("SumAmt") & "")

                If lvBPDiff2 <> 0 Then
                    .CtlText = "變價金額: " & FormatFS(lvBPDiff2, gAmtFmt) & vbCrLf
                    lvParagraph = "變價金額: " & FormatFS(lvBPDiff2, gAmtFmt)
                    Call moPrintForm.AddFGLine(lvParagraph)
                End If

                ' This closing rule is drawn only for departments that printed, because skipped
                ' departments never enter this branch.
                .DrawLine(.CurrentX, .CurrentY, .CurrentX + 3650, .CurrentY)
            End With
        End If

' The normal path and the error path both leave here, and On Error Resume Next keeps the exit
' itself from raising again.
GoToEndProc:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ' The name passed to ErrorProc identifies this form and method in the error report.
        Call ErrorProc("fmAP301_DailyProdSumType")
        GoTo GoToEndProc
        Resume Next
    End Sub


End Class
