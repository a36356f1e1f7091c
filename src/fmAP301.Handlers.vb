' Handlers for this form: a helper that counts and totals checks by table type, a label click that
' shows a SQL filter fragment, a double-click date picker, and a button that prints a check list
' for one date. Many checkbox handlers pass themselves to SetChkSetting. The form-level vSQL
' string is written by both lblHead_Click and cmdAVMPayCheck_Click, so neither can rely on what
' the other left in it. Errors in the picker and the print button go to ErrorProc, and then Resume
' Next carries on after the statement that failed.
Imports VB = Microsoft.VisualBasic
Imports C1.Win.C1FlexGrid
Imports ADODB

Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Counts the OCHECK rows for psOPDate whose delmark is not 'X' and whose check number has an
    ''' orderh row that same day at a table of type psTblType, and sums their CheckAmt. Both results
    ''' come back through the ByRef parameters. For example, two matching checks of 100 and 250 give
    ''' piCount 2 and piAmt 350.
    ''' </summary>
    Private Sub calcTblTypeByCYT(ByVal psOPDate As String, ByVal psTblType As String _
            , ByRef piCount As Integer, ByRef piAmt As Decimal)
        Dim rs As FitsRS
        With FitsDB.goFC
            ' The three nested selects filter from table type to table names, then to check
            ' numbers, then to checks. QuotDate and QuotStr turn the arguments into quoted
            ' literals inside the text.
            .SQL = "select count(*) as countRS " _
                & " , sum(CheckAmt) as sumAmt from ocheck " _
                & " where opdate = " & FitsDB.goFC.QuotDate(psOPDate) _
                & "   and delmark <> 'X' " _
                & "   and checkno in (" _
                & "  select distinct checkno from orderh " _
                & "  where opdate = " & FitsDB.goFC.QuotDate(psOPDate) _
                & "    and tblname in (" _
                & "  select distinct tblname from tblinfo where tbltype = " _
                    & bmBase.QuotStr(psTblType, False) _
                    & ") ) " _
                & ""
            ' The statement is put in .SQL before this call, which passes an empty string instead
            ' of the text.
            rs = .Execute("", 0)
        End With
        ' With no row, both outputs are set to zero so callers never keep stale ByRef values.
        If rs.EOF Then
            piCount = 0
            piAmt = 0
            Exit Sub
        End If
        ' Appending "" turns each field into a string before ValFS parses it into a number.
        piCount = ValFS(rs("countRS") & "")
        piAmt = ValFS(rs("sumamt") & "")
    End Sub

    Private Sub lblHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHead.Click
        ' Builds a condition that matches ItemName beginning with either of two translated
        ' prefixes. It starts with And and closes its own parenthesis, so it is a tail for a WHERE
        ' clause. It is only displayed, not run.
        vSQL = "    And (ItemName Like " & QuotStr(_T("簽帳回款", "") & "%", False)
        vSQL = vSQL & "     or  ItemName Like " & QuotStr(_T("訂金預收", "") & "%", False) & " )"
        frmMsg.ShowMsg(vSQL, "", False)
    End Sub

    Private Sub cmdSetAR01Key_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Like every chk*_CheckedChanged handler below, this passes the changed checkbox itself to
    ''' SetChkSetting with an empty second argument.
    ''' </summary>
    Private Sub chkTotalOnly_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkTotalOnly.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub txtDateB_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDateB.DoubleClick
        On Error GoTo L1
        Dim vLastCode As String = ""
        Dim vLastName As String = ""

        ' PickDate returns True only when a date was chosen. On cancel the box keeps its old text.
        If frmDate.PickDate("", "") Then
            txtDateB.Text = frmDate.DatePicked
        Else
            Exit Sub
        End If
' The normal path ends at L0. The L1 handler reports through ErrorProc, and Resume Next continues
' after the failing statement, which leads back here.
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("txtDateB_DoubleClick")
        Resume Next
    End Sub

    Private Sub txtDateB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDateB.TextChanged

    End Sub

    ''' <summary>
    ''' Prints a table of the OCHECK rows for the date in txtDateB that belong to shift M or shift
    ''' name AVM: a header row, then one row per check, then four totals. The result opens in a
    ''' modal preview.
    ''' </summary>
    Private Sub cmdAVMPayCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAVMPayCheck.Click
        On Error GoTo L1
        Dim vPre As New frmVSPBlank

        Dim rs As FitsRS
        Dim vOPDate As String
        Dim vCheckNo, vT As String
        Dim vCheckAmt As Decimal
        Dim vSum As Decimal
        Dim vMiscAmt As Decimal
        Dim vRoomAmt, vPrePayAmt As Decimal
        Dim vSumRoomAmt As Decimal
        Dim vSumPrePayAmt As Decimal
        Dim vSumMiscAmt As Decimal

        vOPDate = txtDateB.Text
        ' The date is checked before any printer or database work, so a bad entry only shows a
        ' message.
        If Not IsDate(vOPDate) Then
            vT = _T("請輸入正確日期", "")
            frmMsg.ShowMsg(vT, "", False)
            Exit Sub
        End If

        Dim v As AxVSPrinter8Lib.AxVSPrinter
        Dim vFGFmt, vLineFmt, vLine As String
        ' Reads the saved printer name from the application settings, under AP7/KP. It is empty
        ' when nothing was saved.
        Dim vCPrinter = GetSetting("AP7", "KP", "CPrinter", "")

        vPre = New frmVSPBlank

        vPre.ResetPage(5, "")

        ' The device is switched only when the saved printer is installed. Otherwise the preview's
        ' own device stays in use.
        If vPre.IsPrinterInstalled(vCPrinter) Then
            vPre.vsp.Device = vCPrinter
        End If

        Me.Cursor = Cursors.WaitCursor

        ' This filters on CheckDate, while calcTblTypeByCYT filters on opdate. Ordering by CheckNo
        ' makes the rows print in check-number order.
        vSQL = " SELECT * From OCHECK "
        vSQL = vSQL & " Where CheckDate = " & FitsDB.goFC.QuotDate(vOPDate)
        vSQL = vSQL & " And (ShiftID = 'M' or ShiftName = 'AVM') "
        vSQL = vSQL & " ORDER BY CheckNo "

        rs = FitsDB.goFC.Execute(vSQL, 0)
        If rs.EOF Then
            vT = _T("沒有找到資料", "")
        End If
        vPre.fvHeader = _T("收鈔檢查表", "") & FormatFS(vOPDate, "YYYYMMDD")
        With vPre.vsp
            .StartDoc()
            ' '#' separates columns and ';' ends a row in every line passed to AddTable. In
            ' vFGFmt, '<' and '>' set left or right alignment and the numbers set column widths.
            .TableSep = "#;"

            .Paragraph = _T("收銀檢查表", "")
            .CurrentY = .CurrentY + 200

            .Paragraph = _T("日期:", "") & vOPDate
            .FontBold = False
            .FontSize = 10
            vFGFmt = "<600#>750#>700#>700#>700;"
            vLineFmt = _T("單號#結帳額#收鈔#退鈔#退幣;", "")
            vLine = vLineFmt
            .AddTable(vFGFmt, "", vLine)
            ' Only the header line is also passed to AddFGLine; the data rows go to AddTable
            ' alone.
            vPre.AddFGLine(vLine)

            Do While Not rs.EOF
                vCheckNo = rs("CheckNo") & ""
                ' Keeps the last four characters, so a check number "A0001234" prints as "1234".
                vCheckNo = RightFS(vCheckNo, 4)
                vCheckAmt = ValFS(rs("CheckAmt") & "")
                vPrePayAmt = ValFS(rs("PrePayAmt") & "")
                vRoomAmt = ValFS(rs("RoomAmt") & "")
                vMiscAmt = ValFS(rs("MiscAmt") & "")
                vLine = vCheckNo
                ' The amounts are joined with their default text form, while the totals below use
                ' gAmtFmt.
                vLine = vLine & "#" & vCheckAmt
                vLine = vLine & "#" & vPrePayAmt
                vLine = vLine & "#" & vRoomAmt
                vLine = vLine & "#" & vMiscAmt & ";"
                .AddTable(vFGFmt, "", vLine)

                ' The Decimal sums start at zero, so with no rows all four totals print as 0.
                vSum = vSum + vCheckAmt
                vSumPrePayAmt = vSumPrePayAmt + vPrePayAmt
                vSumRoomAmt = vSumRoomAmt + vRoomAmt
                vSumMiscAmt = vSumMiscAmt + vMiscAmt
                rs.MoveNext()
            Loop

            .CurrentY = .CurrentY + 200
            .Paragraph = _T(" 營業總額: ", "") & FormatFS(vSum, gAmtFmt)
            .Paragraph = _T(" 收鈔總額: ", "") & FormatFS(vSumPrePayAmt, gAmtFmt)
            .Paragraph = _T(" 退鈔總額: ", "") & FormatFS(vSumRoomAmt, gAmtFmt)
            .Paragraph = _T(" 退幣總額: ", "") & FormatFS(vSumMiscAmt, gAmtFmt)
        End With

        ' EndDoc finishes the document before ShowDialog, so the preview shows every page. The
        ' code then waits here until the dialog closes.
        vPre.vsp.EndDoc()
        vPre.ShowDialog()

        ' The wait cursor is restored only after the preview is closed.
        Me.Cursor = Cursors.Default

L0:
        On Error Resume Next
        Exit Sub
' ErrorProc reports an error under this handler's name, and Resume Next then carries on with the
' statement after the one that failed.
L1:
        ErrorProc("cmdAVMPayCheck_Click")
        Resume Next
    End Sub

    Private Sub chkReturnList_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkReturnList.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkNoDeptTotal_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNoDeptTotal.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkTest00_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkPayType3NI_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPayType3NI.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkPrice2AdjustAmt_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPrice2AdjustAmt.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkPriceTypeD_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPriceTypeD.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkNoDiscountDetail_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNoDiscountDetail.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkAvgCustAmtBySales_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAvgCustAmtBySales.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkPrintNetSales_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPrintNetSales.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkSumByDiscType_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSumByDiscType.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkPrintItemCodeType_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPrintItemCodeType.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkWriteSlip_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkPrintTORate_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPrintTORate.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkInvoiceByPage_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkInvoiceByPage.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkInvDelSum_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkInvDelSum.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkInvCash_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkInvCash.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkNoReport_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNoReport.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkNoPreview_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNoPreview.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkNoCheckUpdList_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNoCheckUpdList.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkDeptTotalQty_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDeptTotalQty.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkFreeList_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFreeList.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkRptSum02_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkRptSum02.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkT88TblName_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkT88TblName.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkNoICtxn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNoICtxn.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    Private Sub chkInvAmtCheck_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkInvAmtCheck.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

    ''' <summary>
    ''' Same pattern as the other checkbox handlers: the sender is the key that SetChkSetting
    ''' receives.
    ''' </summary>
    Private Sub chkFreeAmt2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFreeAmt2.CheckedChanged
        SetChkSetting(sender, "")
    End Sub

End Class
