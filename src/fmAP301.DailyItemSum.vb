' Builds two sections of a daily sales report for one operating date, writing rows onto
' moPrintForm's vsp print surface and mirroring most of them through moPrintForm.AddFGLine. Both
' methods run a grouped query over ORDERI for order lines that have a check reference, a nonzero
' quantity and a nonnegative price. For each group they then run a second query that sums the
' complimentary portions (positive price, zero amount), so those portions can be split onto their
' own row. DailyReportItemSum covers all items with per-type subtotals and a grand total, while
' DailyReportS1Sum covers only selected item types and names. Both reuse the shared vSQL string,
' and Option Compare Text makes their string comparisons case-insensitive.
Option Compare Text

Imports AutoBak.AutoBakBL
Imports AutoBak.AutoBakDB
Partial Public Class fmAP301
    Inherits Form

    ''' <summary>
    ''' Prints the per-item section; a ps58mm of "Y" (or "y", under Option Compare Text) selects a
    ''' different column layout. Any error jumps to ErrHandler, which reports through
    ''' bmBase.ErrorProc and leaves the sub, keeping whatever rows were already printed.
    ''' </summary>
    Private Sub DailyReportItemSum(pvOPDate As String, _
                                   Optional ps58mm As String = "")
        On Error GoTo ErrHandler
        Dim loRs As FitsRS
        Dim loRs1 As FitsRS
        Dim lsFG As String = ""
        Dim lvQty As Object
        Dim lvAmt As Object
        Dim lsFGLine As String = ""
        Dim lvItmName As String = ""
        Dim lvItmLen As Object
        Dim lvPriceCap As Object
        Dim lvPrice As Object

        With moPrintForm.vsp
            Dim lvOPDate
            lvOPDate = pvOPDate

            Dim lvItmCode
            Dim lvTypeNo As Object
            Dim lvTypeName As Object

            Dim lvSumQty As Object
            Dim lvSumAmt As Object
            ' Running totals for the current type, reset after that type's subtotal row is
            ' printed.
            Dim lvTypeSumQty As Decimal
            Dim lvTypeSumAmt As Decimal

            ' Type of the row just printed, used to detect the last row of a type.
            Dim lvTypeNo0 As String

            .Paragraph = ""
            moPrintForm.AddFGLine("")

            ' 鈴破品項資料  2009.02.26
            ' (1)  menuitem 的主鍵增加 項目代碼
            ' (2)  因可能有兩筆項目名稱相同，但價格不同，所以先加後扣,金額會跟 Z220數字不同

            vSQL = ""
            vSQL += "Select  i.TypeNo,  i.ItemName, i.PriceCap, i.Price, Sum(Qty) as SumQty, Sum(Amt) as SumAmt"
            vSQL += "   From ORDERI i"
            vSQL += " Where i.OPDate = " & goFC.QuotDate(lvOPDate)
            vSQL += "    AND i.Price >= 0 "  '招待不算 2009.02.25
            vSQL += "    AND i.refCheckNo <> '' "
            vSQL += "    AND i.Qty <> 0 "

            vSQL += "  Group By  i.TypeNo,  i.ItemName, i.PriceCap, i.Price "
            vSQL += "  Order By  i.TypeNo,  i.ItemName, i.PriceCap, i.Price "

            ' This second query replaces the one built above. Rows follow the menu's item
            ' number; menu items sharing a type and a name join once, by their lowest number,
            ' so no order line counts twice. The left join keeps order lines that have no menu
            ' match.
            vSQL = "" ' 避開上面，直接選用下面  i.TypeNo,
            vSQL += "Select  i.TypeNo, i.ItemName, i.PriceCap, i.Price, Sum(Qty) as SumQty, Sum(Amt) as SumAmt"
            vSQL += "  from orderi i left join (select typeno, itemname, min(itemno) as itemno from menuitem group by typeno, itemname) m"
            vSQL += "    on ( i.typeno = m.typeno and i.itemname = m.itemname )"
            vSQL += " Where i.OPDate = " & goFC.QuotDate(lvOPDate)
            vSQL += "    AND i.Price >= 0 "  '招待不算 2009.02.25
            vSQL += "    AND i.refCheckNo <> '' "
            vSQL += "    AND i.Qty <> 0 "

            ' 因tx,fx 沒有不同價格，所以不用考慮，但 S1 ，不能以 1800 直接寫，只能取得項目名稱相同的

            vSQL += "  Group By  i.TypeNo, m.ItemNo, i.ItemName, i.PriceCap, i.Price "
            ' Ordering by type first keeps each type's rows together, which the subtotal check in
            ' the loop relies on.
            vSQL += "  Order By  i.TypeNo, m.ItemNo, i.ItemName, i.PriceCap, i.Price "

            loRs = goFC.Execute(vSQL, 0)

            ' The title and column header are printed only when the day has rows.
            If Not loRs.EOF Then
                .FontBold = False
                .FontSize = 9
                lvItmName = (bmBase._T("單品銷售統計", ""))
                .Paragraph = lvItmName
                moPrintForm.AddFGLine(lvItmName)

                ' One width per column, separated by #, for the four fields each row carries:
                ' name, unit price, quantity and amount.
                lsFG = "1700#>580#>500#>680;"
                If ps58mm = "Y" Then
                    lsFG = "1400#1#>599#>700;"
                End If
                ' From here on lvItmName holds the header text and is passed as the header
                ' argument of every later AddTable call.
                lvItmName = bmBase._T("單品項目#單價#數#金額;", "")
                .AddTable(lsFG, "", lvItmName)
                moPrintForm.AddFGLine(lvItmName)
            End If

            ' Grand totals add each group's full quantity, complimentary portions included.
            lvSumQty = 0
            lvSumAmt = 0
            lvTypeNo0 = ""
            lvTypeSumQty = 0
            lvTypeSumAmt = 0
            Do While Not loRs.EOF

                lvItmCode = loRs("ItemName") & ""
                lvTypeNo = bmBase.ValFS(loRs("TypeNo") & "")
                lvTypeNo0 = lvTypeNo
                lvPriceCap = loRs("PriceCap") & ""
                lvPrice = bmBase.ValFS(loRs("Price") & "")
                lvQty = bmBase.ValFS(loRs("SumQty") & "")
                lvAmt = bmBase.ValFS(loRs("SumAmt") & "")

                lvTypeSumQty += lvQty
                lvTypeSumAmt += lvAmt

                ' 取得招待的份數  2009.02.26
                vSQL = ""
                vSQL += "Select  Sum(Qty) as SumQty"
                vSQL += "   From ORDERI i"
                vSQL += " Where i.OPDate = " & goFC.QuotDate(lvOPDate)
                ' Matches the current group on name, type, price cap and price; type and price are
                ' inserted unquoted as numbers.
                vSQL += "    AND i.ItemName = " & bmBase.QuotStr(lvItmCode, False)
                vSQL += "    AND i.typeno = " & lvTypeNo
                vSQL += "    AND i.pricecap = " & bmBase.QuotStr(lvPriceCap, False)
                ' A complimentary portion is a line with a positive price but zero amount, at
                ' this row's price.
                vSQL += "   AND ( i.Price > 0 AND i.Amt = 0 ) "
                vSQL += "    AND i.Price = " & lvPrice
                vSQL += "    AND i.refCheckNo <> '' "
                vSQL += "    AND i.Qty <> 0 "

                loRs1 = goFC.Execute(vSQL, 0)
                ' Complimentary lines pass the main query's Price >= 0 filter, so they are already
                ' inside SumQty; this count lets the row below separate them.
                lvItmLen = bmBase.ValFS(loRs1("SumQty") & "")

                ' A nonempty price cap is appended to the printed name as name-cap.
                If lvPriceCap <> "" Then
                    lvItmCode = lvItmCode & "-" & lvPriceCap
                End If

                lvSumQty += lvQty
                lvSumAmt += lvAmt

                lsFGLine = lvItmCode & "#"

                lsFGLine = lsFGLine & lvPrice & "#"

                ' Example: a group with SumQty 5 and 1 complimentary portion prints 4; if all 5
                ' were complimentary the cell stays blank instead of showing 0.
                If lvQty - lvItmLen = 0 Then
                    lsFGLine += "#"
                Else
                    lsFGLine = lsFGLine & (lvQty - lvItmLen) & "#"
                End If

                ' A zero amount also prints as an empty cell.
                If lvAmt = 0 Then
                    lsFGLine += ";"
                Else
                    lsFGLine = lsFGLine & lvAmt & ";"
                End If

                .AddTable(lsFG, lvItmName, lsFGLine, "", "", True)
                moPrintForm.AddFGLine(lsFGLine)

                ' 2009.02.26 招待多加一行
                If lvItmLen <> 0 Then
                    ' Extra row at the same price with the complimentary count in the quantity
                    ' column and no amount; in the example above it shows 1.
                    lsFGLine = bmBase._T("  -招待份數-", "") + "#"

                    lsFGLine = lsFGLine & lvPrice & "#"
                    lsFGLine = lsFGLine & lvItmLen & "#"

                    lsFGLine += ";"

                    .AddTable(lsFG, lvItmName, lsFGLine, "", "", True)
                    moPrintForm.AddFGLine(lsFGLine)

                End If
                loRs.MoveNext()

                ' lvTypeNo is overwritten with the next row's type, so the check below compares it
                ' with this row's type in lvTypeNo0. At EOF it keeps the current type, so only the
                ' EOF test closes the last category.
                If Not loRs.EOF Then
                    lvTypeNo = bmBase.ValFS(loRs("TypeNo") & "")

                End If

                If lvTypeNo0 <> "" Then

                    ' The subtotal row reports the type's full quantity, complimentary included,
                    ' and goes to the table only, not through AddFGLine.
                    If lvTypeNo <> lvTypeNo0 Or loRs.EOF = True Then

                        ' 2008.06.26 顯示合計的資料
                        lvTypeName = bmBK3.getTypeName(lvTypeNo0)

                        ' When bmBK3.getTypeName gives nothing for the type, a label built from
                        ' the type number is used instead.
                        If lvTypeName = "" Then
                            lvTypeName = bmBase._T("NA 類別:", "") & lvTypeNo0
                        End If

                        lsFGLine = "[" & lvTypeName & "]#"
                        lsFGLine += bmBase._T("加總", "") & "#"
                        lsFGLine += lvTypeSumQty & "#"
                        lsFGLine += lvTypeSumAmt & ";"

                        .AddTable(lsFG, lvItmName, lsFGLine, "", "", True)

                        lvTypeSumQty = 0
                        lvTypeSumAmt = 0

                        ' 2009.02.26 不同類別，高度增加
                        .CurrentY += 50
                    End If
                End If

            Loop

            ' 顯示總長 2009.02.26
            lsFGLine = "#"

            ' The grand total is printed after the loop even when no rows were found; then it
            ' shows zeros and lsFG is still empty.
            lsFGLine += bmBase._T("合計", "") & "#"

            lsFGLine = lsFGLine & lvSumQty & "#"

            lsFGLine = lsFGLine & lvSumAmt & ";"

            .AddTable(lsFG, lvItmName, lsFGLine, "", "", True)
            moPrintForm.AddFGLine(lsFGLine)
            moPrintForm.AddFGLine("")

            ' Leaves a gap before whatever section is printed next.
            .CurrentY += 200
        End With

' Both the normal path and the error path end here, and errors raised while leaving are ignored.
ErrExit:
        On Error Resume Next
        Exit Sub

ErrHandler:
        bmBase.ErrorProc("fmAP301_DailyReportItemSum")
        Resume ErrExit
        Resume Next
    End Sub

    ''' <summary>
    ''' Prints the key-item section for item types S1, ST and SN and for names ending in '!',
    ''' skipping names ending in '.'. Unlike DailyReportItemSum it has no per-type subtotals and a
    ''' single fixed layout.
    ''' </summary>
    Private Sub DailyReportS1Sum(pvOPDate As String)
        On Error GoTo ErrHandler
        Dim loRs As FitsRS
        Dim loRs1 As FitsRS
        Dim lvFG As Object
        Dim lvFG1 As Object
        Dim lsFGLine As Object
        Dim lvQty As Decimal
        Dim lvAmt As Decimal
        Dim lvItmLen As Object
        Dim lvItmCode As String
        Dim lvPrice As Object
        Dim lvPriceCap As String

        Dim lvSumQty As Decimal
        Dim lvSumAmt As Decimal
        lvSumQty = 0
        lvSumAmt = 0

        With moPrintForm.vsp
            .Paragraph = ""
            moPrintForm.AddFGLine("")

            ' 2009-06-12 label longer than defined error fixed
            '   Size fixed and convert to Table function call

            vSQL = ""

            vSQL += "Select  i.TypeNo, i.ItemName, i.PriceCap, i.Price, Sum(Qty) as SumQty, Sum(Amt) as SumAmt"
            vSQL += "   From ORDERI i"
            vSQL += " Where i.OPDate = " & goFC.QuotDate(pvOPDate)
            ' 2009.03.16 只有S1/
            vSQL += "    AND ( i.itemtype in ('S1', 'ST', 'SN')"
            vSQL += "          OR i.ItemName like '%!' ) "
            vSQL += "    AND not (i.Itemname like '%.' ) "  ' 20170815
            vSQL += "    AND i.Price >= 0 "  '招待也需顯示，只有 Price=-1 只選出資料  2009.02.25
            vSQL += "    AND i.refCheckNo <> '' "
            vSQL += "    AND i.Qty <> 0 "

            ' 2011.07.06 負數為不同選項，顯示時要分開顯示

            vSQL += "  Group By i.TypeNo, i.ItemName, i.PriceCap, i.Price "

            ' Price is not in the sort, so groups that differ only by price have no set order
            ' between them.
            vSQL += "  Order By i.TypeNo, i.ItemName, i.PriceCap"

            ' 鈴破品項資料  2009.02.26
            ' (1)  menuitem 的主鍵增加 項目代碼
            ' (2) 招待要加入顯示 , 招待降到最下面顯示
            '     一般消費 + 招待 , Price = 0, itemname 列出每個不同的項目名稱與項目價格

            loRs = goFC.Execute(vSQL, 0)

            .FontBold = False
            .FontSize = 10

            lvFG = "1700#>580#>500#>680;"
            ' Header text, reused as the header argument on every AddTable call below.
            lvFG1 = bmBase._T("[S1/!]項目#單價#數#金額;", "")

            If Not loRs.EOF Then
                lsFGLine = (bmBase._T("重要單品項目統計", ""))
                .Paragraph = lsFGLine
                moPrintForm.AddFGLine(lsFGLine)

                .AddTable(lvFG, "", lvFG1)
                moPrintForm.AddFGLine(lvFG1)
            End If

            Dim lvTypeNo As String

            lvSumQty = 0
            lvSumAmt = 0

            Do While Not loRs.EOF

                lvTypeNo = bmBase.ValFS(loRs("TypeNo") & "")
                lvItmCode = loRs("ItemName") & ""
                lvPriceCap = loRs("PriceCap") & ""
                lvPrice = bmBase.ValFS(loRs("Price") & "")
                lvQty = bmBase.ValFS(loRs("SumQty") & "")
                lvAmt = bmBase.ValFS(loRs("SumAmt") & "")

                ' 取得招待的份數  2009.02.26
                vSQL = ""
                vSQL += "Select  Sum(Qty) as SumQty"
                vSQL += "   From ORDERI i"
                vSQL += " Where i.OPDate = " & goFC.QuotDate(pvOPDate)
                vSQL += "    AND i.ItemName = " & bmBase.QuotStr(lvItmCode, False)
                ' Same complimentary lookup as in DailyReportItemSum: name, type, price cap and
                ' price of the current group, with a positive price and zero amount.
                vSQL += "    AND i.typeno = " & lvTypeNo
                vSQL += "    AND i.pricecap = " & bmBase.QuotStr(lvPriceCap, False)
                vSQL += "    AND i.price = " & lvPrice
                vSQL += "   AND ( i.Price > 0 AND i.Amt = 0 ) "
                vSQL += "    AND i.refCheckNo <> '' "
                vSQL += "    AND i.Qty <> 0 "

                loRs1 = goFC.Execute(vSQL, 0)
                lvItmLen = bmBase.ValFS(loRs1("SumQty") & "")

                If lvPriceCap <> "" Then
                    lvItmCode = lvItmCode + "-" + lvPriceCap
                End If

                lsFGLine = lvItmCode + "#"

                lsFGLine = lsFGLine & lvPrice & "#"

                ' Quantity is always printed minus the complimentary count, so a fully
                ' complimentary group shows 0 here, and the amount is printed even when it is 0.
                lsFGLine = lsFGLine & (lvQty - lvItmLen) & "#"

                lsFGLine = lsFGLine & lvAmt & ";"

                .AddTable(lvFG, lvFG1, lsFGLine, "", "", True)
                moPrintForm.AddFGLine(lsFGLine)

                ' Complimentary portions get their own row, with the count in the quantity column
                ' and an empty amount.
                If lvItmLen <> 0 Then
                    ' 顯示招待的資料
                    lsFGLine = bmBase._T("  -招待份數-", "") + "#"

                    lsFGLine = lsFGLine & lvPrice & "#"

                    lsFGLine = lsFGLine & lvItmLen & "#"

                    lsFGLine = lsFGLine & "" & ";"

                    .AddTable(lvFG, lvFG1, lsFGLine, "", "", True)
                    moPrintForm.AddFGLine(lsFGLine)
                End If

                ' Totals take the full group quantity, so complimentary portions count toward the
                ' section total.
                lvSumQty += lvQty
                lvSumAmt += lvAmt

                loRs.MoveNext()
            Loop
            ' The total row appears only when the summed quantity is positive; with no rows, only
            ' the blank line at the top of the section is printed.
            If (lvSumQty > 0) Then
                lsFGLine = "#"
                lsFGLine = lsFGLine & bmBase._T("合計", "") & "#"

                lsFGLine = lsFGLine & lvSumQty & "#"
                lsFGLine = lsFGLine & lvSumAmt & ";"

                .AddTable(lvFG, lvFG1, lsFGLine, "", "", True)
                moPrintForm.AddFGLine(lsFGLine)

                ' 不能 = 0
                moPrintForm.AddFGLine("")
            End If

        End With

ErrExit:
        On Error Resume Next
        Exit Sub

ErrHandler:
        ' Reports the error under this tag, then leaves through ErrExit.
        bmBase.ErrorProc("fmAP301_DailyReportSISum")
        Resume ErrExit
        Resume Next
    End Sub
End Class
