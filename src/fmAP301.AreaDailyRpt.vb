' Builds and previews a landscape daily sales report, broken down by table area, for the date
' typed in txtDateB. The report is drawn on the vsp control of a new frmVSPBlank, and every
' printed line is also passed to AddFGLine. The main table has one row per distinct TblType;
' CalcTblType supplies each row's figures, and one last CalcTblType call with an empty type gives
' the 其它 row, with all rows summed into a 合計 row. After the table come notes on tables with no
' area and on merged bills. Below those, three side-by-side blocks start at the same saved
' vertical position: invoice ranges per POS on the left, expense and prepaid items on the right,
' and discount and deduction tables in the centre. The form stays disabled while the report is
' built, and ExitHere restores it on both the normal and the error path.
Option Compare Text
#Region "Imports directives"
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports System
Imports System.Drawing
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports VSPrinter8Lib.OrientationSettings
Imports VSPrinter8Lib.TextAlignSettings
#End Region

Partial Public Class fmAP301
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' The whole document is built between StartDoc and EndDoc before the preview opens. Any
	''' runtime error jumps to ErrorHandler, which reports it and then continues at ExitHere for
	''' cleanup.
	''' </summary>
	Private Sub cmdPrint_M_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint_M.Click
		'分區營業日報表
		On Error GoTo ErrorHandler '啟動 Procedure 的錯誤處理程序

		Me.Cursor = Cursors.WaitCursor '設定成呼叫等待的指標
		' Disabling the form keeps the button from being clicked again while the queries run;
		' ExitHere turns it back on.
		Me.Enabled = False
		'----------------------------------------------------------------------------------
		Dim vDate As Object = FormatFS(txtDateB.Text, gCalendar)
		' ExitHere disposes the preview form after ShowDialog returns.
		Dim frmP As New frmVSPBlank
		With frmP
			.fvHeader = "分區營業日報表" & FormatFS(vDate, "YYYYMMDD")
			.fvProgID = "BK0301(M)"
			'reset page information
			.ResetPage(18, "")
			' The main table has 18 columns, which is why the page is set to landscape.
			.vsp.Orientation = orLandscape
		End With
		Dim vMainPayType1, vMainPayType2, vMainPayType3, vMainPayType4 As Object
		' When getMainPayType returns False, fixed labels are used instead, so the header always
		' has four payment-type columns.
		If getMainPayType(vMainPayType1, vMainPayType2, vMainPayType3, vMainPayType4) = False Then
			vMainPayType1 = "信用卡" : vMainPayType2 = "簽帳"
			vMainPayType3 = "PAY3" : vMainPayType4 = "PAY4"
		End If

		Dim vTitle, vFormat, vSum As Object

		' When chkFreeAmt2 is unchecked, the free-amount column is kept but given width 1 and a
		' bracketed title. This effectively hides it while every data row still fills 18 columns
		' in the same order.
		If chkFreeAmt2.Checked = True Then
			vTitle = "區別|桌數|客數|消費金額|-招待|服務費|-折價|-折扣|"
			vFormat = "^950|>550|>600|>1100|>750|>900|>800|>800|"
		Else
			vTitle = "區別|桌數|客數|消費金額|(招待)|服務費|-折價|-折扣|"
			vFormat = "^950|>550|>600|>1100|>1|>900|>800|>800|"
		End If
		' The header has 8 + 4 + 6 = 18 titles, and the format string has 18 matching widths. In
		' the format, ^, > and < set centre, right and left alignment.
		vTitle = vTitle & "營業淨額|代小|-禮券抵|預代收|"
		vTitle = vTitle & "結帳金額|現金|" & vMainPayType1 & "|" & vMainPayType2 & "|" & vMainPayType3 & "|" & vMainPayType4 & ";"
		vFormat = vFormat & ">1100|>700|>900|>800|"
		vFormat = vFormat & ">1100|>1000|>1000|>900|>800|>800;"

		Dim rsTmp, rsTmpT As FitsRS
		Dim vTblType As Object

		' These are declared as Object, so the running totals start as Nothing, which late-bound
		' addition treats as zero on the first +=.
		Dim iRow, vPbdx, vSaleAmt, vFreeAmt, vSvcAmt, vDiscAmt, vRebate, vNetAmt, vAgentAmt As Object
		Dim vCouponAmt, vPreAmt, vCheckAmt, vCash, vPay1, vPay2, vPay3, vPay4, vOther, vExtra As Object
		Dim vHTotal, vTTotal, vTSaleAmt, vTFreeAmt, vTSvcAmt, vTDiscAmt, vTRebate, vTNetAmt, vTAgentAmt As Object
		Dim vTCouponAmt, vTPreAmt, vTCheckAmt, vTCash, vTPay1, vTPay2, vTPay3, vTPay4, vTOther As Object

		With frmP.vsp
			' With this setting, | separates cells and ; ends a row in every table string built
			' below.
			.TableSep = "|;"
			.FontSize = 11
			.PhysicalPage = True
			.MarginTop = 700 : .MarginBottom = 700
			.MarginLeft = 900 : .MarginRight = 900
			.StartDoc()
			.LineSpacing = 135
			.SpaceBefore = 90
			.TextAlign = taLeftBaseline
			vSum = "營業日期：" & vDate & " 店代號: " & gStoreID
			' Text written through CtlText does not end the line, so the left, centre and right
			' header pieces share one line until Paragraph closes it.
			.CtlText = vSum
			.TextAlign = taCenterBaseline
			vSum = "分區營業日報表"
			.CtlText = vSum
			.TextAlign = taRightBaseline
			vSum = "BK0301[K]"
			.Paragraph = vSum
			.FontSize = 10
			.TextAlign = taCenterBaseline
			frmP.AddFGLine(vSum)
			'---------------------------------------------------------------------------------------------------------------
			'寫入標題
			.AddTable(vFormat, vTitle, "", Color.Yellow, "", True)
			'---------------------------------------------------------------------------------------------------------------
			frmP.AddFGLine(vTitle)
			'---------------------------------------------------------------------------------------------------------------
			'依桌號群分別讀資料, 分別統計計算, 顯示
			vSQL = "SELECT Distinct TblType " & _
					   " From Tblinfo "
			vSQL &= " Order By TblType DESC"
			rsTmp = goFC.Execute(vSQL)
			' fgTmp is cleared and given three columns so that CalcTblType can fill it during this
			' run. It is read again further down to list merged bills.
			fgTmp.Rows = 0
			fgTmp.Cols = 3

			Do While Not rsTmp.EOF
				vTblType = rsTmp("TblType") & ""
				' Blank types are skipped in this loop because the empty type is handled once
				' after the loop, under the label 其它.
				If vTblType <> "" Then
					' CalcTblType returns its results through these arguments and overwrites them
					' on each call. That is why they are added to the totals before the next area
					' is read. iRow goes in the 桌數 column and vPbdx in the 客數 column.
					CalcTblType(vDate, vTblType, fgTmp, iRow, vPbdx, vSaleAmt, vFreeAmt, vSvcAmt, vDiscAmt, vRebate, vNetAmt, vAgentAmt, vCouponAmt, vPreAmt, vCheckAmt, vCash, vPay1, vPay2, vPay3, vPay4, vOther, vExtra)

					' vTTotal collects vPbdx and vHTotal collects iRow; the 合計 row prints them in
					' the order vHTotal, then vTTotal.
					vTTotal += vPbdx
					vHTotal += iRow
					vTSaleAmt += vSaleAmt
					vTSvcAmt += vSvcAmt
					vTRebate += vRebate
					vTNetAmt += vNetAmt
					vTDiscAmt += vDiscAmt
					vTAgentAmt += vAgentAmt
					vTCouponAmt += vCouponAmt
					vTPreAmt += vPreAmt
					vTCheckAmt += vCheckAmt
					vTCash += vCash
					vTPay1 += vPay1
					vTPay2 += vPay2
					vTPay3 += vPay3
					vTPay4 += vPay4
					vTOther += vOther
					vTFreeAmt += vFreeAmt

					' The row fields follow the header order exactly: area, the two counts, then
					' 15 formatted amounts. The last field ends with ; to close the row.
					vSum = vTblType & "|"
					vSum = vSum & iRow & "|"
					vSum = vSum & vPbdx & "|"
					vSum = vSum & FormatFS(vSaleAmt, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vFreeAmt, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vSvcAmt, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vDiscAmt, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vRebate, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vNetAmt, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vAgentAmt, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vCouponAmt, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vPreAmt, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vCheckAmt, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vCash, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vPay1, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vPay2, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vPay3, gAmtFmt) & "|"
					vSum = vSum & FormatFS(vPay4, gAmtFmt) & ";"
					.AddTable(vFormat, vTitle, vSum, Color.Yellow, "", True)
					frmP.AddFGLine(vSum)
				End If

				rsTmp.MoveNext()
			Loop
			'---------------------------------------------------------------------------------------------------------------
			vTblType = ""
			' A call with an empty type gives the figures for the 其它 row, which are added to the
			' grand totals like any other area.
			CalcTblType(vDate, vTblType, fgTmp, iRow, vPbdx, vSaleAmt, vFreeAmt, vSvcAmt, vDiscAmt, vRebate, vNetAmt, vAgentAmt, vCouponAmt, vPreAmt, vCheckAmt, vCash, vPay1, vPay2, vPay3, vPay4, vOther, vExtra)

			vHTotal += iRow
			vTTotal += vPbdx
			vTSaleAmt += vSaleAmt
			vTSvcAmt += vSvcAmt
			vTRebate += vRebate
			vTNetAmt += vNetAmt
			vTDiscAmt += vDiscAmt
			vTAgentAmt += vAgentAmt
			vTCouponAmt += vCouponAmt
			vTPreAmt += vPreAmt
			vTCheckAmt += vCheckAmt
			vTCash += vCash
			vTPay1 += vPay1
			vTPay2 += vPay2
			vTPay3 += vPay3
			vTPay4 += vPay4
			vTOther += vOther
			vTFreeAmt += vFreeAmt

			vSum = "其它|"
			vSum = vSum & iRow & "|"
			vSum = vSum & vPbdx & "|"
			vSum = vSum & FormatFS(vSaleAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vFreeAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vSvcAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vDiscAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vRebate, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vNetAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vAgentAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vCouponAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vPreAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vCheckAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vCash, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vPay1, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vPay2, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vPay3, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vPay4, gAmtFmt) & ";"
			'---------------------------------------------------------------------------------------------------------------
			.AddTable(vFormat, vTitle, vSum, Color.Yellow, "", True)
			frmP.AddFGLine(vSum)
			'---------------------------------------------------------------------------------------------------------------
			vSum = "合計|"
			vSum = vSum & vHTotal & "|"
			vSum = vSum & vTTotal & "|"
			vSum = vSum & FormatFS(vTSaleAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTFreeAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTSvcAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTDiscAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTRebate, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTNetAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTAgentAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTCouponAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTPreAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTCheckAmt, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTCash, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTPay1, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTPay2, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTPay3, gAmtFmt) & "|"
			vSum = vSum & FormatFS(vTPay4, gAmtFmt) & ";"
			'---------------------------------------------------------------------------------------------------------------
			'寫入合計
			.AddTable(vFormat, vTitle, vSum, Color.Yellow, "", True)
			frmP.AddFGLine(vSum)
			'---------------------------------------------------------------------------------------------------------------
			.TextAlign = taLeftBaseline
			.LineSpacing = 120
			.SpaceBefore = 70
			'---------------------------------------------------------------------------------------------------------------
			Dim vTblName As Object
			' Lists the distinct table names on that day's non-deleted, billed checks whose table
			' is missing from TblInfo or has a blank TblType. These are the tables behind the 其它
			' row.
			vSQL = " SELECT distinct  h.TblName"
			vSQL &= " From ( Ocheck c Left Join Orderh h on c.CheckNo = h.CheckNo )"
			vSQL &= "  Left Join TblInfo ti  ON h.TblName = ti.TblName"
			vSQL = vSQL & "  Where c.OPDate = " & goFC.QuotDate(vDate)
			vSQL &= "    AND c.DelMark <> 'X'"
			vSQL &= "    AND c.BillTIme <> ''"
			vSQL &= " AND (ti.TblType = '' or ti.TblType is NULL )"
			rsTmp = goFC.Execute(vSQL)
			vSum = ""
			While Not rsTmp.EOF
				vTblName = rsTmp("TblName") & ""
				vSum = vSum & vTblName
				rsTmp.MoveNext()
				' A comma is added only when another row follows, so names A1 and B2 print as
				' "A1,B2" with no trailing comma.
				If Not rsTmp.EOF Then
					vSum = vSum & ","
				End If
			End While
			If vSum <> "" Then
				.Paragraph = "已取消桌號(其它):" & vSum
				frmP.AddFGLine(vSum)
			End If
			.TextAlign = taLeftBaseline
			vSum = ""
			Dim vi As Object
			' Rows of fgTmp are read from index 1. A row is listed only when column 1 is greater
			' than 1, printed as column 0 followed by column 2 in brackets.
			For vi = 1 To fgTmp.Rows - 1
				If fgTmp.Item(vi, 1) > 1 Then
					vSum = vSum & fgTmp.Item(vi, 0) & "("
					vSum = vSum & fgTmp.Item(vi, 2) & ") "
				End If
			Next
			If vSum <> "" Then
				.Paragraph = "併桌結帳的帳單號：" & vSum
				frmP.AddFGLine(vSum)
			End If
			'-------------------------------------------------------------------------------------------------------------
			Dim iBeginY As Object = .CurrentY

			'---------------------------------------------------------------------------------------------------------------
			'新增  AP301014_發票起訖號碼 (掛附表)
			.TextAlign = taLeftBaseline
			.LineSpacing = 100
			.SpaceBefore = 50
			Dim vPosID As Object
			Dim vH1 As Decimal
			' For each POS, this gets the count, lowest and highest number, and total amount of
			' all that day's invoices, voided ones included.
			vSQL = "SELECT POSID, Count(InvNo) as CountInv "
			vSQL &= " , Min(InvNo) as MinNO"
			vSQL &= " , Max(InvNo) as MaxNo"
			vSQL &= " , Sum(InvAmt) as SumInvAmt"
			vSQL &= " From INVOICE "
			vSQL = vSQL & " Where OPDate  = " & goFC.QuotDate(vDate)
			vSQL &= " GROUP BY POSID "
			rsTmp = goFC.Execute(vSQL)
			Do While Not rsTmp.EOF
				vPosID = rsTmp("POSID") & ""
				'--
				.CurrentY += 200
				frmP.AddFGLine("")
				vSum = vPosID & "_發票起迄號碼: "
				.Paragraph = vSum
				frmP.AddFGLine(vSum)
				' Mid drops the first two characters of the highest number. So MinNo "AB00000001"
				' and MaxNo "AB00000050" print as "AB00000001-00000050".
				vSum = "  " & rsTmp("MinNo") & "-" & Mid(rsTmp("MaxNo"), 3)
				.Paragraph = vSum
				frmP.AddFGLine(vSum)
				vSum = "合計張數: " & rsTmp("CountInv") & "張(含作廢)"
				.Paragraph = vSum
				frmP.AddFGLine(vSum)
				vH1 = ValFS(rsTmp("SumInvAmt") & "") '總計金額

				' A SUM with no matching rows still returns one row holding NULL. Appending ""
				' before ValFS handles that case, and vH2 stays 0 if no row comes back.
				vSQL = "SELECT Sum(InvAmt) as SumInvAmt "
				vSQL &= " From INVOICE "
				vSQL = vSQL & " Where OPDate  = " & goFC.QuotDate(vDate)
				vSQL = vSQL & "   AND POSID = " & QuotStr(vPosID)
				vSQL &= "   AND DelMark <> '' "
				Dim vH2 As Object = 0
				rsTmpT = goFC.Execute(vSQL)
				If Not rsTmpT.EOF Then
					vH2 = ValFS(rsTmpT("SumInvAmt") & "")
				End If
				' The printed total is every invoice amount minus the amounts with a non-empty
				' DelMark. For example, 12,000 minus 500 prints as 11,500.
				vSum = "總計金額: " & FormatFS(vH1 - vH2, gAmtFmt)
				.Paragraph = vSum
				frmP.AddFGLine(vSum)

				'-- 找出作廢張數 --
				vSQL = "SELECT * "
				vSQL &= " From INVOICE "
				vSQL = vSQL & " Where OPDate  = " & goFC.QuotDate(vDate)
				vSQL = vSQL & "   AND POSID = " & QuotStr(vPosID)
				vSQL &= "   AND DelMark <> '' "
				' Unlike the deduction above, this list also leaves out rows whose BNo is '00', so
				' its count and amount can differ from vH2.
				vSQL &= "   AND (BNo <> '00' or BNo is null) "
				rsTmpT = goFC.Execute(vSQL)
				Dim vInvCnt As Object = 0
				Dim vInvAmt As Object = 0
				Dim vTInvAmt As Object = 0

				Do While Not rsTmpT.EOF
					vInvAmt = ValFS(rsTmpT("InvAmt") & "")
					vSum = "作廢: " & rsTmpT("InvNo") & " (" & vInvAmt & ")"
					.Paragraph = vSum
					frmP.AddFGLine(vSum)
					vInvCnt += 1
					vTInvAmt += vInvAmt
					rsTmpT.MoveNext()
				Loop
				vSum = "作廢張數: " & vInvCnt
				' The amount is added to the void line only when at least one voided invoice was
				' listed.
				If vInvCnt > 0 Then
					vSum = vSum & " 金額:" & vTInvAmt
				End If
				.Paragraph = vSum
				frmP.AddFGLine(vSum)
				rsTmp.MoveNext()
				'--
			Loop
			'---------------------------------------------------------------------------------------------------------------
			.LineSpacing = 120
			.SpaceBefore = 70
			.TextAlign = taRightBaseline
			' Going back to iBeginY starts the right-aligned block at the same height as the
			' invoice block, so the two print side by side.
			.CurrentY = iBeginY
			'---------------------------------------------------------------------------------------------------------------
			Dim vExpAmt, vAmt As Object
			vExpAmt = 0
			vSQL = "SELECT Sum(Amt) as SumAmt"
			vSQL &= " From ORDERI i "
			vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(vDate)
			vSQL &= "   AND i.RefCheckNo <> '' "
			' Expense items are the order lines tied to a check whose name starts with 支出. Their
			' sum is stored negative, so it is flipped for display: -1500 prints as 1,500.
			vSQL = vSQL & "  AND i.ItemName like " & QuotStr(_T("支出%"))
			rsTmp = goFC.Execute(vSQL)
			If Not rsTmp.EOF Then
				vAmt = ValFS(rsTmp("SumAmt") & "")
				vExpAmt = vAmt * (-1)
			End If
			.CurrentY += 200 : frmP.AddFGLine("")
			vSum = "現金支出: " & FormatFS(vExpAmt, "#,##0")
			vSum = FixLenLeft(vSum, 32)
			.Paragraph = vSum
			frmP.AddFGLine(vSum)

			'-- 加入預先銷貨(香煙) --
			Dim vSellAmt As Object = 0
			vSQL = "SELECT Sum(Amt) as SumAmt"
			vSQL &= " From ORDERI i "
			vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(vDate)
			' Only lines with Refkptype 'CG' are summed here, and the line is printed only when
			' the sum is non-zero.
			vSQL = vSQL & "   AND i.Refkptype = 'CG' "
			rsTmp = goFC.Execute(vSQL)
			If Not rsTmp.EOF Then
				vAmt = ValFS(rsTmp("SumAmt") & "")
				vSellAmt = vAmt
			End If
			If vSellAmt <> 0 Then
				frmP.AddFGLine("")
				vSum = "香煙收入: " & FormatFS(vSellAmt, "#,##0")
				vSum = FixLenLeft(vSum, 32)
				.Paragraph = vSum
				frmP.AddFGLine(vSum)
			End If
			'-- 加入樂團招待 --
			Dim vBndTreat As Object = 0
			' The band's free items have a positive price but zero amount, so they are valued at
			' list price: 3 × 200 gives 600.
			vSQL = "SELECT Sum(i.Price * i.Qty ) as SumAmt"
			vSQL &= " From ORDERI i "
			vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(vDate)
			vSQL &= "   AND OrderPID Like '樂團%' "
			vSQL &= "   AND ( i.Price > 0 And i.Amt = 0 ) "
			rsTmp = goFC.Execute(vSQL)
			If Not rsTmp.EOF Then
				vAmt = ValFS(rsTmp("SumAmt") & "")
				vBndTreat = vAmt
			End If
			If vBndTreat <> 0 Then
				frmP.AddFGLine("")
				vSum = "樂團招待: " & FormatFS(vBndTreat, "#,##0")
				vSum = FixLenLeft(vSum, 32)
				.Paragraph = vSum
				frmP.AddFGLine(vSum)
			End If

			'------------------------------------------------------------------------------
			vSQL = "SELECT i.ItemName, Sum(i.Qty) as SumQty, Sum(i.Amt) as SumAmt "
			vSQL &= "  FROM ORDERI i "
			vSQL = vSQL & " Where i.OPDate = " & goFC.QuotDate(vDate)
			vSQL &= "   AND i.RefCheckNo <> ''"
			' Lines count when either RefKPType or ItemType is 'NI', and they are summed per item
			' name. A name whose quantities add up to 0 is skipped.
			vSQL &= "   AND ( i.RefKPType = 'NI' or i.ItemType = 'NI' ) "
			vSQL &= "   AND i.Price >= 0 "
			vSQL &= " GROUP BY i.ItemName "
			vSQL &= " ORDER BY i.ItemName "
			rsTmp = goFC.Execute(vSQL)
			.FontSize = 10 : .FontBold = False
			vFormat = "<1600|>550|>1000;"
			vTitle = " 預收代收|數量|金 額 ;"
			' The title goes in as the data argument, so it prints as the table's first row.
			.AddTable(vFormat, "", vTitle)
			frmP.AddFGLine(vTitle)
			Dim vItemName As Object
			Dim vQty As Object
			Do While Not rsTmp.EOF
				vItemName = rsTmp("ItemName") & ""
				vQty = ValFS(rsTmp("SumQTy") & "")
				vAmt = ValFS(rsTmp("SumAmt") & "")
				If vQty <> 0 Then
					vSum = ""
					vSum = vSum & vItemName & "|"
					vSum = vSum & vQty & "|"
					vSum = vSum & FormatFS(vAmt, gAmtFmt) & "|"
					.AddTable(vFormat, vTitle, vSum, "", "", True)
					frmP.AddFGLine(vSum)
				End If
				rsTmp.MoveNext()
			Loop

			.TextAlign = taCenterBaseline
			' The third block starts again at iBeginY, centred between the other two.
			.CurrentY = iBeginY

			'---------------------------------------------------------------------------------------------------------------
			.CurrentY += 200
			vSQL = "SELECT TypeNo, ItemName, Price "
			vSQL &= "   , Sum(Qty) as SumQty"
			vSQL &= "   , Sum(Amt) as SumAmt"
			vSQL &= " From ORDERI"
			vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(vDate)
			vSQL &= "   AND RefCheckNo <> '' "
			vSQL &= "   AND Price < 0 "
			vSQL &= "   AND RefKPType <> '' "
			' Grouping by price as well gives one row for each price of the same item. TypeNo only
			' groups and sorts the rows; it is never printed.
			vSQL &= " GROUP BY TypeNo, ItemName, Price"
			vSQL &= " ORDER BY TypeNo, ItemName, Price "
			rsTmp = goFC.Execute(vSQL)
			.FontSize = 10 : .FontBold = False
			vFormat = "<1800|>550|>1000;"
			vTitle = " 折價項目|數量|金 額 ;"
			.AddTable(vFormat, "", vTitle)
			frmP.AddFGLine(vTitle)

			Do While Not rsTmp.EOF
				vItemName = rsTmp("ItemName") & ""
				vQty = ValFS(rsTmp("SumQTy") & "")
				vAmt = ValFS(rsTmp("SumAmt") & "")
				vSum = ""
				vSum = vSum & vItemName & "|"
				vSum = vSum & vQty & "|"
				vSum = vSum & FormatFS(vAmt, gAmtFmt) & "|"
				.AddTable(vFormat, vTitle, vSum, "", "", True)
				frmP.AddFGLine(vSum)
				rsTmp.MoveNext()
			Loop
			'---------------------------------------------------------------------------------------------------------------
			.CurrentY += 200
			vSQL = "SELECT TypeNo, ItemName "
			vSQL &= "   , Sum(Qty) as SumQty"
			vSQL &= "   , Sum(Amt) as SumAmt"
			vSQL &= " From ORDERI"
			vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(vDate)
			vSQL &= "   AND RefCheckNo <> ''"
			vSQL &= "   AND Price < 0 "
			' Deductions are negative-price lines with no RefKPType and a name starting with 支出.
			' This is the same name rule as the cash-expense sum above.
			vSQL &= "   AND (RefKPType is NULL or RefKPType = '' ) "
			vSQL = vSQL & "   AND ItemName like " & QuotStr(_T("支出%"))
			vSQL &= " GROUP BY TypeNo, ItemName "
			vSQL &= " ORDER BY TypeNo, ItemName "
			rsTmp = goFC.Execute(vSQL)
			.FontSize = 10 : .FontBold = False
			vFormat = "<1800|>550|>1000;"
			vTitle = " 扣抵項目|數量|金 額 ;"
			.AddTable(vFormat, "", vTitle)
			frmP.AddFGLine(vTitle)

			Do While Not rsTmp.EOF
				vItemName = rsTmp("ItemName") & ""
				vQty = ValFS(rsTmp("SumQTy") & "")
				vAmt = ValFS(rsTmp("SumAmt") & "")
				vSum = ""
				vSum = vSum & vItemName & "|"
				vSum = vSum & vQty & "|"
				vSum = vSum & FormatFS(vAmt, gAmtFmt) & "|"
				.AddTable(vFormat, vTitle, vSum, "", "", True)
				frmP.AddFGLine(vSum)
				rsTmp.MoveNext()
			Loop
			'---------------------------------------------------------------------------------------------------------------
			.CurrentY = 10500

			.TextAlign = taLeftBaseline
			vSum = "核 准:                            總會計:"
			' The left and right parts are written with CtlText, so both land on the same line.
			.CtlText = vSum
			.TextAlign = taRightBaseline
			vSum = "總出納:                           稽 核:                    "
			.CtlText = vSum

			'-------------------
			.EndDoc()
			'-------------------
		End With
		' ShowDialog blocks until the preview is closed, and the code then falls through to the
		' ExitHere cleanup.
		frmP.ShowDialog()
		'----------------------------------------------------------------------------------
ExitHere:
		' Resume Next lets each cleanup step run even if an earlier one fails.
		On Error Resume Next '開啟錯誤處理程序
		Me.Enabled = True
		Me.Cursor = Cursors.Default '設定成原設定滑鼠指標
		frmP.Dispose()
		Exit Sub
ErrorHandler:
		' The label passed to ErrorProc names the routine in the error report; after it, control
		' goes back to ExitHere.
		ErrorProc("fmBK0301_cmdPrint_M_Click")
		GoTo ExitHere
		Resume Next
	End Sub

End Class
