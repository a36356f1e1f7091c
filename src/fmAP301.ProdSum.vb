' Prints the daily production-value summary block of a report for one operation date. DailyProdSum
' first repairs that date's PRODRPT rows: it fills missing prices from menuitem, deletes
' negative-price rows and warns about duplicate item names. One aggregate query then prices every
' quantity column. Each figure goes both to the print control moPrintForm.vsp and, through
' moPrintForm.AddFGLine, to a line list. CalcProdDiffAmt supplies the closing price-difference and
' non-production amounts, and lcStep with bmADODB.vSQL tells the error handler where a failure
' happened.
Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    Private Sub DailyProdSum(ByVal pvOPDate As String, ByVal pvStoreID As String)
        Dim loRs As FitsRS
        Dim lcCmd As String
        Dim lvDBSetting
        Dim vvWord
        Dim lcOPDate As String
        Dim lnBegAmt As Decimal
        Dim lnEndAmt As Decimal
        Dim lnSales As Decimal

        Dim lnPCAmt As Decimal
        Dim lnODAmt As Decimal
        Dim lnGAmt As Decimal
        Dim lnTAmt As Decimal
        Dim lvRptProdType As String
        Dim lnSumPCAmt As Decimal
        Dim lnSumBBAmt As Decimal
        Dim lnSumProdAmt As Decimal
        Dim lnSumInAmt As Decimal
        Dim lnSumOutAmt As Decimal
        Dim lnSumODAmt As Decimal
        Dim lnSumGAmt As Decimal
        Dim lnSumTAmt As Decimal
        Dim lnSumAdjustAmt As Decimal
        Dim lnSumAmt As Decimal
        Dim lnSumDiffAmt As Decimal
        Dim lnStkAmt As Decimal
        Dim lnExAmt As Decimal
        Dim lnTotSprtFirmAmt As Decimal
        Dim lnTotProdAmt As Decimal
        Dim lnSaleAmt As Decimal
        Dim lnFirmAmt As Decimal
        Dim lnFirmAdj As Decimal
        Dim lcMsg As String
        Dim lcStep As String

        ' Any runtime error jumps to ErrHand, which logs it and resumes at the statement after the
        ' failing one, so later steps still run.
        On Error GoTo ErrHand

        lcOPDate = pvOPDate
        ' bmADODB.vSQL is shared state that ErrHand reports, so it is cleared before this
        ' routine's first query.
        bmADODB.vSQL = ""

        ' lcStep records the current stage; ErrHand puts it in front of the SQL in the log text.
        lcStep = "01."

        bmADODB.vSQL = "Select sum(Price) as SumAmt "
        bmADODB.vSQL = bmADODB.vSQL & "  From PRODRPT "
        bmADODB.vSQL = bmADODB.vSQL & "  WHERE ProdDate = " & goFC.QuotDate(lcOPDate)

        loRs = goFC.Execute(bmADODB.vSQL, 0)

        ' Concatenating "" turns a NULL sum into an empty string before ValFS parses it.
        If Not loRs.EOF Then
            lnSumAmt = ValFS(loRs.Item("SumAmt") & "")
        End If

        lcStep = "02."

        ' A zero price total is taken to mean the date's rows have no prices yet. On non-SQLite
        ' databases, Price is then copied from menuitem.Price1 by matching item name.
        If lnSumAmt = 0 Then

            If goFC.Dscp = DBType.SQLite Then
            Else
                bmADODB.vSQL = "Update ProdRPT set Price = m.Price1 "
                bmADODB.vSQL = bmADODB.vSQL & "  From ProdRPT p inner join menuitem m"
                ' The date test sits inside the join condition, so only rows of this operation
                ' date are updated.
                bmADODB.vSQL = bmADODB.vSQL & "  on ( p.ProdDate = " & goFC.QuotDate(lcOPDate)
                bmADODB.vSQL = bmADODB.vSQL & "      and p.itemname = m.itemname "
                bmADODB.vSQL = bmADODB.vSQL & ")"
                goFC.Execute(bmADODB.vSQL, 0)

                lcMsg = "補上ProdRPT.Price"
            End If

        End If

        lcStep = "03."
        bmADODB.vSQL = "Select ItemName "
        bmADODB.vSQL = bmADODB.vSQL & "  From PRODRPT "
        bmADODB.vSQL = bmADODB.vSQL & "  WHERE ProdDate = " & goFC.QuotDate(lcOPDate)
        bmADODB.vSQL = bmADODB.vSQL & "    AND Price < 0 "

        loRs = goFC.Execute(bmADODB.vSQL, 0)
        ' A negative Price would reduce every amount summed in step 11, so such rows are announced
        ' and deleted for this date before totals are taken. The recordset is closed before the
        ' delete runs.
        If Not loRs.EOF Then

            lcMsg = "生產日報表有負項品項. 會造成產額錯誤. 自動刪除"
            frmMsg.ShowMsg(lcMsg, "", False)
            loRs.Close()

            bmADODB.vSQL = "  Delete From PRODRPT "
            bmADODB.vSQL = bmADODB.vSQL & "  WHERE ProdDate = " & goFC.QuotDate(lcOPDate)
            bmADODB.vSQL = bmADODB.vSQL & "    AND Price < 0 "

            goFC.Execute(bmADODB.vSQL, 0)
        End If

        lcStep = "04."
        bmADODB.vSQL = "Select ItemName , count(*) as cc"
        bmADODB.vSQL = bmADODB.vSQL & "  From PRODRPT "
        bmADODB.vSQL = bmADODB.vSQL & "  WHERE ProdDate = " & goFC.QuotDate(lcOPDate)
        bmADODB.vSQL = bmADODB.vSQL & "  group by itemname "
        ' Only names with more than one row and a positive total Qty are listed. For example, two
        ' rows named Bread with Qty 3 and 0 show as "Bread-2". These rows are only reported, so
        ' both still count in the totals.
        bmADODB.vSQL = bmADODB.vSQL & "  having count(*) > 1 and sum(Qty) > 0 "
        loRs = goFC.Execute(bmADODB.vSQL, 0)
        If Not loRs.EOF Then
            lcMsg = "生產日報表有同名品項. 會造成產額錯誤. 請修改"
            Do Until loRs.EOF
                lcMsg = lcMsg & vbCrLf & loRs.Item("ItemName") & "-" & loRs.Item("cc")
                loRs.MoveNext()
            Loop
            frmMsg.ShowMsg(lcMsg, "", False)
        End If

        lcStep = "05."

        lvRptProdType = ""
        ' If the parameter is missing, the value falls back to "N"; otherwise it is upper-cased so
        ' later comparisons ignore case.
        If Not GetParamValue("PrintRptProdType", lvRptProdType, Nothing) Then
            lvRptProdType = "N"
        Else
            lvRptProdType = UCase(lvRptProdType)
        End If

        lvDBSetting = UCase(GetSetting("BK3", "BK0401", "chkNoKPTypeB", "N"))
        lvDBSetting = "Y"    'Change Default to Y
        With moPrintForm.vsp
            .FontSize = 11
            .FontBold = True
            .FontSize = 11
        End With

        lcStep = "11."
        ' All amounts come from one aggregate query, where each sum is quantity times that row's
        ' Price. For example, Qty 4 at Price 25 adds 100 to SumProdAmt. Without GROUP BY, a date
        ' with no rows still returns one row of NULL sums, which parse as zero.
        bmADODB.vSQL = " Select Sum(PCQty * Price) as SumPCAmt "
        bmADODB.vSQL = bmADODB.vSQL & "  , Sum(BBQty * Price) As SumBBAmt"
        bmADODB.vSQL = bmADODB.vSQL & "  , Sum(Qty * Price) As SumProdAmt"
        bmADODB.vSQL = bmADODB.vSQL & "  , Sum(InQty * Price) As SumInAmt"
        bmADODB.vSQL = bmADODB.vSQL & "  , Sum(OutQty * Price) As SumOutAmt"
        bmADODB.vSQL = bmADODB.vSQL & "  , Sum(ODQty * Price) As SumODAmt"
        bmADODB.vSQL = bmADODB.vSQL & "  , Sum(GQty  * Price ) As SumGAmt"
        bmADODB.vSQL = bmADODB.vSQL & "  , Sum(TQty * Price) As SumTAmt"
        bmADODB.vSQL = bmADODB.vSQL & "  , Sum(AdjustQty * Price) As SumAdjustAmt"
        bmADODB.vSQL = bmADODB.vSQL & "  , Sum(SaleQty * Price) As SumSaleAmt"
        bmADODB.vSQL = bmADODB.vSQL & "  From PRODRPT "
        bmADODB.vSQL = bmADODB.vSQL & "  WHERE ProdDate = " & goFC.QuotDate(lcOPDate)

        loRs = goFC.Execute(bmADODB.vSQL, 0)

        If loRs.EOF Then
            lnBegAmt = 0
            lnSumProdAmt = 0
            lnSumInAmt = 0
            lnSumOutAmt = 0
            lnSumODAmt = 0
            lnSumGAmt = 0
            lnSumTAmt = 0
            lnSales = 0
            lnSumPCAmt = 0
            lnExAmt = 0
        Else
            ' BBQty gives the opening stock and PCQty gives the closing stock. AdjustQty feeds
            ' lnExAmt, and SaleQty feeds lnSales.
            lnBegAmt = ValFS(loRs.Item("SumBBAmt") & "")
            lnSumProdAmt = ValFS(loRs.Item("SumProdAmt") & "")
            lnSumInAmt = ValFS(loRs.Item("SumInAmt") & "")
            lnSumOutAmt = ValFS(loRs.Item("SumOutAmt") & "")
            lnSumTAmt = ValFS(loRs.Item("SumTAmt") & "")
            lnSumGAmt = ValFS(loRs.Item("SumGAmt") & "")
            lnSumODAmt = ValFS(loRs.Item("SumODAmt") & "")
            lnSales = ValFS(loRs.Item("SumSaleAmt") & "")
            lnSumPCAmt = ValFS(loRs.Item("SumPCAmt") & "")
            lnExAmt = ValFS(loRs.Item("SumAdjustAmt") & "")
        End If

        lcStep = "12."

        lnEndAmt = lnBegAmt

        With moPrintForm.vsp

            ' A rule 3400 units wide is drawn from the current position. The empty paragraph and
            ' list line that follow, together with the 200-unit step back, set the spacing before
            ' the first figure.
            .DrawLine(.CurrentX, .CurrentY, .CurrentX + 3400, .CurrentY)    '畫線
            .Paragraph = ""
            vvWord = ""
            moPrintForm.AddFGLine(vvWord)
            .CurrentY = .CurrentY - 200

            ' CtlText ending in vbCrLf and Paragraph each emit one printed line. The printed value
            ' is padded by FixLenRight to width 10. The mirrored list line uses FormatFS without
            ' padding.
            .CtlText = "昨日庫存: " & FixLenRight(Format(lnBegAmt, gAmtFmt), 10) & vbCrLf
            vvWord = "昨日庫存: " & FormatFS(lnBegAmt, gAmtFmt)
            moPrintForm.AddFGLine(vvWord)

            .Paragraph = "生產金額: " & FixLenRight(Format(lnSumProdAmt, gAmtFmt), 10)
            vvWord = "生產金額: " & FormatFS(lnSumProdAmt, gAmtFmt)
            moPrintForm.AddFGLine(vvWord)

            ' The In, Out, OD, G and T movement lines print only when non-zero. Opening stock,
            ' production, sales and closing stock always print.
            If lnSumInAmt <> 0 Then
                .CtlText = "+ 轉入: " & FixLenRight(Format(lnSumInAmt, gAmtFmt), 10) & vbCrLf
                vvWord = "+ 轉入: " & FormatFS(lnSumInAmt, gAmtFmt)
                moPrintForm.AddFGLine(vvWord)
            End If

            If lnSumOutAmt <> 0 Then
                .CtlText = "- 轉出: " & FixLenRight(Format(lnSumOutAmt, gAmtFmt), 10) & vbCrLf
                vvWord = "- 轉出: " & FormatFS(lnSumOutAmt, gAmtFmt)
                moPrintForm.AddFGLine(vvWord)
            End If

            If lnSumODAmt <> 0 Then
                .CtlText = "- 報廢: " & FixLenRight(Format(lnSumODAmt, gAmtFmt), 10) & vbCrLf

                vvWord = "- 報廢: " & FormatFS(lnSumODAmt, gAmtFmt)
                moPrintForm.AddFGLine(vvWord)
            End If

            If lnSumGAmt <> 0 Then
                .CtlText = "- 公關: " & FixLenRight(Format(lnSumGAmt, gAmtFmt), 10) & vbCrLf

                vvWord = "- 公關: " & FormatFS(lnSumGAmt, gAmtFmt)
                moPrintForm.AddFGLine(vvWord)
            End If

            If lnSumTAmt <> 0 Then
                .CtlText = "- 試吃: " & FixLenRight(Format(lnSumTAmt, gAmtFmt), 10) & vbCrLf
                vvWord = "- 試吃: " & FormatFS(lnSumTAmt, gAmtFmt)
                moPrintForm.AddFGLine(vvWord)
            End If

            .Paragraph = "- 產銷額: " & FixLenRight(Format(lnSales, gAmtFmt), 10)
            vvWord = "- 產銷額: " & FormatFS(lnSales, gAmtFmt)
            moPrintForm.AddFGLine(vvWord)

            ' The stock-count adjustment shows only when non-zero and is labelled with a plus
            ' sign, whatever its value.
            If lnExAmt <> 0 Then
                .Paragraph = "+ 盤差額: " & FixLenRight(FormatFS(lnExAmt, gAmtFmt), 10)
                vvWord = "+ 盤差額: " & FormatFS(lnExAmt, gAmtFmt)
                moPrintForm.AddFGLine(vvWord)
            End If

            .CtlText = "本日庫存: " & FixLenRight(Format(lnSumPCAmt, gAmtFmt), 10) & vbCrLf
            vvWord = "本日庫存: " & FormatFS(lnSumPCAmt, gAmtFmt)
            moPrintForm.AddFGLine(vvWord)

            '加計價差.. 及公司其它產額
            lcStep = "13."

            ' The five locals after fgTemp are read after this call as its results. Only
            ' lnSaleAmt, lnFirmAmt and lnFirmAdj are printed from them.
            Call CalcProdDiffAmt(lcOPDate, fgTemp, lnTotSprtFirmAmt, lnTotProdAmt, lnSaleAmt, lnFirmAmt, lnFirmAdj)

            If lnSaleAmt <> 0 Then
                .CtlText = "價差金額: " & FormatFS(lnSaleAmt, gAmtFmt) & vbCrLf
                vvWord = "價差金額: " & FormatFS(lnSaleAmt, gAmtFmt)
                moPrintForm.AddFGLine(vvWord)
            End If

            If lnFirmAmt <> 0 Then
                .CtlText = "非生產部門: " & FormatFS(lnFirmAmt, gAmtFmt) & vbCrLf
                vvWord = "非生產部門: " & FormatFS(lnFirmAmt, gAmtFmt)
                moPrintForm.AddFGLine(vvWord)
            End If

            If lnFirmAdj <> 0 Then
                ' The non-production adjustment is printed in parentheses as a note under the
                ' non-production amount.
                .CtlText = "(非生產部門調整:" & FormatFS(lnFirmAdj, gAmtFmt) & ")" & vbCrLf
                vvWord = "(非生產部門調整:" & FormatFS(lnFirmAdj, gAmtFmt) & ")"
                moPrintForm.AddFGLine(vvWord)
            End If

        End With


        With moPrintForm.vsp

            ' A closing rule of the same 3400-unit width ends the block.
            .DrawLine(.CurrentX, .CurrentY, .CurrentX + 3400, .CurrentY)    '畫線

        End With

        On Error Resume Next
        ' Exit Sub keeps the normal path from falling into ErrHand.
        Exit Sub
ErrHand:
        ' The log text joins the routine name, lcStep and the last SQL, for example
        ' "fmAP301_DailyProdSum:11.=Select ...". Resume Next then continues with values left from
        ' earlier steps.
        ErrorProc("fmAP301_DailyProdSum:" & lcStep & "=" & bmADODB.vSQL)
        Resume Next
    End Sub

End Class
