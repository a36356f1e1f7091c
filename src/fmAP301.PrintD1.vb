' Builds and previews a report of one business day's checks, grouped by shift, for the date typed
' in txtDateB. The click handler reads each check for that date whose delmark isn't 'X', sorted by
' shift and check number. For each check it prints one row of amounts, then a member line when
' there is a VIP number, then one row per ordered item. Along the way it looks up the table name,
' invoice numbers, customer name and three orderi sums. Per-shift running totals print as a
' subtotal row when the shift changes and once more after the loop, and each subtotal is added
' into a twelve-slot day total printed last. Every row goes both to the fmBlank.vsp document and
' to fmBlank.AddFGLine, and the finished document is shown modally.
Option Compare Text
Option Explicit On

Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does nothing but show a message when no date is entered; otherwise prints the report, opens
    ''' the preview, then restores the cursor.
    ''' </summary>
    Private Sub cmdPrintD1_Click(sender As Object, e As System.EventArgs) Handles cmdPrintD1.Click

        Dim sPayType1 As String, sPayType2 As String
        Dim sPayType3 As String, sPayType4 As String
        ' The decTotal* amounts are per-shift running sums; they are printed and zeroed at each
        ' shift change, so they never span two shifts.
        Dim decTotalCheckAmt As Decimal, decTotalPDecAmt As Decimal, decTotalKPDecAmt As Decimal

        ' Any runtime error goes to ErrorHandler, which reports it and resumes at the next
        ' statement, so one bad record does not stop the report.
        On Error GoTo ErrorHandler

        Dim fmBlank As frmVSPBlank
        Dim sStr As String
        Dim decAmt As Decimal, decCashAmt As Decimal, decCheckAmt As Decimal
        Dim sCheckNo As String, sCustTotal As String
        Dim dblAmt10 As Decimal, decDiscount As Decimal, dblDisCount As Decimal
        Dim sGFormat As String, sGFormat2 As String
        Dim decTotalSP As Decimal, decSaveSP As Decimal  '使用特殊服務費
        Dim sBrief As String, sTitles As String, sItemName As String, sDateT As String
        Dim vLine As Object
        Dim sOrderNo As String
        Dim sFDate As String
        Dim decOrderAmt As Decimal
        Dim sOrderTime As String
        Dim dblAmt1 As Decimal, dblAmt2 As Decimal, dblAmt3 As Decimal
        Dim dblAmt4 As Decimal
        Dim decPrice As Decimal, decQty As Decimal
        Dim sService As String
        Dim sShiftID As String, sShift As String
        Dim decTotalCashAmt As Decimal, decTotalCustTotal As Decimal
        Dim decTotalDiscount As Decimal, decTotalOrderAmt As Decimal
        Dim decTotalPayType1 As Decimal, decTotalPayType2 As Decimal
        Dim decTotalPayType3 As Decimal, decTotalPayType4 As Decimal
        Dim decTotalService As Decimal
        Dim rsCheck As FitsRS, rsOrder As FitsRS, rsTmp As FitsRS
        Dim sCustNames As String
        Dim decTotalQty As Decimal
        Dim sVipNo As String
        Dim decInvAmt As Decimal
        Dim sInvNoAll As String, sTableNames As String
        ' Twelve slots, one per amount column of a subtotal row (order amount through the special
        ' service charge), summed over all shifts for the closing total row.
        Dim decDayTotal(11) As Decimal, saCell() As String

        sFDate = txtDateB.Text

        sShiftID = ""
        ' "_X_" marks that no shift has been seen yet, so the first check prints a shift header
        ' without a subtotal before it.
        sDateT = "_X_"
        If sFDate = "" Then
            sStr = bmBase._T("請指定帳務日期", "")
            frmMsg.ShowMsg(sStr, "", False)
        Else

            'Get Main Pay Type Name
            bmBK3.getMainPayType(sPayType1, sPayType2, sPayType3, sPayType4)

            sBrief = bmBase._T("營業日|班別|帳單號碼|金 額|服務費| 折扣| 折價| 券抵|結帳金額|", "")

            ' The four main pay-type names become the titles of the columns after the cash column,
            ' so columns 11 to 14 follow whatever getMainPayType returns.
            sBrief = sBrief & bmBase._T("現金|", "") & sPayType1 & "|" & _
           sPayType2 & "|" & sPayType3 & "|" & sPayType4 & "|"
            sBrief = sBrief & bmBase._T("招待|桌 號|發票號碼", "")
            ' Each cell is one column: a leading "<" or ">" sets left or right alignment and the
            ' number is its width in twips. The first two columns are 1 twip wide, so the date and
            ' shift travel in every row but barely show on paper.
            sGFormat = "1|1|<1200|>700|>650|>650|>650|>650|>850|>700|>700" & _
            "|>700|>700|>650|>600|>700|>1050;"

            ' Item rows use their own 18-column layout. The first three cells and the untitled
            ' cells after the amount are left blank, and the item code sits in the last, 1200-wide
            ' column.
            sTitles = bmBase._T("|||項次|品名|數量|單價|金額||||||||||;", "")
            sGFormat2 = "1|1|1000|<600|<2000|>600|>700|>800|1|1|1|1|1|1|1|1|" & _
                         "1|>1200;"
            fmBlank = New frmVSPBlank
            fmBlank.ResetPage(30, "")
            Me.Cursor = Cursors.WaitCursor
            With fmBlank.vsp
                .PhysicalPage = True
                .MarginBottom = 500
                .MarginLeft = 400
                .MarginRight = 400
                .MarginTop = 500
                .LineSpacing = 100
                .SpaceBefore = 50
                ' Cell and row separators here match the "|" and ";" used in every vLine string,
                ' so AddTable splits those strings into cells and rows.
                .TableSep = "|;"

                fmBlank.fvHeader = bmBase._T("帳單明細表", "") & "_" & bmBase.FormatFS(sFDate, "YYYYMMDD")
                fmBlank.fvProgID = App.EXEName
                .Orientation = VSPrinter8Lib.OrientationSettings.orPortrait

                .StartDoc()
                .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
                .TableBorder = VSPrinter8Lib.TableBorderSettings.tbTop
                ' Sorting by ShiftID is required: the loop detects a shift change only by
                ' comparing with the previous row, so unsorted shifts would print repeated headers
                ' and split subtotals.
                bmADODB.vSQL = "select * from ocheck "
                bmADODB.vSQL = bmADODB.vSQL & " where opdate = " & FitsDB.goFC.QuotDate(sFDate)
                bmADODB.vSQL = bmADODB.vSQL & " and delmark <> 'X' "
                bmADODB.vSQL = bmADODB.vSQL & " order by ShiftID, CheckNo "
                rsCheck = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
                While False = rsCheck.EOF
                    ' Appending "" turns a NULL field into an empty string.
                    sShiftID = rsCheck.Item("ShiftID") & ""
                    sShift = rsCheck.Item("ShiftName") & ""
                    ' A different ShiftID from the previous check starts a new shift block.
                    If sShiftID <> sDateT Then

                        If sDateT = "_X_" Then
                        Else
                            '每一班列印 小計資訊
                            vLine = ""
                            ' Subtotal row layout: date, shift, the subtotal label, twelve amounts
                            ' in the same column order as a check row, then two blank cells.
                            vLine = vLine & sFDate & "|"
                            vLine = vLine & sDateT & "|"
                            vLine = vLine & bmBase._T("小計|", "")
                            vLine = vLine & CStr(decTotalOrderAmt) & "|"
                            vLine = vLine & CStr(decTotalService) & "|"
                            vLine = vLine & CStr(decTotalDiscount) & "|"
                            vLine = vLine & CStr(decTotalKPDecAmt) & "|"
                            vLine = vLine & CStr(decTotalPDecAmt) & "|"
                            vLine = vLine & CStr(decTotalCheckAmt) & "|"
                            vLine = vLine & CStr(decTotalCashAmt) & "|"
                            vLine = vLine & CStr(decTotalPayType1) & "|"
                            vLine = vLine & CStr(decTotalPayType2) & "|"
                            vLine = vLine & CStr(decTotalPayType3) & "|"
                            vLine = vLine & CStr(decTotalPayType4) & "|"
                            vLine = vLine & CStr(decSaveSP) & "|"
                            vLine = vLine & "" & "|"
                            vLine = vLine & "" & ";"
                            .TableBorder = VSPrinter8Lib.TableBorderSettings.tbTopBottom
                            .AddTable(sGFormat, sBrief, vLine, "", "", True)
                            fmBlank.AddFGLine(vLine)
                            ' The subtotal's twelve amounts (cells 4 to 15) add up to the day's total.
                            saCell = Split(vLine, "|")
                            ' Example: if shift A's order-amount subtotal is 500 and shift B's is
                            ' 300, decDayTotal(0) ends at 800 once B's subtotal is added after the
                            ' loop.
                            For i As Integer = 0 To 11 : decDayTotal(i) += bmBase.ValFS(saCell(i + 3)) : Next
                            '每一班列印 小計資訊
                            decTotalOrderAmt = 0
                            decTotalService = 0
                            decTotalDiscount = 0
                            decTotalKPDecAmt = 0
                            decTotalPDecAmt = 0
                            decTotalCheckAmt = 0
                            decTotalCashAmt = 0
                            decTotalPayType1 = 0
                            decTotalPayType2 = 0
                            decTotalPayType3 = 0
                            decTotalPayType4 = 0
                            decSaveSP = 0
                            .TableBorder = VSPrinter8Lib.TableBorderSettings.tbTop
                            ' Each shift after the first starts on a fresh page, below its own
                            ' header.
                            .NewPage()           '點完小計要換一頁列印
                        End If
                        ' Remember this shift so later checks of the same shift skip the header
                        ' block.
                        sDateT = sShiftID
                        .FontSize = 12
                        .TextAlign = VSPrinter8Lib.TextAlignSettings.taJustBottom
                        ' Shift header: customer name, report title, then a centred date and shift
                        ' line, each on its own paragraph with 100 twips of extra space around the
                        ' date line.
                        vLine = bmBase.gCustName
                        .Paragraph = vLine

                        .FontSize = 14
                        .TextAlign = VSPrinter8Lib.TextAlignSettings.taJustBottom
                        vLine = fmBlank.fvHeader
                        .Paragraph = vLine

                        .CurrentY = .CurrentY + 100
                        .FontSize = 12
                        .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
                        vLine = bmBase._T("營業日:", "") & sFDate & "  " & bmBase._T("班別:", "") & sShift
                        .Paragraph = vLine

                        fmBlank.AddFGLine(vLine)
                        .CurrentY = .CurrentY + 100

                        .TextAlign = VSPrinter8Lib.TextAlignSettings.taJustBottom
                        .FontSize = 8
                        ' The column titles go in the body argument, so they print as a table row
                        ' at the top of each shift block.
                        .AddTable(sGFormat, "", sBrief, "", "", True)

                        fmBlank.AddFGLine(sBrief)

                    End If
                    sCheckNo = rsCheck.Item("CheckNo") & ""
                    ' ValFS turns the text into a number, and CStr turns it back to text, so
                    ' sCustTotal and sService are number strings; both are added into the decimal
                    ' totals below.
                    sCustTotal = CStr(bmBase.ValFS(rsCheck.Item("CustTotal") & ""))        '入帳金額
                    sService = CStr(bmBase.ValFS(rsCheck.Item("Service") & ""))        '服務費
                    decCheckAmt = bmBase.ValFS(rsCheck.Item("CheckAmt") & "")          '帳單金額
                    decOrderAmt = bmBase.ValFS(rsCheck.Item("OrderAmt") & "")        '原始金額
                    decCashAmt = bmBase.ValFS(rsCheck.Item("CashAmt") & "")         '實收現金
                    dblAmt1 = bmBase.ValFS(rsCheck.Item("PayAmt1") & "")
                    dblAmt2 = bmBase.ValFS(rsCheck.Item("PayAmt2") & "")
                    dblAmt3 = bmBase.ValFS(rsCheck.Item("PayAmt3") & "")
                    dblAmt4 = bmBase.ValFS(rsCheck.Item("PayAmt4") & "")
                    decDiscount = bmBase.ValFS(rsCheck.Item("Discount") & "")        '折扣金額
                    sVipNo = rsCheck.Item("VIPNo") & ""

                    ' The table name comes from the first matching orderh row; with none it stays
                    ' blank.
                    bmADODB.vSQL = "select * from orderh "
                    bmADODB.vSQL = bmADODB.vSQL & " where checkno = " & bmBase.QuotStr(sCheckNo, False)
                    rsTmp = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
                    If rsTmp.EOF Then
                        sTableNames = ""
                    Else
                        sTableNames = rsTmp.Item("TblName") & ""
                    End If

                    decTotalCustTotal = decTotalCustTotal + sCustTotal
                    decTotalService = decTotalService + sService
                    decTotalCheckAmt = decTotalCheckAmt + decCheckAmt
                    decTotalCashAmt = decTotalCashAmt + decCashAmt
                    decTotalPayType1 = decTotalPayType1 + dblAmt1
                    decTotalPayType2 = decTotalPayType2 + dblAmt2
                    decTotalPayType3 = decTotalPayType3 + dblAmt3
                    decTotalPayType4 = decTotalPayType4 + dblAmt4
                    decTotalDiscount = decTotalDiscount + decDiscount

                    '取出發票號碼
                    bmADODB.vSQL = "select * from invoice "
                    bmADODB.vSQL = bmADODB.vSQL & " where checkno = " & bmBase.QuotStr(sCheckNo, False)
                    bmADODB.vSQL = bmADODB.vSQL & "  And DelMark <> 'X' "
                    bmADODB.vSQL = bmADODB.vSQL & " order by invno "
                    rsTmp = FitsDB.goFC.Execute(bmADODB.vSQL, 0)


                    sInvNoAll = ""
                    decInvAmt = 0

                    While Not rsTmp.EOF
                        If sInvNoAll <> "" Then sInvNoAll = sInvNoAll & ","
                        sInvNoAll = sInvNoAll & rsTmp("InvNo") & ""
                        decInvAmt = decInvAmt + bmBase.ValFS(rsTmp("InvAmt") & "")
                        rsTmp.MoveNext()
                    End While

                    ' Runs even when sVipNo is empty; the name is only used by the member line,
                    ' which prints only for a non-empty VIP number.
                    bmADODB.vSQL = "select * from Cust "
                    bmADODB.vSQL = bmADODB.vSQL & " where CustNo = " & bmBase.QuotStr(sVipNo, False)
                    rsTmp = FitsDB.goFC.Execute(bmADODB.vSQL, 0)

                    If rsTmp.EOF Then
                        sCustNames = ""
                    Else
                        sCustNames = rsTmp.Item("CustName") & ""
                    End If


                    ' Sums the amounts of negative-price items that have a RefKPType. The sum is
                    ' negative, so it is multiplied by -1; lines with amt -50 and -30 give 80 in
                    ' the seventh column.
                    bmADODB.vSQL = "select sum(amt) as sumAmt From orderi "
                    bmADODB.vSQL = bmADODB.vSQL & " where refcheckno = " & bmBase.QuotStr(sCheckNo, False)
                    bmADODB.vSQL = bmADODB.vSQL & " and Price < 0"
                    bmADODB.vSQL = bmADODB.vSQL & " and RefKPType <> '' "
                    rsTmp = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
                    If rsTmp.EOF Then                        '金額減掉
                        dblDisCount = 0
                    Else
                        dblDisCount = bmBase.ValFS(rsTmp.Item("SumAmt") & "") * -1
                    End If
                    decTotalKPDecAmt = decTotalKPDecAmt + dblDisCount

                    ' Same sum for negative-price items with an empty RefKPType, which is shown in
                    ' the eighth column and added into decTotalPDecAmt.
                    bmADODB.vSQL = "select sum(amt) as sumAmt From orderi "
                    bmADODB.vSQL = bmADODB.vSQL & " where refcheckno = " & bmBase.QuotStr(sCheckNo, False)
                    bmADODB.vSQL = bmADODB.vSQL & " and Price < 0"
                    bmADODB.vSQL = bmADODB.vSQL & " and RefKPType = '' "
                    rsTmp = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
                    If rsCheck.EOF Then                        '金額減掉
                        dblAmt10 = 0
                    Else
                        dblAmt10 = bmBase.ValFS(rsTmp.Item("SumAmt") & "") * -1
                    End If
                    decTotalPDecAmt = decTotalPDecAmt + dblAmt10


                    decTotalOrderAmt = decTotalOrderAmt + decOrderAmt

                    ' Adds up price times qty for items that have a price but a charged amount of
                    ' 0, i.e. the list value of items not billed. Example: qty 2 at price 60 with
                    ' amt 0 adds 120 to the special service column.
                    bmADODB.vSQL = "select sum(price * qty) as sumAmt From orderi "
                    bmADODB.vSQL = bmADODB.vSQL & " where refcheckno = " & bmBase.QuotStr(sCheckNo, False)
                    bmADODB.vSQL = bmADODB.vSQL & " and price <> 0 "
                    bmADODB.vSQL = bmADODB.vSQL & " and amt = 0 "
                    rsTmp = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
                    If rsCheck.EOF Then                        '特殊服務費
                        decTotalSP = 0
                    Else
                        decTotalSP = bmBase.ValFS(rsTmp.Item("SumAmt") & "")
                    End If
                    decSaveSP = decSaveSP + decTotalSP

                    ' Check row: the amounts are in the same column order as the subtotal row,
                    ' followed by the table name and invoice numbers; the third cell is the check
                    ' number.
                    vLine = ""
                    vLine = vLine & sFDate & "|"
                    vLine = vLine & sShiftID & "|"
                    vLine = vLine & sCheckNo & "|"
                    vLine = vLine & decOrderAmt & "|"
                    vLine = vLine & sService & "|"
                    vLine = vLine & decDiscount & "|"
                    vLine = vLine & dblDisCount & "|"
                    vLine = vLine & dblAmt10 & "|"
                    vLine = vLine & decCheckAmt & "|"
                    vLine = vLine & decCashAmt & "|"
                    vLine = vLine & dblAmt1 & "|"
                    vLine = vLine & dblAmt2 & "|"
                    vLine = vLine & dblAmt3 & "|"
                    vLine = vLine & dblAmt4 & "|"
                    vLine = vLine & decTotalSP & "|"
                    vLine = vLine & sTableNames & "|"
                    vLine = vLine & sInvNoAll & ";"
                    .AddTable(sGFormat, sBrief, vLine, "", "", True)
                    fmBlank.AddFGLine(vLine)

                    ' The member line prints borderless and centred at 9pt in a single 10800-twip
                    ' cell.
                    .TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
                    .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
                    .FontSize = 9
                    If sVipNo <> "" Then
                        vLine = "" & bmBase._T("會員編號:", "") & sVipNo & "/" & sCustNames & ";"
                        .AddTable("<10800;", "", vLine, "", "", True)
                        fmBlank.AddFGLine(vLine)
                    End If

                    ' Items are printed in FileDate then ListNo order under the check's row.
                    bmADODB.vSQL = "Select * From OrderI"
                    bmADODB.vSQL = bmADODB.vSQL & " where refcheckno = " & bmBase.QuotStr(sCheckNo, False)
                    bmADODB.vSQL = bmADODB.vSQL & " Order By FileDate, ListNo"
                    rsOrder = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
                    .FontSize = 9
                    While Not rsOrder.EOF
                        sOrderNo = rsOrder.Item("ListNo") & ""        '順序號
                        sOrderTime = rsOrder.Item("OrderTime") & ""   '下單時間
                        sItemName = rsOrder.Item("ItemName") & ""     '品項名稱
                        ' A NULL Qty, Price or Amt reads as 0.
                        decQty = bmBase.ValFS(rsOrder.Item("Qty") & "")     '數量
                        decTotalQty = decTotalQty + bmBase.ValFS(decQty)
                        decPrice = bmBase.ValFS(rsOrder.Item("Price") & "") '單價
                        decAmt = bmBase.ValFS(rsOrder.Item("Amt") & "")     '金額
                        vLine = ""
                        vLine = vLine & sFDate & "|"
                        vLine = vLine & sShiftID & "|"
                        vLine = vLine & "" & "|"
                        vLine = vLine & sOrderNo & "|"
                        vLine = vLine & sItemName & "|"
                        vLine = vLine & decQty & "|"
                        vLine = vLine & decPrice & "|"
                        vLine = vLine & decAmt & "|"
                        ' Nine pipes fill the blank cells between the amount and the item code, so
                        ' the row has the 18 cells sGFormat2 expects.
                        vLine = vLine & "|||||||||" & rsOrder.Item("ItemCode") & ";"
                        .AddTable(sGFormat2, sTitles, vLine, "", "", True)
                        fmBlank.AddFGLine(vLine)
                        rsOrder.MoveNext()
                    End While
                    ' Restore the border, alignment and font used for check rows before the next
                    ' check.
                    .TableBorder = VSPrinter8Lib.TableBorderSettings.tbTop
                    .TextAlign = VSPrinter8Lib.TextAlignSettings.taJustBottom
                    .FontSize = 8
                    rsCheck.MoveNext()
                End While

                'Show summary
                vLine = ""
                vLine = vLine & sFDate & "|"
                ' sShiftID still holds the last shift read, or "" if no checks matched. The last
                ' shift's subtotal comes first, then the day's total; with no checks, both are
                ' zero.
                vLine = vLine & sShiftID & "|"
                vLine = vLine & bmBase._T("小計|", "")
                vLine = vLine & CStr(decTotalOrderAmt) & "|"
                vLine = vLine & CStr(decTotalService) & "|"
                vLine = vLine & CStr(decTotalDiscount) & "|"
                vLine = vLine & CStr(decTotalKPDecAmt) & "|"
                vLine = vLine & CStr(decTotalPDecAmt) & "|"
                vLine = vLine & CStr(decTotalCheckAmt) & "|"
                vLine = vLine & CStr(decTotalCashAmt) & "|"
                vLine = vLine & CStr(decTotalPayType1) & "|"
                vLine = vLine & CStr(decTotalPayType2) & "|"
                vLine = vLine & CStr(decTotalPayType3) & "|"
                vLine = vLine & CStr(decTotalPayType4) & "|"
                vLine = vLine & CStr(decSaveSP) & "|"
                vLine = vLine & "" & "|"
                vLine = vLine & "" & ";"
                ' The last subtotal and the grand total rows are boxed to set them apart.
                .TableBorder = VSPrinter8Lib.TableBorderSettings.tbBoxRows
                .AddTable(sGFormat, sBrief, vLine, "", "", True)
                fmBlank.AddFGLine(vLine)
                ' The last subtotal is added into the day total here, because inside the loop
                ' subtotals are only added when a following shift begins.
                saCell = Split(vLine, "|")
                For i As Integer = 0 To 11 : decDayTotal(i) += bmBase.ValFS(saCell(i + 3)) : Next
                ' Total row: date, blank shift, total label, the twelve day totals joined with
                ' "|", and two blank cells, giving the same 17 cells as a check row.
                vLine = sFDate & "||" & bmBase._T("合計|", "") & String.Join("|", decDayTotal) & "||;"
                .AddTable(sGFormat, sBrief, vLine, "", "", True)
                fmBlank.AddFGLine(vLine)

            End With
            ' The document must be ended before the modal preview shows it; ShowDialog returns
            ' only after the preview is closed.
            fmBlank.vsp.EndDoc()
            fmBlank.ShowDialog()
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If

' Reached by falling through after normal completion; errors are ignored here so resetting the
' cursor cannot raise again.
ExitHandler:
        On Error Resume Next
        Me.Cursor = System.Windows.Forms.Cursors.Default
        ' Stops control from falling into ErrorHandler.
        Exit Sub
ErrorHandler:
        bmBase.ErrorProc("cmdPrintD1_Click")
        ' Resumes at the statement after the one that failed, so printing continues with whatever
        ' values were set before the error.
        Resume Next
    End Sub

End Class
