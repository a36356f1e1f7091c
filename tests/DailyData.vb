''' <summary>
''' One day of sales (2026/11/20) for the daily reports: three checks (and two of the cash machine), their
''' orders, invoices and a stored-value card. Check 0001 is paid 604 in cash after a member's deduction of
''' 100, 0003 is take-out (area 90); the day has a log row and the param DRPrintTblType is Y.
''' </summary>
Public Module DailyData
    ''' <summary>
    ''' Day is written with slashes, as CheckDate holds it and as Report types it into txtDateB; the
    ''' OPDate columns use dashes instead.
    ''' </summary>
    Public Const Day As String = "2026/11/20"

    Public Sub Load()
        ' Init comes first so that goFC is open before any Clear or Exec runs on it.
        Init()
        ' All sixteen tables the reports read are emptied so that rows from other tests never add
        ' to the totals. ProdRpt, PO_H, RptTimeSet and M_Check are not refilled, so the reports
        ' see them empty.
        Clear("OrderH", "OrderI", "OCheck", "Invoice", "VCardLog", "MenuItem", "MenuType", "ProdRpt", "TblInfo",
              "xxCode", "xxParam", "PO_H", "RptTimeSet", "Cust", "M_Check", "xxAPLog")
        ' The rows agree with each other. Check 0001 is 640 + 64 service = 704, the amount of its
        ' invoice, less the 100 deduction = 604 in cash. Check 0002 is 900 + 90 − 40 = 950, paid
        ' under PayType 1. Check 0003 is 80 = 30 cash + 50 under PayType 2. The OrderI amounts sum
        ' to each OrderAmt (600 + 40, 900, 80). The two M-numbered checks carry a later OPDate but
        ' the day's CheckDate. Invoice AB00000004 is marked deleted and points at check 0009,
        ' which has no row.
        Exec("insert into xxCode (CodeType, Code, Dscp) values ('PayType', '1', '信用卡'), ('PayType', '2', '簽帳')," &
             " ('KPTYPE', 'K1', '廚房'), ('KPTYPE', 'B1', '吧台'), ('POSID', '01', '一號機'), ('VCardLogType', 'S', '儲值')",
             "insert into MenuType (TypeNo, TypeName) values (1, '主餐'), (2, '飲料')",
             "insert into MenuItem (TypeNo, ItemNo, ItemName, Price1, KPType) values (1, 1, '牛排', 300, 'K1'), (2, 1, '紅茶', 40, 'B1')",
             "insert into TblInfo (AreaNo, TblNo, TblName, TblType, TblSeat) values ('A', '1', 'A1', '內用', 4), ('A', '2', 'A2', '內用', 4), ('B', '9', '外帶', '外帶', 1)",
             "insert into OCheck (OPDate, CheckNo, CheckDate, BillTime, POSID, ShiftID, ShiftName, UserID, TblNo, TblName, CustTotal," &
             " OrderAmt, Service, Discount, Tax, CheckAmt, CashAmt, DeductAmt, VIPNo, PayAmt1, PayAmt2, PayType) values" &
             " ('2026-11-20', '0001', '2026/11/20', '12:10:00', '01', '1', '早班', 'U1', '1', 'A1', 2, 640, 64, 0, 0, 604, 604, 100, 'V001', 0, 0, '')," &
             " ('2026-11-20', '0002', '2026/11/20', '13:30:00', '01', '1', '早班', 'U1', '2', 'A2', 3, 900, 90, 40, 0, 950, 0, 0, '', 950, 0, '1')," &
             " ('2026-11-20', '0003', '2026/11/20', '19:05:00', '01', '2', '晚班', 'U2', '9', '外帶', 1, 80, 0, 0, 0, 80, 30, 0, '', 0, 50, '2')",
             "insert into Cust (CustNo, CustName) values ('V001', '王小明')",
             "insert into OCheck (OPDate, CheckNo, CheckDate, ShiftID, ShiftName, CheckAmt, PrePayAmt, RoomAmt, MiscAmt) values" &
             " ('2026-11-21', 'M00000101', '2026/11/20', 'M', 'AVM', 350, 500, 100, 50), ('2026-11-21', 'M00000102', '2026/11/20', '3', 'AVM', 120, 200, 80, 0)",
             "insert into OrderH (OPDate, CheckNo, OrderNo, OrderPID, BillTime, POSID, ShiftID, AreaNo, TblNo, TblName, OrderAmt, CustTotal) values" &
             " ('2026-11-20', '0001', '1', 'P1', '12:10:00', '01', '1', 1, 1, 'A1', 640, 2)," &
             " ('2026-11-20', '0002', '2', 'P2', '13:30:00', '01', '1', 1, 2, 'A2', 900, 3)," &
             " ('2026-11-20', '0003', '3', 'P3', '19:05:00', '01', '2', 90, 9, '外帶', 80, 1)",
             "insert into OrderI (OPDate, OrderDate, FileDate, ListNo, CheckNo, OrderNo, OrderPID, OrderTime, TblName, POSID, ShiftID, TypeNo, ItemNo, ItemName, KPType, RefKPType, Price, PriceType, Qty, Amt, RefCheckNo) values" &
             " ('2026-11-20', '2026-11-20', '2026-11-20 11:40', 1, '0001', '1', 'P1', '11:40', 'A1', '01', '1', 1, 1, '牛排', 'K1', 'K1', 300, '1', 2, 600, '0001')," &
             " ('2026-11-20', '2026-11-20', '2026-11-20 11:40', 2, '0001', '1', 'P1', '11:40', 'A1', '01', '1', 2, 1, '紅茶', 'B1', 'B1', 40, '1', 1, 40, '0001')," &
             " ('2026-11-20', '2026-11-20', '2026-11-20 12:50', 1, '0002', '2', 'P2', '12:50', 'A2', '01', '1', 1, 1, '牛排', 'K1', 'K1', 300, '1', 3, 900, '0002')," &
             " ('2026-11-20', '2026-11-20', '2026-11-20 19:00', 1, '0003', '3', 'P3', '19:00', '外帶', '01', '2', 2, 1, '紅茶', 'B1', 'B1', 40, '1', 2, 80, '0003')",
             "insert into Invoice (OPDate, InvDate, InvNo, InvAmt, CheckNo, POSID) values" &
             " ('2026-11-20', '2026-11-20', 'AB00000001', 704, '0001', '01'), ('2026-11-20', '2026-11-20', 'AB00000002', 950, '0002', '01')," &
             " ('2026-11-20', '2026-11-20', 'AB00000003', 80, '0003', '01')",
             "insert into Invoice (OPDate, InvDate, InvNo, InvAmt, CheckNo, POSID, DelMark) values ('2026-11-20', '2026-11-20', 'AB00000004', 100, '0009', '01', 'X')",
             "insert into VCardLog (TxnDate, CardNo, TxnType, TxnAmt, TxnPoint, RefCheckNo) values ('2026-11-20', 'C1', 'S', 500, 5, '0001')",
             "insert into xxAPLog (ProgID, ActionID, LogMsg, FileDate) values ('20261120LOG', '補單', '0002 重印', '2026-11-20 14:00')",
             "insert into xxParam (ParamName, ParamValue) values ('DRPrintTblType', 'Y')")
    End Sub

    ''' <summary>Runs a report button of fmAP301 on the day; its last preview comes back (Nothing when none).</summary>
    Public Function Report(ByVal pButton As Func(Of fmAP301, Button), Optional ByVal psDate As String = Day) As Shown
        ' Run executes the work on its UI thread and clears Dialogs first, so only the dialogs
        ' this report opened are searched below.
        Run(Sub()
                Dim frm As New fmAP301
                ' Show runs the form's load before the date is written, so the typed date is the
                ' one the button sees.
                frm.Show()
                frm.txtDateB.Text = psDate
                ' PerformClick runs the handler synchronously; a modal preview blocks here until
                ' Run's timer records it and closes it.
                pButton(frm).PerformClick()
                frm.Close()
            End Sub)
        ' If the button opened several previews, only the last one is returned; the result is
        ' Nothing when no frmVSPBlank appeared.
        Return DialogsOf(Of frmVSPBlank)().LastOrDefault()
    End Function
End Module
