' Builds the printed daily invoice summary for one operating date, writing lines to
' moPrintForm.vsp and mirroring most of them through moPrintForm.AddFGLine. It first totals
' tax-exempt item sales from Orderi and OCheck, then walks INVOICE grouped by POSID to print
' number ranges, block subtotals, duplicates, totals and voided invoices. It ends with later voids
' of earlier invoices, optional checks, the tax split and the cash/card breakdown. Option Compare
' Text makes string tests such as DelMark <> "X" and lcNTcalc <> "Y" case-insensitive, and Option
' Strict Off lets the Object variables take part in arithmetic.
Option Compare Text
Option Strict Off
Option Explicit On

Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Partial Public Class fmAP301
  Inherits System.Windows.Forms.Form

  '列印用

  Private Sub DailyInvoiceSum(pvOPDate As String)
    ' Any runtime error is passed to ErrorProc and execution resumes at the next statement, so one
    ' failed query leaves the report printed with partial or zero values instead of stopping it.
    On Error GoTo ErrorHandler

    ' PrintRptNTcalc selects the layout: "Y" prints a taxable/exempt breakdown, while anything
    ' else prints only the exempt total. A missing parameter counts as "N".
    Dim lcNTcalc As String
    lcNTcalc = ""
    If FitsDB.goFC.GetParamValue("PrintRptNTcalc", lcNTcalc) = False Then
      lcNTcalc = "N"
    Else
      lcNTcalc = UCase(lcNTcalc)
    End If

    ' Length of every horizontal separator drawn with DrawLine.
    Const PL_WIDTH = 3200  '80*40
    Dim rs As FitsRS
    Dim rsInv As FitsRS
    Dim vlSumInvAmt, vlMinInvNo, vlMaxNo, vlCheckAmt, vlSumAmt As Object
    Dim dcSumInvAmt As Decimal
    Dim dcInvGenTax As Decimal
    Dim dcInvGenSalesNet As Object
    Dim vlInvCountAll As Object
    Dim vlInvNO, vlLastInvNO, vlDelMark As Object
    Dim vlPrintData As String
    Dim vlInvCount As Integer
    Dim vlInvAmtSum As Object
    Dim vlPOSID As Object
    Dim dcPOSID_SumAmt As Decimal
    Dim dcInvPayAmt1, dcInvCashAmt, dcInvRemain As Decimal

    With moPrintForm.vsp
      vlSumInvAmt = 0

      bmADODB.vSQL = ""
      bmADODB.vSQL = bmADODB.vSQL & " SELECT i.refCheckNo , Sum(i.Amt) as SumAmt , o.CheckAmt"
      bmADODB.vSQL = bmADODB.vSQL & "   From Orderi i left join OCheck o"
      bmADODB.vSQL = bmADODB.vSQL & "     on i.refCheckNo = o.CheckNo"
      bmADODB.vSQL = bmADODB.vSQL & "  Where i.OPDate = " & FitsDB.goFC.QuotDate(pvOPDate)
      bmADODB.vSQL = bmADODB.vSQL & "    AND i.RefCheckNo <> ''"
      bmADODB.vSQL = bmADODB.vSQL & "    AND i.ItemType = 'NT'"
      bmADODB.vSQL = bmADODB.vSQL & "  Group by i.refCheckNo , o.CheckAmt"
      rsInv = FitsDB.goFC.Execute(bmADODB.vSQL)

      ' For each check, the NT item amount is capped at the check amount. For example, items
      ' summing to 350 on a check of 300 contribute 300 to the exempt total.
      While rsInv.EOF = False
        vlCheckAmt = ValFS(rsInv.Item("CheckAmt") & "")
        vlSumAmt = ValFS(rsInv.Item("SumAmt") & "")
        If vlSumAmt > vlCheckAmt Then vlSumAmt = vlCheckAmt
        vlSumInvAmt = vlSumInvAmt + vlSumAmt
        rsInv.MoveNext()
      End While

      If vlSumInvAmt > 0 And lcNTcalc <> "Y" Then '未稅通路, 未門市稅金總額
        .Paragraph = ""
        ' After the empty paragraph, the print position moves back up by 250 before the exempt
        ' total is written.
        .CurrentY = .CurrentY - 250

        moPrintForm.AddFGLine("")
        vlPrintData = _T("免稅總額: ", "") & FormatFS(vlSumInvAmt, gAmtFmt)
        .Paragraph = vlPrintData
        moPrintForm.AddFGLine(vlPrintData)
      End If

      ' Worked example: SalesNet 1150 with exempt 100 gives taxable 1050 and tax
      ' Int(1050/1.05*0.05+0.5) = Int(50.5) = 50, so the net shown is 1050 - 50 + 100 = 1100.
      ' These four lines go only to the print page and not to AddFGLine.
      If lcNTcalc = "Y" Then
        .DrawLine(.CurrentX, .CurrentY, .CurrentX + PL_WIDTH, .CurrentY)
        dcInvGenSalesNet = muDaySum.SalesNet - vlSumInvAmt
        vlInvAmtSum = dcInvGenSalesNet - Int(dcInvGenSalesNet / 1.05 * 0.05 + 0.5)
        vlInvAmtSum = vlInvAmtSum + vlSumInvAmt
        .Paragraph = _T("應稅商品營業額: ", "") & FixLenRight(Format(dcInvGenSalesNet, gAmtFmt), 10)
        .Paragraph = _T("免稅商品營業額: ", "") & FixLenRight(Format(vlSumInvAmt, gAmtFmt), 10)
        .Paragraph = _T("      營業總額: ", "") & FixLenRight(Format(muDaySum.SalesNet, gAmtFmt), 10)
        .Paragraph = _T("      營業淨額: ", "") & FixLenRight(Format(vlInvAmtSum, gAmtFmt), 10)

        .DrawLine(.CurrentX, .CurrentY, .CurrentX + PL_WIDTH, .CurrentY)
        .CurrentY = .CurrentY + 200
      End If

      bmADODB.vSQL = "SELECT POSID, Count(InvNo) as CountInv "
      bmADODB.vSQL = bmADODB.vSQL & " , Min(InvNo) as MinNO"
      bmADODB.vSQL = bmADODB.vSQL & " , Max(InvNo) as MaxNo"
      bmADODB.vSQL = bmADODB.vSQL & " , Sum(InvAmt) as SumInvAmt"
      bmADODB.vSQL = bmADODB.vSQL & " From INVOICE "
      bmADODB.vSQL = bmADODB.vSQL & " Where OPDate  = " & FitsDB.goFC.QuotDate(pvOPDate)
      bmADODB.vSQL = bmADODB.vSQL & " GROUP BY POSID "
      bmADODB.vSQL = bmADODB.vSQL & " Order BY POSID "
      rs = FitsDB.goFC.Execute(bmADODB.vSQL)
      ' One pass per POS. rs stays open across the loop while rsInv is reused for every sub-query,
      ' so rs.MoveNext must stay the last step.
      Do While rs.EOF = False

        vlPOSID = rs.Item("POSID") & ""
        vlInvCount = CInt(ValFS(rs.Item("CountInv") & ""))
        .FontBold = True
        vlPrintData = vlPOSID & _T("_發票起迄號碼: ", "")
        .Paragraph = vlPrintData
        moPrintForm.AddFGLine(vlPrintData)
        .FontBold = False

        ' The first two characters of each invoice number are dropped so that only the numeric
        ' part is compared. When MaxNo - MinNo + 1 equals the row count, one range line is
        ' printed, unless chkInvoiceByPage forces the detailed walk.
        vlMinInvNo = Mid(rs.Item("MinNo") & "", 3)
        vlMaxNo = Mid(rs.Item("MaxNo") & "", 3)
        vlInvCountAll = ValFS(CStr(vlMaxNo)) - ValFS(CStr(vlMinInvNo)) + 1
        vlLastInvNO = "" : vlInvNO = ""
        vlPrintData = "  " & rs.Item("MinNo") & "-" & Mid(rs.Item("MaxNo"), 3)
        If vlInvCountAll <> vlInvCount Or chkInvoiceByPage.Checked = True Then

          bmADODB.vSQL = "Select InvNo, DelMark, InvAmt From INVOICE"
          bmADODB.vSQL = bmADODB.vSQL & " WHERE OPDate = " & FitsDB.goFC.QuotDate(pvOPDate)
          bmADODB.vSQL = bmADODB.vSQL & "   AND POSID = " & QuotStr(vlPOSID)
          bmADODB.vSQL = bmADODB.vSQL & " Order By InvNo "
          rsInv = FitsDB.goFC.Execute(bmADODB.vSQL)

          ' Builds "start-end" segments in InvNo order. dcInvRemain accumulates non-voided amounts
          ' and is written out and reset only when a segment closes at a block boundary or at the
          ' end.
          Do While rsInv.EOF = False
            vlInvNO = rsInv.Item("InvNo") & ""
            vlDelMark = rsInv.Item("DelMark") & ""

            If vlLastInvNO = "" Then
              vlPrintData = "  " & vlInvNO & "-"
              vlLastInvNO = vlInvNO
            ElseIf ValFS(Mid(vlInvNO, 3)) - ValFS(Mid(vlLastInvNO, 3)) <> 1 Then
              ' The characters from position 8 onward mark block boundaries. For a number like
              ' AB00000250, Mid gives "250", so the segment ending at AB00000249 closes with its
              ' subtotal and a new one opens at AB00000250.
              Select Case Mid(vlInvNO, 8)
                Case "250", "500", "750", "000"
                  vlPrintData = vlPrintData & Mid(vlLastInvNO, 3) _
                  & _T(" 計:", "") & FormatFS(dcInvRemain, "#,##0") & vbCrLf
                  dcInvRemain = 0

                  vlPrintData = vlPrintData & "  " & vlInvNO & "-"
                Case Else '一起印
                  vlPrintData = vlPrintData & Mid(vlLastInvNO, 3) & vbCrLf
                  vlPrintData = vlPrintData & "  " & vlInvNO & "-"
              End Select

            Else '連號
              ' Contiguous numbers extend the segment, but reaching a block boundary still closes
              ' it with a subtotal.
              Select Case Mid(vlInvNO, 8)
                Case "250", "500", "750", "000"
                  vlPrintData = vlPrintData & Mid(vlLastInvNO, 3) _
                    & _T(" 計:", "") & FormatFS(dcInvRemain, "#,##0") _
                    & vbCrLf
                  dcInvRemain = 0

                  vlPrintData = vlPrintData & "  " & vlInvNO & "-"
              End Select
            End If
            ' The amount is added after the boundary check, so the invoice that opens a new block
            ' counts toward that block's subtotal. Only DelMark "X" is excluded.
            If vlDelMark <> "X" Then
              dcInvRemain = dcInvRemain + ValFS(rsInv.Item("InvAmt") & "")
            End If
            vlLastInvNO = vlInvNO
            rsInv.MoveNext()
          Loop
          ' Closes the last open segment with the remaining subtotal, then resets it so the next
          ' POS starts from zero.
          vlPrintData = vlPrintData & Mid(vlInvNO, 3) & _T(" 計:", "") _
           & FormatFS(dcInvRemain, "#,##0")
          dcInvRemain = 0
        End If

        ' Invoice numbers that occur more than once for this POS and date are appended to the same
        ' paragraph as duplicate notes.
        bmADODB.vSQL = "SELECT OPDate, InvNo , count(InvNo) as CountInv "
        bmADODB.vSQL = bmADODB.vSQL & " From INVOICE "
        bmADODB.vSQL = bmADODB.vSQL & " WHERE OPDate = " & FitsDB.goFC.QuotDate(pvOPDate)
        bmADODB.vSQL = bmADODB.vSQL & "   AND POSID = " & QuotStr(vlPOSID)
        bmADODB.vSQL = bmADODB.vSQL & " GROUP by OPDate, InvNo "
        bmADODB.vSQL = bmADODB.vSQL & " Having Count(InvNo) > 1 "
        rsInv = FitsDB.goFC.Execute(bmADODB.vSQL)
        While rsInv.EOF = False
          '重號
          vlPrintData = vlPrintData & vbCrLf & _T(" << 重號:", "") & rsInv.Item("InvNo") _
            & " X" & rsInv.Item("CountInv") & " >>"
          rsInv.MoveNext()
        End While
        .Paragraph = vlPrintData
        moPrintForm.AddFGLine(vlPrintData)

        ' The count comes from the grouped query, so it includes voided invoices.
        vlPrintData = _T("合計張數: ", "") & rs.Item("CountInv") & _T("張(含作廢)", "")
        .Paragraph = vlPrintData
        moPrintForm.AddFGLine(vlPrintData)

        dcPOSID_SumAmt = ValFS(rs.Item("SumInvAmt") & "")
        ' The POS total is the grouped sum minus the amounts of rows with any non-blank DelMark.
        bmADODB.vSQL = "SELECT Sum(InvAmt) as SumInvAmt "
        bmADODB.vSQL = bmADODB.vSQL & " From INVOICE "
        bmADODB.vSQL = bmADODB.vSQL & " Where OPDate  = " & FitsDB.goFC.QuotDate(pvOPDate)
        bmADODB.vSQL = bmADODB.vSQL & "   AND POSID = " & QuotStr(vlPOSID)
        bmADODB.vSQL = bmADODB.vSQL & "   AND DelMark <> '' "
        vlSumAmt = 0
        rsInv = FitsDB.goFC.Execute(bmADODB.vSQL)
        If rsInv.EOF = False Then
          vlSumAmt = ValFS(rsInv.Item("SumInvAmt") & "")
        End If
        dcPOSID_SumAmt = dcPOSID_SumAmt - vlSumAmt
        vlPrintData = _T("總計金額: ", "") & FormatFS(dcPOSID_SumAmt, gAmtFmt)
        .Paragraph = vlPrintData
        moPrintForm.AddFGLine(vlPrintData)

        '以下為作廢發票未稅整理
        Dim vlVoidAmt, vlVoidSum, vlVoidCount As Object

        ' Voided invoices whose BNo is not '00' (or is null) are listed one by one, followed by
        ' their count and, if any exist, their sum.
        bmADODB.vSQL = "SELECT * "
        bmADODB.vSQL = bmADODB.vSQL & " From INVOICE "
        bmADODB.vSQL = bmADODB.vSQL & " Where OPDate  = " & FitsDB.goFC.QuotDate(pvOPDate)
        bmADODB.vSQL = bmADODB.vSQL & "   AND POSID = " & QuotStr(vlPOSID)
        bmADODB.vSQL = bmADODB.vSQL & "   AND DelMark <> '' "
        bmADODB.vSQL = bmADODB.vSQL & "   AND (BNo <> '00' or BNo is null) "
        rsInv = FitsDB.goFC.Execute(bmADODB.vSQL)
        vlVoidCount = 0
        vlVoidAmt = 0
        vlVoidSum = 0
        Do While rsInv.EOF = False
          '作廢
          vlVoidAmt = ValFS(rsInv.Item("InvAmt") & "")
          vlPrintData = _T("作廢: ", "") & rsInv.Item("InvNo") & " (" & vlVoidAmt & ")"
          .Paragraph = vlPrintData
          moPrintForm.AddFGLine(vlPrintData)

          vlVoidCount = vlVoidCount + 1
          vlVoidSum = vlVoidSum + vlVoidAmt

          rsInv.MoveNext()
        Loop
        vlPrintData = _T("作廢張數: ", "") & vlVoidCount
        If vlVoidCount > 0 Then
          vlPrintData = vlPrintData & _T(" 金額:", "") & vlVoidSum
        End If
        .Paragraph = vlPrintData
        moPrintForm.AddFGLine(vlPrintData)

        ' Voided invoices with BNo '00' are listed separately between separator lines. The lines
        ' are drawn only when at least one such row exists.
        bmADODB.vSQL = "SELECT * "
        bmADODB.vSQL = bmADODB.vSQL & " From INVOICE "
        bmADODB.vSQL = bmADODB.vSQL & " Where OPDate  = " & FitsDB.goFC.QuotDate(pvOPDate)
        bmADODB.vSQL = bmADODB.vSQL & "   AND POSID = " & QuotStr(vlPOSID)
        bmADODB.vSQL = bmADODB.vSQL & "   AND DelMark <> '' AND BNo = '00' "
        rsInv = FitsDB.goFC.Execute(bmADODB.vSQL)
        vlVoidCount = 0
        vlVoidAmt = 0
        vlVoidSum = 0
        Do While rsInv.EOF = False
          If vlVoidCount = 0 Then
            .DrawLine(.CurrentX, .CurrentY, .CurrentX + PL_WIDTH, .CurrentY)
          End If
          '作廢
          vlVoidAmt = ValFS(rsInv.Item("InvAmt") & "")
          vlPrintData = _T("作廢: ", "") & rsInv.Item("InvNo") & " (" & vlVoidAmt & ")"
          .Paragraph = vlPrintData
          moPrintForm.AddFGLine(vlPrintData)

          vlVoidCount = vlVoidCount + 1
          vlVoidSum = vlVoidSum + vlVoidAmt

          rsInv.MoveNext()
        Loop
        If vlVoidCount > 0 Then
          vlPrintData = _T("補註作廢: ", "") & vlVoidCount
          vlPrintData = vlPrintData & _T(" 合計:", "") & vlVoidSum
          .Paragraph = vlPrintData
          moPrintForm.AddFGLine(vlPrintData)
          .DrawLine(.CurrentX, .CurrentY, .CurrentX + PL_WIDTH, .CurrentY)
        End If

        rs.MoveNext()
      Loop

      ' Lists invoices from earlier dates that were marked 'X' on this date, judged by an UpdDate
      ' after the date's start and no later than 23:59:59. These lines go only to the print page.
      bmADODB.vSQL = "SELECT * "
      bmADODB.vSQL = bmADODB.vSQL & " From INVOICE "
      bmADODB.vSQL = bmADODB.vSQL & " Where OPDate  < " & FitsDB.goFC.QuotDate(pvOPDate)
      bmADODB.vSQL = bmADODB.vSQL & "   AND UpdDate > " & FitsDB.goFC.QuotDate(pvOPDate)
      bmADODB.vSQL = bmADODB.vSQL & "   AND UpdDate <= " & QuotDate(pvOPDate & " 23:59:59")
      bmADODB.vSQL = bmADODB.vSQL & "   AND DelMark = 'X' "
      rsInv = FitsDB.goFC.Execute(bmADODB.vSQL)
      While rsInv.EOF = False
        .Paragraph = _T("  >>作廢(", "") _
        & FormatFS(rsInv.Item("OPDate") & "", "MM/DD") & "): " & rsInv.Item("InvNo")
        rsInv.MoveNext()
      End While

      ' InvAmtCheck returns False with its findings in vlCheck, and those findings are printed
      ' under the difference heading.
      If chkInvAmtCheck.Checked = True Then
        Dim vlCheck As String
        vlCheck = ""
        If InvAmtCheck(pvOPDate, vlCheck) = False Then
          .Paragraph = " <<收款/發票差異檢查>>"
          .Paragraph = vlCheck
        Else
          .Paragraph = " <<收款/發票金額檢查OK>>"
        End If
      End If

      dcInvGenTax = 0
      ' Tax is backed out of the non-void total as a 5% inclusive rate. For example, 2100 gives
      ' Int(2100/1.05*0.05+0.5) = Int(100.5) = 100, leaving 2000 untaxed.
      If chkInvDelSum.Checked = True Then
        bmADODB.vSQL = "SELECT Sum(InvAmt) as SumInvAmt "
        bmADODB.vSQL = bmADODB.vSQL & " From INVOICE "
        bmADODB.vSQL = bmADODB.vSQL & " Where OPDate  = " & FitsDB.goFC.QuotDate(pvOPDate)
        bmADODB.vSQL = bmADODB.vSQL & "   AND DelMark = '' "
        rsInv = FitsDB.goFC.Execute(bmADODB.vSQL)
        If rsInv.EOF = False Then
          dcSumInvAmt = ValFS(rsInv.Item("SumInvAmt") & "")
        End If
        vlPrintData = _T("發票合計: ", "") & FormatFS(dcSumInvAmt, "#,##0")
        moPrintForm.AddFGLine(vlPrintData)
        .Paragraph = vlPrintData
        dcInvGenTax = Int(dcSumInvAmt / 1.05 * 0.05 + 0.5)
        vlPrintData = _T("未稅金額: ", "") & FormatFS(dcSumInvAmt - dcInvGenTax, "#,##0")
        moPrintForm.AddFGLine(vlPrintData)
        .Paragraph = vlPrintData
        vlPrintData = _T("稅金: ", "") & FormatFS(dcInvGenTax, "#,##0")
        moPrintForm.AddFGLine(vlPrintData)
        .Paragraph = vlPrintData
      End If

      ' Cash and card amounts come from the checks referenced by any invoice of the date that is
      ' not marked 'X'.
      dcInvCashAmt = 0 : dcInvPayAmt1 = 0 : dcInvRemain = 0
      bmADODB.vSQL = "SELECT  Sum(CashAmt) as CashAmt, sum(PayAmt1) as PayAmt1 "
      bmADODB.vSQL = bmADODB.vSQL & " From OCHECK "
      bmADODB.vSQL = bmADODB.vSQL & " Where OPDate  = " & QuotDate(pvOPDate)
      bmADODB.vSQL = bmADODB.vSQL & "  AND CheckNo in "
      bmADODB.vSQL = bmADODB.vSQL & "  ( Select distinct checkno from invoice where OPDate  = " & QuotDate(pvOPDate) & " AND DelMark <> 'X' )"
      rsInv = FitsDB.goFC.Execute(bmADODB.vSQL)
      If rsInv.EOF = False Then
        dcInvCashAmt = dcInvCashAmt + Val(rsInv.Item("CashAmt") & "")
        dcInvPayAmt1 = dcInvPayAmt1 + Val(rsInv.Item("PayAmt1") & "")
      End If
      ' dcSumInvAmt is set only when chkInvDelSum is checked. Otherwise it stays 0, the remainder
      ' is zero or negative, and the "other" line is not printed.
      dcInvRemain = dcSumInvAmt - dcInvCashAmt - dcInvPayAmt1

      If chkInvCash.Checked = True Then
        vlPrintData = _T("  現金發票金額: ", "") & FormatFS(dcInvCashAmt, gAmtFmt)
        .Paragraph = vlPrintData
        moPrintForm.AddFGLine(vlPrintData)
        vlPrintData = _T("  刷卡發票金額: ", "") & FormatFS(dcInvPayAmt1, gAmtFmt)
        .Paragraph = vlPrintData
        moPrintForm.AddFGLine(vlPrintData)
        If dcInvRemain > 0 Then
          vlPrintData = _T("  其它發票金額: ", "") & FormatFS(dcInvRemain, gAmtFmt)
          .Paragraph = vlPrintData
          moPrintForm.AddFGLine(vlPrintData)
        End If
      End If

    End With
ExitProc:
    On Error Resume Next
    Exit Sub
ErrorHandler:
    ' Logs the error under this procedure's name and resumes after the failing statement, so the
    ' report continues.
    Call ErrorProc("fmAP301_DailyInvoiceSum")
    Resume Next
  End Sub

End Class
