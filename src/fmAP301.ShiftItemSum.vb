' Prints the per-item sales section of a shift report into moPrintForm.vsp and mirrors each
' printed row into the form's grid through AddFGLine. A grouped query totals quantity and amount
' for each type, item name, price caption and price. For each group, a second query sums the
' quantity of lines that have a positive price but zero amount. That quantity is taken off the
' item row and shown in its own sub-row. Grand totals build up across the groups and close the
' table.
Option Compare Text
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid.Classic

Partial Public Class fmAP301
    Inherits Form

    ''' <summary>
    ''' pvSQLwhere is appended straight after the join clause and is followed by conditions that
    ''' begin with AND, so it must supply the WHERE keyword and its own conditions.
    ''' </summary>
    Private Sub ShiftReportItemSum(ByVal pvOPDate As Object, ByVal pvShiftID As Object, ByVal pvSQLwhere As Object)

        On Error GoTo ErrProc

        Dim loFRS As FitsRS, loFRS2 As FitsRS
        Dim loFC As FitsConnection
        Dim lsFormat As String = "", lsHeader As String = ""
        Dim lvSumItemQty As Object
        Dim lsLine As String = "", lsSVLine As String = ""
        Dim lsTitle As String = ""
        Dim lvItemName As Object, lvItemPrice As Object, lvPriceCap As Object
        Dim lvQty As Integer = 0
        Dim lvQty2 As Object
        Dim lvAmt As Object, lvSumQty As Object, lvSumAmt As Object, lvTotalQty As Object, lvTotalAmt As Object
        Dim lvTypeNo As Object
        Dim lvChkCNT As Object

        With moPrintForm.vsp

            .Paragraph = ""
            moPrintForm.AddFGLine("")

            vSQL = ""
            vSQL &= "Select  i.TypeNo,  i.ItemName, i.PriceCap, i.Price, Sum(Qty) as SumQty, Sum(Amt) as SumAmt"
            vSQL &= "   From ORDERI i left join OCheck c "
            vSQL &= "    on i.RefCheckNo = c.CheckNo"
            vSQL &= pvSQLwhere
            vSQL &= "    AND i.Price >= 0 "
            vSQL &= "    AND i.refCheckNo <> '' "
            vSQL &= "    AND i.Qty <> 0 "
            vSQL &= "  Group By  i.TypeNo,  i.ItemName, i.PriceCap, i.Price "
            vSQL &= "  Order By  i.TypeNo,  i.ItemName, i.PriceCap, i.Price "

            loFRS = goFC.Execute(vSQL, 0)

            ' The title and header print only when the grouped query returns rows, but the totals
            ' row at the end is always added.
            If Not loFRS.EOF Then
                .FontBold = False
                .FontSize = 10.0!
                lsTitle = _T("單品銷售統計", "")
                .Paragraph = lsTitle
                moPrintForm.AddFGLine(lsTitle)

                ' The same lsFormat and lsHeader are reused for every later AddTable call, so all
                ' rows share the header's four columns.
                lsFormat = "1700#>580#>500#>680;"
                lsHeader = _T("單品項目#單價#數#金額;", "")
                .AddTable(lsFormat, "", lsHeader)
                moPrintForm.AddFGLine(lsHeader)
            End If

            lvTotalQty = 0
            lvTotalAmt = 0

            Do Until loFRS.EOF
                lvItemName = loFRS("ItemName") & ""
                lvTypeNo = ValFS(loFRS("TypeNo") & "")
                lvItemPrice = ValFS(loFRS("Price") & "")
                lvPriceCap = loFRS("PriceCap") & ""
                lvItemPrice = ValFS(loFRS("Price") & "")
                lvSumQty = ValFS(loFRS("SumQty") & "")
                lvSumAmt = ValFS(loFRS("SumAmt") & "")

                ' The price caption is added to the shown name, so "Tea" with caption "L" prints
                ' as "Tea-L".
                If lvPriceCap <> "" Then
                    lvItemName = lvItemName & "-" & lvPriceCap
                End If

                vSQL = ""
                vSQL &= "Select  Sum(Qty) as SumQty"
                vSQL &= "   From ORDERI i left join OCheck c "
                vSQL &= "    on i.RefCheckNo = c.CheckNo"
                vSQL &= pvSQLwhere
                ' The group is matched again by name, type and caption but not by price, so
                ' zero-amount lines at any positive price for that item are counted.
                vSQL &= "    AND i.ItemName = " & QuotStr(loFRS("ItemName") & "", False)
                vSQL &= "    AND i.typeno = " & lvTypeNo
                vSQL &= "    AND i.pricecap = " & QuotStr(lvPriceCap, False)
                vSQL &= "   AND ( i.Price > 0 AND i.Amt = 0 ) "
                vSQL &= "    AND i.refCheckNo <> '' "
                vSQL &= "    AND i.Qty <> 0 "

                loFRS2 = goFC.Execute(vSQL, 0)

                ' An aggregate query without GROUP BY returns one row, so the field is read
                ' without an EOF check; concatenating with "" turns a NULL sum into a string
                ' before ValFS.
                lvSumItemQty = ValFS(loFRS2("SumQty") & "")

                ' The totals use the full group quantity: with SumQty 5 and 2 zero-amount units,
                ' the item row shows 3, the sub-row shows 2, and the total adds 5.
                lvTotalQty = lvTotalQty + lvSumQty
                lvTotalAmt = lvTotalAmt + lvSumAmt

                lsLine = lvItemName & "#"
                lsLine = lsLine & lvItemPrice & "#"

                ' A net quantity of zero leaves the quantity cell blank instead of printing 0.
                If lvSumQty - lvSumItemQty = 0 Then
                    lsLine = lsLine & "#"
                Else
                    lsLine = lsLine & (lvSumQty - lvSumItemQty) & "#"
                End If

                If lvSumAmt = 0 Then
                    lsLine = lsLine & ";"
                Else
                    lsLine = lsLine & lvSumAmt & ";"
                End If

                .AddTable(lsFormat, lsHeader, lsLine, "", "", True)

                moPrintForm.AddFGLine(lsLine)

                ' The sub-row lists only price and quantity; its amount cell is left empty.
                If lvSumItemQty <> 0 Then
                    lsLine = _T("  -招待份數-", "") & "#"
                    lsLine = lsLine & lvItemPrice & "#"
                    lsLine = lsLine & lvSumItemQty & "#"

                    lsLine = lsLine & ";"
                    .AddTable(lsFormat, lsHeader, lsLine, "", "", True)

                    moPrintForm.AddFGLine(lsLine)
                End If
                loFRS.MoveNext()
            Loop

            ' The first column is left empty, and the label sits in the price column.
            lsLine = ("#")
            lsLine = lsLine & _T("合計", "") & "#"
            lsLine = lsLine & lvTotalQty & "#"
            lsLine = lsLine & lvTotalAmt & ";"
            .AddTable(lsFormat, lsHeader, lsLine, "", "", True)

            moPrintForm.AddFGLine(lsLine)
            moPrintForm.AddFGLine("")

        End With

ExitProc:
        On Error Resume Next

        Exit Sub

' Errors are passed to ErrorProc and then resume at ExitProc, so the sub ends without finishing
' the section.
ErrProc:
        Call ErrorProc("fmAP213_ShiftReportItemSum")
        Resume ExitProc
        Resume Next

    End Sub

End Class
