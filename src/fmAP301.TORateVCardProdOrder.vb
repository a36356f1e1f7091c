' Prints three end-of-day report sections onto the VSPrinter control held by moPrintForm: table
' and seat turnover for a business date, stored-value card transactions for a date and store, and
' product orders placed or picked up on a date. Each routine takes the printer from
' moPrintForm.vsp, runs concatenated SQL through goFC.Execute and writes rows with AddTable. The
' turnover and card routines also send every row to moPrintForm.AddFGLine, so the two outputs
' receive the same lines in the same order. Each section starts at the printer's current CurrentY,
' so the order in which the caller runs these routines sets the page layout.
Option Compare Text

Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prints two turnover rows for pvOPDate: orders per seated table, and customers per seat. Each
    ''' row shows "count / capacity" followed by the ratio to one decimal place.
    ''' </summary>
    Private Sub PrintTORate(ByVal pvOPDate)
        On Error Resume Next

        Dim loRs As FitsRS
        Dim lvAmt1, lvAmt2
        Dim lcTmp1 As Decimal
        Dim liPeno1 As Integer
        Dim liTbl1 As Integer, liSeat1 As Integer
        Dim lcTmp2 As Decimal
        Dim loVSP As AxVSPrinter8Lib.AxVSPrinter

        lcTmp1 = 0 : liPeno1 = 0 : liTbl1 = 0 : liSeat1 = 0

        loVSP = moPrintForm.vsp

        loVSP.FontSize = 9
        loVSP.FontBold = False

        ' Counts orders and sums custtotal only for tables that have seats. Because the WHERE
        ' clause tests t.tblseat, orders with no matching tblinfo row drop out, just as they would
        ' with an inner join.
        vSQL = "select count(orderpid) as SumOrder, sum(custtotal) as SumCust"
        vSQL = vSQL & " from orderh h left join tblinfo t"
        vSQL = vSQL & "   on h.tblname = t.tblname"
        vSQL = vSQL & " where opdate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & "   and t.tblseat > 0"
        loRs = goFC.Execute(vSQL, 0)
        If Not loRs.EOF Then
            lcTmp1 = ValFS("" & loRs("SumOrder"))
            liPeno1 = ValFS("" & loRs("SumCust"))
        End If

        '資料結構修改
        vSQL = "Select count(tblname) as TblCount, sum(TblSeat) as TblSeats"
        ' Capacity counts every table with seats, whatever the date, so both ratios compare one
        ' day's traffic with the whole floor.
        vSQL = vSQL & " From TblInfo "
        vSQL = vSQL & " Where tblseat > 0"
        loRs = goFC.Execute(vSQL, 0)
        If Not loRs.EOF Then
            liTbl1 = ValFS("" & loRs("TblCount"))
            liSeat1 = ValFS("" & loRs("TblSeats"))
        End If

        loVSP.CurrentY = loVSP.CurrentY + 100
        ' Each row has three cells: label, "numerator / denominator" and ratio. # separates cells
        ' and ; ends the row, and this format string serves both rows.
        lvAmt1 = "<900#^1250#>650;"
        lvAmt2 = _T("翻桌率", "") & "#" & lcTmp1 & " / " & liTbl1 & "#"
        ' When there are no seated tables, the ratio cell is left empty rather than dividing by
        ' zero. For example, 45 orders over 15 tables prints "45 / 15" and 3.0.
        If liTbl1 > 0 Then
            lvAmt2 = lvAmt2 & FormatFS(lcTmp1 / liTbl1, "0.0") & ";"
        Else
            lvAmt2 = lvAmt2 & ";"
        End If
        loVSP.AddTable(lvAmt1, "", lvAmt2)
        moPrintForm.AddFGLine(lvAmt2)

        ' The customer sum is held in the Integer liPeno1. For example, 130 customers over 60
        ' seats gives 2.1666…, which prints as about 2.2 with the "0.0" format.
        lvAmt2 = _T("翻座率", "") & "#" & liPeno1 & " / " & liSeat1 & "#"
        If liSeat1 > 0 Then
            lcTmp2 = liPeno1 / liSeat1
            lvAmt2 = lvAmt2 & FormatFS(lcTmp2, "0.0") & ";"
        Else
            lvAmt2 = lvAmt2 & ";"
        End If
        loVSP.AddTable(lvAmt1, "", lvAmt2)
        moPrintForm.AddFGLine(lvAmt2)

        ' A blank paragraph and a blank FG line close the section in both outputs.
        loVSP.Paragraph = ""
        moPrintForm.AddFGLine("")

        loVSP = Nothing

        On Error Resume Next
        Exit Sub

ErrHandle:
        ErrorProc("fmAP301_PrintTORate")
        Resume Next
    End Sub

    ''' <summary>
    ''' Lists the stored-value card log for one date and store, then prints totals per transaction
    ''' type. When chkNoICtxn is checked the detail lines are not printed, but the loop still runs,
    ''' because the sold total it collects feeds the summary.
    ''' </summary>
    Private Sub PrintVCardLog(ByVal pvOPDate, ByVal pvStoreID)
        On Error GoTo ErrHandle

        Dim loRs As FitsRS
        Dim lvCardNo, lvCheckNo
        Dim lcTxnAmt, lcTxnPoint
        Dim lvAmt1, lvAmt2, lvAmt3

        Dim lcCode As String = ""
        Dim lvType, lvLastCheckNo
        Dim lcCheckAmt As Decimal
        Dim loRs1 As FitsRS
        Dim loVSP As AxVSPrinter8Lib.AxVSPrinter
        Dim lcTmp1 As Decimal

        loVSP = moPrintForm.vsp

        ''交易明細=======================================================================
        loVSP.FontSize = 12
        loVSP.FontBold = True

        If Not chkNoICtxn.Checked Then
            loVSP.CurrentY = loVSP.CurrentY + 200
            loVSP.Paragraph = _T("儲值卡交易明細", "") & ":"
            moPrintForm.AddFGLine(_T("儲值卡交易明細", "") & ":")
            loVSP.CurrentY = loVSP.CurrentY + 100
        End If
        loVSP.FontSize = 10
        loVSP.FontBold = False

        lvAmt1 = "<1000#^600#>700#<1400;"
        lvAmt2 = _T("卡號#類別#金額#單號;", "")
        ' Ordering by RefCheckNo keeps all rows of one check next to each other. The lvLastCheckNo
        ' comparison below depends on this to count each check only once.
        vSQL = "Select CardNo , TxnType , TxnAmt , TxnPoint, RefCheckNO From VCardLOG "
        vSQL = vSQL & " Where TxnDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & "   And TxnDept = " & QuotStr(pvStoreID, False)       '變更為依店別而異
        vSQL = vSQL & " Order by RefCheckNo "
        loRs = goFC.Execute(vSQL, 0)
        ' With no log rows nothing is printed here and lcTmp1 stays 0. The summary query uses the
        ' same filter, so it returns no rows either.
        If loRs.EOF Then
        Else
            If Not chkNoICtxn.Checked Then
                loVSP.AddTable(lvAmt1, "", lvAmt2)
                moPrintForm.AddFGLine(lvAmt2)
            End If

            lvLastCheckNo = ""
            lcTmp1 = 0
            Do Until loRs.EOF
                lvCardNo = ("" & loRs("CardNo"))
                lvType = ("" & loRs("TxnType"))
                lvCheckNo = ("" & loRs("RefCheckNo"))
                lcTxnAmt = ValFS("" & loRs("TxnAmt"))
                lcTxnPoint = ValFS("" & loRs("TxnPoint"))
                ' Each type code is shown by its VCardLogType description. When no description is
                ' found, the raw code is printed instead.
                If GetCodeDscp("VCardLogType", lvType, lcCode, "", Nothing) = False Then
                    lcCode = lvType
                End If

                lvAmt3 = lvCardNo & "#"
                lvAmt3 = lvAmt3 & lcCode & "#"
                lvAmt3 = lvAmt3 & lcTxnAmt & "#"
                lvAmt3 = lvAmt3 & lvCheckNo & ";"
                If Not chkNoICtxn.Checked Then
                    loVSP.AddTable(lvAmt1, lvAmt2, lvAmt3, "", "", True)
                    moPrintForm.AddFGLine(lvAmt3)
                End If

                ' For sold rows, the check's CheckAmt is added once per distinct check number. For
                ' example, two sold rows on check A (CheckAmt 500) followed by one on check B
                ' (300) give lcTmp1 = 800, not the sum of the three TxnAmt values.
                If (lcCode = _T("售出", "")) _
                  And (lvCheckNo <> lvLastCheckNo) Then
                    ' LIKE with a trailing % matches any check number that starts with the
                    ' reference. Only the first returned row's CheckAmt is used, or 0 when nothing
                    ' matches.
                    vSQL = "Select * from OCheck where CheckNo like " & QuotStr(lvCheckNo & "%", False)
                    loRs1 = goFC.Execute(vSQL, 0)
                    If loRs1.EOF Then
                        lcCheckAmt = 0
                    Else
                        lcCheckAmt = ValFS("" & loRs1("CheckAmt"))
                    End If

                    lcTmp1 = lcTmp1 + lcCheckAmt

                    ' Print Check Item Info ======================== 
                    If Not chkNoICtxn.Checked Then
                        ' The check's order items are listed under the card row only when details
                        ' are shown. They have no effect on the total.
                        vSQL = "Select * From OrderI Where RefCheckNo  like " & QuotStr(lvCheckNo & "%", False)
                        loRs1 = goFC.Execute(vSQL, 0)
                        Do Until loRs1.EOF
                            lvAmt3 = ("" & loRs1("ItemName")) & "#"
                            lvAmt3 = lvAmt3 & ValFS("" & loRs1("Qty")) & "#"
                            lvAmt3 = lvAmt3 & ValFS("" & loRs1("Price")) & ";"
                            loVSP.AddTable(">1500#800#1400;", "", lvAmt3, "", "", True)
                            moPrintForm.AddFGLine(lvAmt3)
                            loRs1.MoveNext()
                        Loop
                    End If
                End If

                ' This is updated for every row, not only sold ones, so any later row of the same
                ' check skips the repeat lookup.
                lvLastCheckNo = lvCheckNo
                loRs.MoveNext()
            Loop

            loVSP.CurrentY = loVSP.CurrentY + 200
        End If

        ' The summary header is printed even when the log is empty.
        loVSP.FontBold = True
        loVSP.FontSize = 12
        loVSP.Paragraph = _T("儲值卡總計", "") & ":"
        moPrintForm.AddFGLine(_T("儲值卡總計", "") & ":")
        loVSP.CurrentY = loVSP.CurrentY + 100
        loVSP.FontSize = 10
        loVSP.FontBold = False

        lvAmt1 = "^1000#>600#>1000#>800;"
        lvAmt2 = _T("交易別#筆數#總金額#點數;", "")
        loVSP.AddTable(lvAmt1, "", lvAmt2)
        moPrintForm.AddFGLine(lvAmt2)
        ' Returns one row per transaction type with its count, amount sum and point sum, using the
        ' same date and store filter as the detail query.
        vSQL = "Select  TxnType, count(*) as TxnCount ,sum( TxnAmt) as TAmt ,sum( TxnPoint) as TPoint From VCardLOG "
        vSQL = vSQL & " Where TxnDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & "   And TxnDept = " & QuotStr(pvStoreID, False)       '變更為依店別而異
        vSQL = vSQL & " Group by TxnType "
        vSQL = vSQL & " Order by TxnType "
        loRs = goFC.Execute(vSQL, 0)
        Do Until loRs.EOF
            lvType = "" & loRs("TxnType")
            lcTxnAmt = ValFS("" & loRs("tAmt"))
            lcTxnPoint = ValFS("" & loRs("TPoint"))

            If GetCodeDscp("VCardLogType", lvType, lcCode, "", Nothing) = False Then
                lcCode = lvType
            End If

            ' Modify in 1070208 檢討儲值卡總計及結帳明細儲值卡總計 Start -------
            If lcCode = _T("售出", "") Then
                ' The sold type's amount is replaced by lcTmp1, the check totals collected above.
                ' This only works because the detail loop has already run in the same call.
                lcTxnAmt = lcTmp1
            End If
            ' Modify in 1070208 檢討儲值卡總計及結帳明細儲值卡總計 End ---------

            lvAmt3 = lcCode & "#"
            lvAmt3 = lvAmt3 & ValFS("" & loRs("TxnCount")) & "#"
            lvAmt3 = lvAmt3 & lcTxnAmt & "#"
            lvAmt3 = lvAmt3 & lcTxnPoint & ";"

            loVSP.AddTable(lvAmt1, lvAmt2, lvAmt3, "", "", True)
            moPrintForm.AddFGLine(lvAmt3)
            loRs.MoveNext()
        Loop
        loVSP.CurrentY = loVSP.CurrentY + 200

        loVSP = Nothing

        On Error Resume Next
        Exit Sub

ErrHandle:
        ErrorProc("fmAP301_PrintVCardLog")
        Resume Next
    End Sub

    ''' <summary>
    ''' Prints two PO_H order sections for pvOPDate, skipping paytype SO: orders placed that day,
    ''' and orders picked up that day but placed earlier. Unlike the other routines, it writes only
    ''' to the printer and not to AddFGLine.
    ''' </summary>
    Private Sub PrintProdOrder(ByVal pvOPDate)
        On Error Resume Next

        Dim loRs1, loRs2 As FitsRS
        Dim lvAmt3 As String = ""
        Dim lvAmt4 As String = ""
        Dim lvTmp3 As String = ""
        Dim lvTmp4 As String = ""
        Dim lvOrderNo As String = ""
        Dim lvStatus As String = ""
        Dim lvRmk As String = ""
        Dim lcAmt, lcPayedAmt
        Dim loVSP As AxVSPrinter8Lib.AxVSPrinter

        loVSP = moPrintForm.vsp

        loVSP.FontSize = 9
        loVSP.FontBold = False


        '本日訂單明細--------------------------------------------------------------
        vSQL = "Select OrderNo, Status , amt, PayedAmt from PO_H "
        vSQL = vSQL & " Where OrderDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & "   and paytype <> 'SO'  "
        vSQL = vSQL & " Order by orderno "
        loRs1 = goFC.Execute(vSQL, 0)
        ' The section title and column header appear only when the day has orders.
        If Not loRs1.EOF Then
            lvTmp3 = "<1100#>600#>600#<1100;"
            lvAmt3 = _T("訂單#金額#訂金#狀態-單號;", "")
            loVSP.CurrentY = loVSP.CurrentY + 100
            lvTmp4 = _T("本日訂單明細", "")
            loVSP.Paragraph = lvTmp4
            loVSP.AddTable(lvTmp3, "", lvAmt3)
        End If

        Do Until loRs1.EOF
            lvOrderNo = "" & loRs1("OrderNo")
            lvStatus = "" & loRs1("Status")
            lcAmt = ValFS("" & loRs1("Amt"))
            lcPayedAmt = ValFS("" & loRs1("PayedAmt"))
            lvRmk = ""

            ' For deposit-paid or picked-up orders, the check reference comes from the matching
            ' ORDERI line: the deposit or pickup item on this date whose Remark is "PO:" followed
            ' by the order number. Other statuses leave the remark blank.
            Select Case lvStatus
                Case _T("已付訂", "")
                    vSQL = "SELECT * "
                    vSQL = vSQL & "  FROM ORDERI "
                    vSQL = vSQL & "  Where OPDate = " & goFC.QuotDate(pvOPDate)
                    vSQL = vSQL & "   AND ItemName = " & QuotStr(_T("訂單訂金", ""), False)
                    vSQL = vSQL & "   AND Remark = " & QuotStr("PO:" & lvOrderNo, False)
                    loRs2 = goFC.Execute(vSQL, 0)
                    If Not loRs2.EOF Then
                        lvRmk = ("" & loRs2("RefCheckNo"))
                        ' Mid from position 7 drops the first six characters of RefCheckNo, so
                        ' "ABCDEF0123" becomes "0123".
                        lvRmk = Mid(lvRmk, 7)
                    End If
                Case _T("已取貨", "")
                    vSQL = "SELECT * "
                    vSQL = vSQL & "  FROM ORDERI "
                    vSQL = vSQL & "  Where OPDate = " & goFC.QuotDate(pvOPDate)
                    vSQL = vSQL & "   AND ItemName = " & QuotStr(_T("訂單提貨", ""), False)
                    vSQL = vSQL & "   AND Remark = " & QuotStr("PO:" & lvOrderNo, False)
                    loRs2 = goFC.Execute(vSQL, 0)
                    If Not loRs2.EOF Then
                        lvRmk = ("" & loRs2("RefCheckNo"))
                        lvRmk = Mid(lvRmk, 7)
                    End If
            End Select


            ' This section shows only the last 10 characters of the order number. Status and check
            ' reference are joined with no separator in the last cell.
            lvAmt4 = RightFS(lvOrderNo, 10) & "#"
            lvAmt4 = lvAmt4 & lcAmt & "#"
            lvAmt4 = lvAmt4 & lcPayedAmt & "#"
            lvAmt4 = lvAmt4 & lvStatus
            lvAmt4 = lvAmt4 & lvRmk & ";"

            loVSP.AddTable(lvTmp3, lvAmt3, lvAmt4, "", "", True)
            loRs1.MoveNext()
        Loop


        '本日訂單提貨--------------------------------------------------------------
        vSQL = "Select OrderNo, Status  , amt from PO_H "
        vSQL = vSQL & " Where ShipDate = " & goFC.QuotDate(pvOPDate)
        ' OrderDate <> ShipDate leaves out same-day orders, which the first section already
        ' listed.
        vSQL = vSQL & "   and OrderDate <> ShipDate"
        vSQL = vSQL & "   and paytype <> 'SO'  "
        vSQL = vSQL & " Order by orderno "
        loRs1 = goFC.Execute(vSQL, 0)
        If Not loRs1.EOF Then
            lvTmp3 = "<1500#>800#<1100;"
            lvAmt3 = _T("訂單#金額#狀態-單號;", "")
            loVSP.CurrentY = loVSP.CurrentY + 100
            lvTmp4 = _T("本日訂單提貨", "")
            loVSP.Paragraph = lvTmp4
            loVSP.AddTable(lvTmp3, "", lvAmt3)
        End If
        Do Until loRs1.EOF
            lvOrderNo = "" & loRs1("OrderNo")
            lvStatus = "" & loRs1("Status")
            lcAmt = ValFS("" & loRs1("Amt"))
            lvRmk = ""

            ' The pickup line is looked up whatever the order's status, and is trimmed with the
            ' same Mid as above.
            vSQL = "SELECT * "
            vSQL = vSQL & "  FROM ORDERI "
            vSQL = vSQL & "  Where OPDate = " & goFC.QuotDate(pvOPDate)
            vSQL = vSQL & "   AND ItemName =  " & QuotStr(_T("訂單提貨", ""), False)
            vSQL = vSQL & "   AND Remark = " & QuotStr("PO:" & lvOrderNo, False)
            loRs2 = goFC.Execute(vSQL, 0)
            If Not loRs2.EOF Then
                lvRmk = ("" & loRs2("RefCheckNo"))
                lvRmk = Mid(lvRmk, 7)
            End If

            ' This section prints the full order number.
            lvAmt4 = lvOrderNo & "#"
            lvAmt4 = lvAmt4 & lcAmt & "#"
            lvAmt4 = lvAmt4 & lvStatus
            lvAmt4 = lvAmt4 & lvRmk & ";"

            loVSP.AddTable(lvTmp3, lvAmt3, lvAmt4, "", "", True)
            loRs1.MoveNext()
        Loop

        loVSP = Nothing

        On Error Resume Next
        Exit Sub

ErrHandle:
        ErrorProc("fmAP301_PrintProdOrder")
        Resume Next
    End Sub

End Class
