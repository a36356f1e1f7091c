' Builds sales ranking reports from the ORDERI order lines for a date range taken from the form,
' and shows them in print-preview forms. initForm restores the rank count and check boxes from the
' AP7/AP303 settings and fills the two lookup grids. cmdPrint_Click, cmdPrintS_Click and the
' public GenRPTHTML each query ORDERI grouped by item and walk the rows in rank order. Each row
' goes both to the vsp printer document and to AddFGLine. cmd2M_Click instead calls QueryData_2M
' twice, first for the chosen period and then for the previous calendar month, filling fg2M, fg3M
' and fg4M side by side before printing them. The date fields, the rank count and the option and
' check boxes are the state all report paths read.
Option Compare Text

Imports VSPrinter8Lib
Imports C1.Win.C1FlexGrid.Classic

Public Class fmAP303


    ''' <summary>
    ''' Version tag shown in lblMsg and written to the log when the form opens.
    ''' </summary>
    Private msVER_ID As String = "U.201225"

    Private Sub initForm()
        ' Each routine here follows the same layout. A runtime error jumps to ERR_HANDLE, which
        ' reports the routine name through ErrorProc and then leaves through EXIT_SUB. There, On
        ' Error Resume Next keeps the exit path from raising again.
        On Error GoTo ERR_HANDLE

        ' The sizer is held off while the header labels are filled and is enabled again before the
        ' grids are loaded.
        C1SizerLight1.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        bmBase.DoEvents()
        Dim ToolTip1 As New System.Windows.Forms.ToolTip
        Dim lvDays As Object
        Dim lvDateB As Date
        Dim lvDate As String
        Dim lspSQL As String

        ToolTip1.SetToolTip(Me.lblProgID, App.UpdateDate)

        initCaption(Me)
        Me.lblDate.Text = Format(Now(), bmBase.gCalendar)
        Me.lblMode.Text = gUserID
        Me.lblMsg.Text = msVER_ID
        WriteLog(lblProgID.Text & ": " & msVER_ID)

        Me.Text = ""
        Me.Cursor = Cursors.Default
        ' Timer1 is left disabled here. While it is enabled, each tick replaces the user ID shown
        ' in lblMode with the current time.
        Me.Timer1.Interval = 1000
        Me.Timer1.Enabled = False

        bmBase.DoEvents()


        C1SizerLight1.Enabled = True
        ' fgKPtype gets one header row and two columns before FGLoad adds the xxCode rows of code
        ' type KPTYPE, ordered by Remark and then by code descending.
        With Me.fgKPtype
            .Cols = 2
            .Rows = 1
            .Item(0, 0) = _T("部門")
            .Item(0, 1) = _T("名稱")
        End With

        lspSQL = "Select Code, Dscp from xxCode "
        lspSQL = lspSQL + " Where CodeType = 'KPTYPE'"
        lspSQL = lspSQL + " Order By Remark, Code Desc"
        FGLoad(Me.fgKPtype, lspSQL)
        Me.fgKPtype.AutoSize(0, 1)

        ' The default range runs from day 1 of the current month to today, both written in the
        ' gCalendar format.
        lvDateB = DateSerial(Year(Now()), Month(Now()), 1)

        txtDateB.Text = FormatFS(CStr(lvDateB), gCalendar)
        txtDateE.Text = FormatFS(CStr(Today), gCalendar)

        ' The rank count defaults to 50 when no AP7/AP303 RankCount setting exists. cmdPrint_Click
        ' and cmdPrintS_Click save it back each time they run.
        lvDays = GetSetting("AP7", "AP303", "RankCount", 50)
        txtRankCount.Text = lvDays

        ' Each check box is restored as checked only when its stored value is Y; a missing or
        ' other value leaves it clear.
        If GetSetting("AP7", "AP303", "chkTM88form") = "Y" Then
            chkTM88form.Checked = True
        Else
            chkTM88form.Checked = False
        End If
        If GetSetting("AP7", "AP303", "chk1") = "Y" Then
            chk1.Checked = True
        Else
            chk1.Checked = False
        End If
        If GetSetting("AP7", "AP303", "chkNoS2") = "Y" Then
            chkNoS2.Checked = True
        Else
            chkNoS2.Checked = False
        End If

        If GetSetting("AP7", "AP303", "chkPrintODRate") = "Y" Then
            chkPrintODRate.Checked = True
        Else
            chkPrintODRate.Checked = False
        End If

        lspSQL = "SELECT TypeNo, TypeName, Remark"
        lspSQL = lspSQL + " From MENUTYPE"
        lspSQL = lspSQL + "   ORDER BY TypeNo"
        ' fgMenuType is filled through FitsGrid with a read-only, whole-row-select view of every
        ' MENUTYPE row, ordered by TypeNo.
        Dim lvFitsGrid As FitsGrid
        lvFitsGrid = New FitsGrid(Me.fgMenuType)

        With lvFitsGrid
            .FormatString = _T("類別編號|類別名稱")
            .ExplorerBar = ExplorerBarSettings.None
            .SelectionMode = SelModeSettings.ByRow
            .Editable = EditableSettings.None

            .LoadFG(lspSQL)
            .AutoSize(0, -1)
        End With
        ' Tab pages 1 to 3 are hidden at start, so only the first page is reachable.
        TabPage.TabPages(1).TabVisible = False
        TabPage.TabPages(2).TabVisible = False
        TabPage.TabPages(3).TabVisible = False


EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("initForm")
        GoTo EXIT_SUB
        Resume Next

    End Sub

    Private Sub lblDate_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDate.DoubleClick
        On Error GoTo ERR_HANDLE

        Dim lspMsg As String = ""
        Dim lspValue As String = ""

        ' Opens the general log file when it exists; otherwise the missing path is shown in
        ' lblMsg.
        If FileExists(gLOGFile) Then
            OpenTxtFile(gLOGFile)
        Else
            lspMsg = _T("沒找到檔案:") + gLOGFile
            DisplblMsg(lblMsg, lspMsg, 0)
        End If

EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("lblDate_DoubleClick")
        GoTo EXIT_SUB
        Resume Next
    End Sub


    Private Sub lblMode_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMode.DoubleClick
        On Error GoTo ERR_HANDLE

        Dim lspMsg As String = ""
        Dim lspValue As String = ""

        ' Works like the date label handler, but opens the error file gERRFile.
        If FileExists(gERRFile) Then
            OpenTxtFile(gERRFile)
        Else
            lspMsg = _T("沒找到檔案:") + gERRFile
            DisplblMsg(lblMsg, lspMsg, 0)
        End If

EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("lblMode_DoubleClick")
        GoTo EXIT_SUB
        Resume Next
    End Sub

    ''' <summary>
    ''' Appends a timestamped row to fgList (time, type and message separated by tabs, one per
    ''' column) and mirrors the type and message to the log.
    ''' </summary>
    Private Sub writeFG(ByVal psType As String, ByVal psMessage As String)
        On Error GoTo ERR_HANDLE


        Dim lspRecord As String

        ' The pair "-","-" acts as a reset: it cuts fgList back to its header row and writes
        ' nothing to the log.
        If psType = "-" And psMessage = "-" Then
            fgList.Rows = 1
            Exit Sub
        End If

        lspRecord = Format(Now, "yyyy-MM-dd HH:mm:ss") + vbTab + psType + vbTab + psMessage
        fgList.AddItem(lspRecord)

        bmBase.WriteLog(psType & ":" & psMessage)


EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("writeFG")
        GoTo EXIT_SUB
        Resume Next

    End Sub

    ''' <summary>
    ''' End stops the whole process at once, so no form closing events run.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        End
    End Sub

    Private Sub fmAP303_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call initForm()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim lspTime As String

        lspTime = Format(Now, "HH:mm:ss")
        lblMode.Text = lspTime

    End Sub

    Private Sub cmdViewLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error GoTo ERR_HANDLE

        Dim lspPath As String

        lspPath = Application.StartupPath


EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("cmdViewLog_Click")
        GoTo EXIT_SUB
        Resume Next

    End Sub

    ''' <summary>
    ''' Shows, as a tooltip on the program label, the creation time of the running assembly's file.
    ''' This replaces the update-date tooltip set during initForm.
    ''' </summary>
    Private Sub lblProgID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblProgID.Click
        On Error GoTo ERR_HANDLE

        Dim lspAppPath As String
        Dim lspFilePath As String
        Dim lspFile As String
        Dim lspPath As String
        Dim lspName As String
        Dim lspFileCdate As Object

        Dim info As System.IO.FileInfo
        lspAppPath = Application.StartupPath

        ' Only the file name is taken from the assembly location and joined to the startup path,
        ' so the lookup looks for the executable in the startup folder.
        lspFilePath = System.Reflection.Assembly.GetExecutingAssembly().Location
        lspFile = System.IO.Path.GetFileName(lspFilePath)

        info = My.Computer.FileSystem.GetFileInfo(lspAppPath & "\" & lspFile)

        lspFileCdate = info.CreationTime

        Dim ToolTip1 As New System.Windows.Forms.ToolTip
        ToolTip1.SetToolTip(Me.lblProgID, lspFileCdate)

EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("lblProgID_Click")
        GoTo EXIT_SUB
        Resume Next
    End Sub


    ''' <summary>
    ''' Prints the detailed ranking. A totals query gives the base for each item's share, and a
    ''' grouped query returns the items in rank order. For each item, further queries fetch its menu
    ''' type name and its price for the sold price type. When chkPrintODRate is checked, they also
    ''' fetch its scrap rate from ProdRpt.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        On Error GoTo ERR_HANDLE


        Dim lvForm As frmPrint
        Dim lvFitsRS As FitsRS
        Dim lvFitsRSWork As FitsRS

        Dim lspSQL As String
        Dim lspItemSQL As String
        Dim lspDateB As String
        Dim lspDateE As String
        Dim lspMsg As String = ""
        Dim lspList As String
        Dim lvQty As Integer
        Dim lvTQty As Decimal
        Dim lvDiffQty As Integer
        Dim lvAmt As Decimal
        Dim lvTAmt As Decimal
        Dim lvTotalOrderAmt As Object
        Dim lvCount As Object
        Dim lvTCount As Object
        Dim lvRankCount As Integer
        Dim lvPercent As Object
        Dim lvItemName As String
        Dim lvPriceType As Object
        Dim lvItemPrice As String
        Dim lvItemTypeName As String
        Dim lvTargetTypeNo As Object
        Dim lvFitsRS1 As FitsRS
        Dim lvODQty As Integer
        Dim lvQty1 As Integer
        Dim lvQty2 As Integer
        Dim lvQty3 As Integer
        Dim lvODRate As Object
        Dim lvTODRate As Integer
        Dim lvTOQty As Integer
        Dim lvODQtyDiffCK As Object
        Dim lspFmt As String
        Dim lvHeader As String
        Dim lvOrderQty As Integer
        Dim lvODQty_FITS As Integer
        Dim lvTOQty_FITS As Integer

        Dim lvKPType As String
        Dim lvPass As String

        Dim lvLine As Integer
        Dim lvFmt01 As String
        Dim lvFmt02 As String
        Dim lvQtyTotal As Decimal
        Dim lvOrderTotal As Decimal
        Dim lsHeader As String
        Dim lvSumAmt As Decimal
        Dim lvRankCnt As Integer

        ' With chkSelectKPType checked, the user must first pick one KPTYPE code. Cancelling the
        ' picker ends the print before anything is queried.
        If Me.chkSelectKPType.Checked = True Then
            lspSQL = "Select Code, Dscp From xxCode Where CodeType = 'KPTYPE' "
            lspSQL = lspSQL + "Order By Code"

            If frmCombo.PickItem(lspSQL, lvKPType, "", "", "") = False Then
                Exit Sub
            End If
        End If


        lspDateB = txtDateB.Text
        lspDateE = txtDateE.Text

        lvForm = New frmPrint
        lvForm.ResetPage(6)

        lvForm.fvHeader = _T("銷售排行表") + FormatFS(lspDateB, "yyyyMMdd") + "_" + FormatFS(lspDateE, "yyyyMMdd")
        lvForm.fvProgID = "BK0303"

        lvSumAmt = 0

        ' The rank count is read as a number and saved at once, so the next form load offers the
        ' same value.
        lvRankCnt = CInt(ValFS(txtRankCount.Text))
        SaveSetting("AP7", "AP303", "RankCount", CStr(lvRankCnt))

        lvTotalOrderAmt = 0
        lvTCount = 0
        lvTODRate = 0
        lvTOQty = 0
        ' First query: the total amount of all lines passing the same filters as the ranking query
        ' below. Every item share and the footer share are therefore measured against one base.
        lspSQL = "select Sum(Qty) AS SumQty, Sum(Amt) AS TotalOrderAmt "
        lspSQL = lspSQL + " from ORDERI "
        lspSQL = lspSQL + " Where OrderDate >= " + goFC.QuotDate(lspDateB)
        lspSQL = lspSQL + " And OrderDate <= " + goFC.QuotDate(lspDateE)

        ' With chk1 checked, only lines with a non-zero amount count; otherwise lines with a
        ' negative price are dropped.
        If Me.chk1.Checked = True Then
            lspSQL = lspSQL + " And OrderI.Amt <> 0 "
        Else
            lspSQL = lspSQL + " And OrderI.Price >= 0 "
        End If

        If Me.chkNoS2.Checked = True Then
            lspSQL = lspSQL + " And OrderI.ItemType <> 'S2' "
        End If

        ' A chosen KP type limits lines to that refkptype; without one, lines whose refkptype is
        ' NI are excluded.
        If Me.chkSelectKPType.Checked = True Then
            lspSQL = lspSQL + " And OrderI.refkptype = " + QuotStr(lvKPType)
        Else
            lspSQL = lspSQL + " And OrderI.refkptype <> 'NI' "
        End If


        lvFitsRS = goFC.Execute(lspSQL)

        If Not lvFitsRS.EOF Then
            lvTotalOrderAmt = Val(lvFitsRS.Item("TotalOrderAmt") & "")

        End If

        ' A zero total is replaced by 1 so the share division below cannot divide by zero; shares
        ' then equal the raw amount times 100.
        If lvTotalOrderAmt = 0 Then lvTotalOrderAmt = 1
        ' Second query: one row per item name and price type, so the same item sold under two
        ' price types ranks as two rows.
        lspSQL = "select ItemName, "
        lspSQL = lspSQL + " Sum(Qty) AS SumQty, Sum(Amt) AS SumAmt , PriceType "
        lspSQL = lspSQL + " from ORDERI  "
        lspSQL = lspSQL + " Where OrderDate >= " + goFC.QuotDate(lspDateB)
        lspSQL = lspSQL + " And OrderDate <= " + goFC.QuotDate(lspDateE)

        If Me.chk1.Checked = True Then
            lspSQL = lspSQL + " And OrderI.Amt <> 0 "
        Else
            lspSQL = lspSQL + " And OrderI.Price >= 0 "
        End If

        If Me.chkNoS2.Checked = True Then
            lspSQL = lspSQL + " And OrderI.ItemType <> 'S2' "
        End If

        If Me.chkSelectKPType.Checked = True Then
            lspSQL = lspSQL + " And OrderI.refkptype = " + QuotStr(lvKPType)
        Else
            lspSQL = lspSQL + " And OrderI.refkptype <> 'NI' "
        End If
        lspSQL = lspSQL + " GROUP BY ItemName , PriceType"
        ' Only on Access are groups with no positive total quantity removed by HAVING; on other
        ' databases they stay in the ranking.
        If goFC.Dscp = DBType.Access Then
            lspSQL = lspSQL + " Having Sum(Qty) > 0 "
        End If

        ' optRankQty ranks by quantity with amount as the tie-break; otherwise amount comes first
        ' and quantity breaks ties.
        If optRankQty.Checked = True Then
            lspSQL = lspSQL + " Order BY Sum(Qty) DESC, Sum(Amt) DESC "
        Else
            lspSQL = lspSQL + " Order BY Sum(Amt) DESC, Sum(Qty) DESC"
        End If
        lvFitsRS = goFC.Execute(lspSQL)

        ' An empty result only sets the no-data message. The report is still built with its
        ' heading and a zero footer, then shown.
        If lvFitsRS.EOF Then
            lspMsg = IDMsg("NoData", "", "", "")
            lblMsg.Text = lspMsg
        End If

        With lvForm.vsp

            ' TableSep makes # separate cells and ; end a row in every AddTable string below.
            .TableSep = "#;"

            .StartDoc()

            ' The title with both dates in yyyyMMdd form is the first mirrored line, followed by a
            ' blank line.
            lvForm.AddFGLine(lvForm.fvHeader)
            lvForm.AddFGLine("")


            .CurrentY = .CurrentY + 200

            .TextAlign = CType(0, TextAlignSettings)

            lspList = "    " + _T("統計期間") + ": " + lspDateB + " - " + lspDateE
            .Paragraph = lspList
            lvForm.AddFGLine(lspList)
            If optRankQty.Checked = True Then
                lspList = "    " + _T("排行方式") + ": " + _T("依數量排名")
                .Paragraph = lspList
                lvForm.AddFGLine(lspList)
            Else
                lspList = "    " + _T("排行方式") + ": " + _T("依金額排名")
                .Paragraph = lspList
                lvForm.AddFGLine(lspList)
            End If
            lspList = "    " + _T("排行數") + "  : " + CStr(lvRankCnt)
            .Paragraph = lspList
            lvForm.AddFGLine(lspList)

            .CurrentY = .CurrentY + 500

            .TextAlign = CType(7, TextAlignSettings)


            ' chkPrintODRate picks the eight-column layout with the scrap column, as it does for
            ' each row's scrap value and the footer.
            If Me.chkPrintODRate.Checked = True Then
                ' Format strings give each column an alignment mark (^ centre, < left, > right)
                ' and a width in twips. The scrap layout has eight columns and the plain one
                ' seven. Header and row strings must carry the same count of cells.
                lspFmt = "^800#<2400#^1800#>800#>800#>1200#>1000#>1100;"
                lsHeader = "排名#"
                lsHeader = lsHeader + "       " + _T("品名") + "#"
                lsHeader = lsHeader + _T("類別") + "#"
                lsHeader = lsHeader + _T("數量") + "   #"
                lsHeader = lsHeader + _T("單價") + "   #"
                lsHeader = lsHeader + _T("金額") + "   #"
                lsHeader = lsHeader + _T("比率") + "(%)#"
                lsHeader = lsHeader + _T("報廢率") + "(%);"
            Else
                lspFmt = "^800#<2400#^2000#>1000#>800#>1200#>1000;"

                lsHeader = _T("排名") + "#"
                lsHeader = lsHeader + "       " + _T("品名") + "#"
                lsHeader = lsHeader + _T("類別") + "#"
                lsHeader = lsHeader + _T("數量") + "#"
                lsHeader = lsHeader + _T("單價") + "#"
                lsHeader = lsHeader + _T("金額") + "#"
                lsHeader = lsHeader + _T("比率") + "(%);"


            End If

            lspList = lsHeader

            .AddTable(lspFmt, "", lspList)
            lvForm.AddFGLine(lspList)

            Do While Not lvFitsRS.EOF
                ' lvCount starts empty and becomes 1 on the first row, giving the rank number
                ' printed in column one.
                lvCount = lvCount + 1
                lvODRate = ""

                lvPriceType = lvFitsRS.Item("PriceType") & ""
                lvItemName = lvFitsRS.Item("ItemName") & ""

                lvItemTypeName = ""
                ' The menu type comes from the TypeNo of this item's ORDERI lines in the range. If
                ' DISTINCT returns several, only the first is read, and its name is looked up in
                ' MenuType.
                lspSQL = "Select Distinct TypeNo "
                lspSQL = lspSQL + " from ORDERI "
                lspSQL = lspSQL + " Where OrderDate >= " + goFC.QuotDate(lspDateB)
                lspSQL = lspSQL + " And OrderDate <= " + goFC.QuotDate(lspDateE)
                lspSQL = lspSQL + " And ItemName = " + QuotStr(lvItemName)

                lvFitsRS1 = goFC.Execute(lspSQL)

                If Not lvFitsRS1.EOF Then
                    lvTargetTypeNo = lvFitsRS1.Item("TypeNo") & ""
                    lspSQL = "Select * From MenuType Where TypeNo = " & Val(lvTargetTypeNo)
                    lvFitsRS1 = goFC.Execute(lspSQL)
                    If Not lvFitsRS1.EOF Then
                        lvItemTypeName = lvFitsRS1.Item("TypeName") & ""
                    End If

                End If

                ' Without a type name no MenuItem lookup is made and the price cell stays blank.
                If lvItemTypeName = "" Then
                    lvODRate = ""
                Else

                    lspSQL = "Select * "
                    lspSQL = lspSQL + " from MenuItem "
                    lspSQL = lspSQL + " Where TypeNo = " & Val(lvTargetTypeNo)
                    lspSQL = lspSQL + "   And ItemName = " + QuotStr(lvItemName)
                    lvFitsRS1 = goFC.Execute(lspSQL)
                    If lvFitsRS1.EOF Then
                        lvODRate = ""
                    Else
                        ' The unit price cell holds MenuItem's Price1, Price2 or Price3, chosen by
                        ' the row's PriceType. Any other price type, or no MenuItem match, leaves
                        ' it blank.
                        Select Case lvPriceType
                            Case "1"
                                lvODRate = lvFitsRS1.Item("Price1") & ""
                            Case "2"
                                lvODRate = lvFitsRS1.Item("Price2") & ""
                            Case "3"
                                lvODRate = lvFitsRS1.Item("Price3") & ""
                            Case Else
                                lvODRate = ""
                        End Select

                    End If

                End If

                lvTQty = Val(lvFitsRS.Item("SumQty") & "")

                lvTAmt = Val(lvFitsRS.Item("SumAmt") & "")
                lvSumAmt = lvSumAmt + lvTAmt
                ' Share of total amount, rounded to one decimal: 250 out of a total of 2000 gives
                ' 250*100/2000 = 12.5.
                lvPercent = lvTAmt * 100 / lvTotalOrderAmt
                lvPercent = Math.Round(lvPercent, 1)
                ' lvTCount and lvSumAmt add up only printed rows, because the loop exits right
                ' after the row that reaches the rank count.
                lvTCount = lvTCount + lvTQty

                lspList = ""
                lspList = lspList & lvCount & "#"
                lspList = lspList + CStr(lvItemName) + "#"
                lspList = lspList + lvItemTypeName + "#"
                lspList = lspList + CStr(lvTQty) + "#"
                lspList = lspList & lvODRate & "#"
                lspList = lspList + Format(lvTAmt, gAmtFmt) + "#"
                If Me.chkPrintODRate.Checked = True Then
                    ' Produced quantity is BBQty + Qty + INQty and scrapped quantity is ODQty,
                    ' both summed over ProdRpt rows for this item in the range.
                    lspSQL = "Select sum(BBQty + Qty + INQty ) as TQty , Sum(ODQty) as TODQty from ProdRpt "
                    lspSQL = lspSQL + " Where ProdDate >= " + goFC.QuotDate(lspDateB)
                    lspSQL = lspSQL + " And ProdDate <= " + goFC.QuotDate(lspDateE)
                    lspSQL = lspSQL + " And ItemName = " + QuotStr(lvItemName)

                    lvFitsRSWork = goFC.Execute(lspSQL)
                    If lvFitsRSWork.EOF Then
                        lvODQty_FITS = 0
                        lvTOQty_FITS = 0
                    Else

                        lvTOQty_FITS = Val(lvFitsRSWork.Item("TQty") & "")
                        lvODQty_FITS = Val(lvFitsRSWork.Item("TODQty") & "")
                    End If

                    If lvTOQty_FITS = 0 Then
                        lvODQtyDiffCK = 0
                    Else
                        ' Scrap percentage rounded half up to two decimals. With 3 scrapped of 120
                        ' produced: 3*10000/120 = 250, plus 0.5 is 250.5, Int gives 250, divided
                        ' by 100 is 2.5.
                        lvODQtyDiffCK = Int((lvODQty_FITS * 10000 / lvTOQty_FITS) + 0.5) / 100
                    End If


                    ' Cell order must follow the header: share, then scrap, each with a % sign.
                    ' Without scrap, the share cell closes the row with ;.
                    lspList = lspList & lvPercent & "%#"
                    lspList = lspList & lvODQtyDiffCK & "%;"
                    ' Running scrap and production sums feed the footer's overall scrap rate.
                    lvTODRate = lvTODRate + lvODQty_FITS
                    lvTOQty = lvTOQty + lvTOQty_FITS
                Else
                    lspList = lspList & lvPercent & "%;"
                End If

                .AddTable(lspFmt, lsHeader, lspList, "", "", True)
                lvForm.AddFGLine(lspList)
                ' The loop stops once the rank count is reached. A rank count of zero or less
                ' never matches, so in that case every row prints.
                If lvCount = lvRankCnt Then
                    Exit Do
                End If

                lvFitsRS.MoveNext()
            Loop

            ' The footer merges the rank-to-amount area into one wide cell, so its share and scrap
            ' cells line up with the columns above.
            If Me.chkPrintODRate.Checked = True Then
                lspFmt = "^800#>7000#>1000#>1100;"
            Else
                lspFmt = "^800#>7400#>1000;"
            End If

            ' Footer share is the printed rows' amount against the same base; 1800 printed out of
            ' 2000 gives 90.
            If lvTotalOrderAmt > 0 Then
                lvPercent = lvSumAmt * 100 / lvTotalOrderAmt
            Else
                lvPercent = 0
            End If

            If Me.chkPrintODRate.Checked = True Then
                If lvTOQty = 0 Then
                    lvODQtyDiffCK = 0
                Else
                    ' The overall scrap rate is weighted by production quantity rather than
                    ' averaging the per-row rates.
                    lvODQtyDiffCK = Int((lvTODRate * 10000 / lvTOQty) + 0.5) / 100
                End If
            End If

            lvPercent = Math.Round(lvPercent, 1)

            If Me.chkPrintODRate.Checked = True Then
                lspList = "#" + _T("總數量") + ": " & lvTCount & ",  " & _T("總金額") & ": " & Format(lvSumAmt, gAmtFmt) & "#" & lvPercent & "%#" & lvODQtyDiffCK & "%;"
            Else
                lspList = "#" + _T("總數量") + ": " & lvTCount & ",  " & _T("總金額") & ": " & Format(lvSumAmt, gAmtFmt) & "#" & lvPercent & "%;"
            End If

            .AddTable(lspFmt, "", lspList)
            lvForm.AddFGLine(lspList)

            .EndDoc()

        End With
        ' The preview opens modally after EndDoc, so the document is complete before it is shown.
        lvForm.ShowDialog()


EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("cmdPrint_Click")
        GoTo EXIT_SUB
        Resume Next

    End Sub


    ''' <summary>
    ''' Public entry point that builds the amount-ranked report for the given range into a blank VSP
    ''' form reset with psHTMLTmpFile, without showing it. Unlike the buttons, it applies no
    ''' check-box or KP type filter beyond Price &gt;= 0. It groups by item name only and prints
    ''' every returned row.
    ''' </summary>
    Public Sub GenRPTHTML(ByVal psDateB As String, ByVal psDateE As String, ByVal psHTMLTmpFile As String)
        On Error GoTo ERR_HANDLE

        Dim lvForm As New frmVSPBlank
        Dim lvFitsRS As FitsRS

        Dim lspSQL As String
        Dim lspDateB As String
        Dim lspDateE As String
        Dim lspList As String
        Dim lspFmt As String
        Dim lspMsg As String
        Dim lvCount As String

        Dim lvOrderTotal As Decimal
        Dim lvQtyTotal As Decimal
        Dim lvFmt01 As String
        Dim lvFmt02 As String
        Dim lvHeader As String
        Dim lvSampleFile As String
        Dim lvDestFile As String

        Dim lspPrinter As String
        Dim lvFitsGrid As FitsGrid
        Dim lspKPList As String
        Dim lvHTMLList As String

        Dim lvItemName As String
        Dim lvPriceType As String
        Dim lvItemPrice As String
        Dim lvTypeNo As String
        Dim lvTypeName As String
        Dim lvSQty As Decimal
        Dim lvSAmt As Decimal
        Dim lvQty As Decimal
        Dim lvAmt As Decimal
        Dim lvTAmt As Decimal
        Dim lvTQty As Decimal
        Dim lvRankCnt As Integer

        ' The printer name comes from the AP7 KP setting, falling back to the BK3 one when empty.
        ' A missing printer is only logged, and the form keeps its current device.
        lspPrinter = GetSetting("AP7", "KP", "CPrinter")
        If lspPrinter = "" Then
            lspPrinter = GetSetting("BK3", "KP", "CPrinter")
        End If


        If lvForm.IsPrinterInstalled(lspPrinter) = False Then
            lspMsg = _T("GenRPTHTML 帳單印表機未安裝") + ":" + lspPrinter
            WriteLog(lspMsg)
        Else
            lvForm.vsp.Device = lspPrinter
        End If


        lvForm.ResetPage(10, psHTMLTmpFile)
        lvForm.vsp.TableSep = "#;"
        lvForm.vsp.MarginLeft = 700

        lvTAmt = 0
        lvTQty = 0

        lspDateB = psDateB
        lspDateE = psDateE

        lvForm.fvHeader = _T("銷售排行表") + FormatFS(lspDateB, "yyyyMMdd") + "_" + FormatFS(lspDateE, "yyyyMMdd")


        vSQL = "select ItemName, "
        vSQL = vSQL + " Sum(Qty) AS SumQty, Sum(Amt) AS SumAmt"
        vSQL = vSQL + " from ORDERI  "
        vSQL = vSQL + " Where OrderDate >= " + goFC.QuotDate(lspDateB)
        vSQL = vSQL + " And OrderDate <= " + goFC.QuotDate(lspDateE)
        vSQL = vSQL + " And OrderI.Price >= 0 "
        vSQL = vSQL + " GROUP BY ItemName "
        vSQL = vSQL + " Order BY Sum(Amt) DESC, Sum(Qty) DESC"
        lvFitsRS = goFC.Execute(vSQL)

        ' An empty result is only logged together with its SQL; the heading and a zero total are
        ' still produced.
        If lvFitsRS.EOF Then
            lspMsg = _T("找不到符合日期資料")
            WriteLog(lspMsg & ":" & vSQL)
        End If

        With lvForm.vsp

            .StartDoc()

            .TextAlign = CType(0, TextAlignSettings)
            .FontSize = 12
            .Paragraph = "   " & _T("銷售排行表")
            lvForm.AddFGLine("   " & _T("銷售排行表"))

            .TextAlign = CType(6, TextAlignSettings)
            .CurrentY = .CurrentY + 100
            .FontSize = 10
            .Paragraph = _T("店別") & ":" + gStoreID
            lvForm.AddFGLine(_T("店別") & ":" + gStoreID)

            .FontSize = 10
            .Paragraph = _T("期間") + " : " + lspDateB + "-" + lspDateE
            lvForm.AddFGLine(_T("期間") & " :" + lspDateB + "-" + lspDateE)

            .MarginLeft = 720
            .Paragraph = _T("排行方式") + " : " + _T("依金額排名")
            lvForm.AddFGLine(_T("排行方式") + " : " + _T("依金額排名"))

            .Paragraph = _T("排行數") + " : " + CStr(lvRankCnt)
            lvForm.AddFGLine(_T("排行數") & " : " & lvRankCnt)

            lvForm.AddFGLine("")

            .CurrentY = .CurrentY + 300

            .FontSize = 12
            .FontBold = False
            .LineSpacing = 135
            .SpaceBefore = 70
            ' Four columns: rank, dish name, quantity and amount, with widths in twips.
            lspFmt = "^650#<1500#700#>950;"
            lspList = _T("排名#菜式名稱#數量#金額") + " ;"
            lvHTMLList = lspList
            .AddTable(lspFmt, "", lvHTMLList)
            lvForm.AddFGLine(lvHTMLList)

            lspFmt = "^650#<1500#>700#>950;"
            Do While Not lvFitsRS.EOF
                lvCount = lvCount + 1
                lvItemName = lvFitsRS.Item("ItemName") & ""

                lvQty = Val(lvFitsRS.Item("SumQty") & "")
                lvAmt = Val(lvFitsRS.Item("SumAmt") & "")

                ' Totals cover every returned row, since this loop has no rank limit.
                lvTAmt = lvTAmt + lvAmt
                lvTQty = lvTQty + lvQty
                lvHTMLList = ""
                lvHTMLList = lvHTMLList + lvCount & "#"
                lvHTMLList = lvHTMLList + lvItemName & "#"
                lvHTMLList = lvHTMLList + CStr(lvQty) & "#"
                lvHTMLList = lvHTMLList + FormatFS(lvAmt, gAmtFmt) & ";"

                .AddTable(lspFmt, lspList, lvHTMLList, "", "", True)

                lvForm.AddFGLine(lvHTMLList)
                lvFitsRS.MoveNext()
            Loop
            ' The footer is one right-aligned cell of 3700 twips, close to the 3800-twip width of
            ' the four columns above.
            lspFmt = ">3700;"
            lvHTMLList = "" & _T("總數") + " : " + CStr(lvTQty) & ", " & _T("總金額") & " : " + FormatFS(lvTAmt, gAmtFmt) & ";"
            .AddTable(lspFmt, "", lvHTMLList)

            lvForm.AddFGLine(lvHTMLList)

            .FontSize = 11
            .CurrentY = .CurrentY + 300
            .Paragraph = "<" + _T("列印日期") & " : " & _
                            FormatFS(CStr(Now()), bmBase.gCalendar) + ">"

            lvForm.AddFGLine("")

            lvForm.AddFGLine("<" + _T("列印日期") & " : " & FormatFS(CStr(Now()), bmBase.gCalendar) + ">")

            .EndDoc()
        End With


' The form is closed here on both the normal and the error path, because ERR_HANDLE also ends at
' EXIT_SUB.
EXIT_SUB:
        On Error Resume Next
        lvForm.Close()
        Exit Sub
ERR_HANDLE:
        ErrorProc("GenRPTHTML")
        GoTo EXIT_SUB
        Resume Next

    End Sub


    ''' <summary>
    ''' Prints a narrow slip version of the ranking on the configured printer. Each row has rank,
    ''' dish name and one value column chosen by optRankQty; the footer carries both quantity and
    ''' amount totals.
    ''' </summary>
    Private Sub cmdPrintS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintS.Click
        On Error GoTo ERR_HANDLE

        Dim lvForm As frmVSPBlank
        Dim lvFitsRS As FitsRS

        Dim lspSQL As String = ""
        Dim lspItemSQL As String = ""
        Dim lspMsg As String = ""
        Dim lspPrinter As Object
        Dim lspPrtError As String
        Dim lspFmt As String

        Dim lspDateB As String
        Dim lspDateE As String
        Dim lspList As String
        Dim lvCount As String
        Dim lvQtyTotal As Decimal
        Dim lvAmtTotal As Decimal
        Dim lvFmt01 As String
        Dim lvList As String

        Dim lvRankCnt As Integer
        Dim lvAmt As Decimal
        Dim lvQty As Decimal
        Dim lvItemName As String
        Dim lspKPType As String
        Dim lspPass As String


        If Me.chkSelectKPType.Checked = True Then
            vSQL = "Select Code, Dscp From xxCode Where CodeType = 'KPTYPE' "
            vSQL = vSQL + "Order By Code"

            If frmCombo.PickItem(vSQL, lspKPType, "", "", "") = False Then
                Exit Sub
            End If
        End If

        lvForm = New frmVSPBlank

        lspPrinter = GetSetting("AP7", "KP", "CPrinter")

        ' When the printer is not installed, the user is told, and the form keeps its current
        ' device with two columns.
        If lvForm.IsPrinterInstalled(lspPrinter) = False Then
            lspMsg = _T("帳單印表機未安裝") + ":" & lspPrinter
            frmMsg.ShowMsg(lspMsg, "", False)
            lvForm.vsp.Columns = 2
        Else
            lvForm.vsp.Device = lspPrinter
        End If

        lvForm.ResetPage(10, "")
        With lvForm
            .vsp.TableSep = "#;"
            .vsp.MarginLeft = 700

            lvAmtTotal = 0
            lvQtyTotal = 0

            lspDateB = Me.txtDateB.Text
            lspDateE = Me.txtDateE.Text

            .fvHeader = _T("銷售排行表") + FormatFS(lspDateB, "yyyyMMdd") + "_" + FormatFS(lspDateE, "yyyyMMdd")

            ' The rank count is saved back to AP7/AP303 RankCount, just as cmdPrint_Click does.
            lvRankCnt = Val(Me.txtRankCount.Text)

            SaveSetting("AP7", "AP303", "RankCount", CStr(lvRankCnt))
            ' Same filters as cmdPrint_Click, but grouped by item name only, so all price types of
            ' an item merge into one row.
            vSQL = "select ItemName, "
            vSQL = vSQL + " Sum(Qty) AS SumQty, Sum(Amt) AS SumAmt"
            vSQL = vSQL + " from ORDERI  "
            vSQL = vSQL + " Where OrderDate >= " + goFC.QuotDate(lspDateB)
            vSQL = vSQL + " And OrderDate <= " + goFC.QuotDate(lspDateE)

            If Me.chk1.Checked = True Then
                vSQL = vSQL + " And OrderI.Amt <> 0 "
            Else
                vSQL = vSQL + " And OrderI.Price >= 0 "
            End If

            If Me.chkNoS2.Checked = True Then
                vSQL = vSQL + " And OrderI.ItemType <> 'S2' "
            End If

            If Me.chkSelectKPType.Checked = True Then
                vSQL = vSQL + " And OrderI.refkptype = " + QuotStr(lspKPType)
            Else
                vSQL = vSQL + " And OrderI.refkptype <> 'NI' "
            End If


            vSQL = vSQL + " GROUP BY ItemName"
            If goFC.Dscp = DBType.Access Then
                vSQL = vSQL + " Having Sum(Qty) > 0 "
            End If
            If optRankQty.Checked = True Then
                vSQL = vSQL + " Order BY Sum(Qty) DESC, Sum(Amt) DESC "
            Else
                vSQL = vSQL + " Order BY Sum(Amt) DESC, Sum(Qty) DESC"
            End If
            lvFitsRS = goFC.Execute(vSQL)

            If lvFitsRS.EOF Then
                lspMsg = _T("找不到符合日期資料")
                frmMsg.ShowMsg(lspMsg, "", False)
            End If


            With lvForm.vsp

                .StartDoc()

                .TextAlign = CType(0, TextAlignSettings)
                .FontSize = 12
                .Paragraph = "   " & _T("銷售排行表")
                lvForm.AddFGLine("   " & _T("銷售排行表"))

                .TextAlign = CType(6, TextAlignSettings)
                .CurrentY = .CurrentY + 100
                .FontSize = 10
                .Paragraph = _T("店別") & ":" + gStoreID
                lvForm.AddFGLine(_T("店別") & ":" + gStoreID)

                .FontSize = 10
                .Paragraph = _T("期間") + " : " + lspDateB + "-" + lspDateE
                lvForm.AddFGLine(_T("期間") & " :" + lspDateB + "-" + lspDateE)

                .MarginLeft = 720
                If optRankQty.Checked = True Then
                    .Paragraph = _T("排行方式") + " : " + _T("依數量排名")
                    lvForm.AddFGLine(_T("排行方式") + " : " + _T("依數量排名"))
                Else
                    .Paragraph = _T("排行方式") + " : " + _T("依金額排名")
                    lvForm.AddFGLine(_T("排行方式") + " : " + _T("依金額排名"))
                End If

                .Paragraph = _T("排行數") + " : " + CStr(lvRankCnt)
                lvForm.AddFGLine(_T("排行數") & " : " & lvRankCnt)

                lvForm.AddFGLine("")

                .CurrentY = .CurrentY + 300

                .FontSize = 12
                .FontBold = False
                .LineSpacing = 135
                .SpaceBefore = 70
                .TextAlign = CType(7, TextAlignSettings)

                ' Column widths differ by mode so each layout adds up to 3650 or 3700 twips, which
                ' the footer width below matches.
                If optRankQty.Checked = True Then
                    lspFmt = "^650#<2300#>700;"
                    lspList = _T("排名#菜式名稱#數量") + " ;"
                    lvList = lspList
                    .AddTable(lspFmt, "", lvList)
                    lvForm.AddFGLine(lvList)

                    lspFmt = "^650#<2300#>700;"
                Else
                    lspFmt = "^650#<2000#>1050;"
                    lspList = _T("排名#菜式名稱#金額") + " ;"
                    lvList = lspList
                    .AddTable(lspFmt, "", lvList)
                    lvForm.AddFGLine(lvList)

                    lspFmt = "^650#<2000#>1050;"
                End If


                Do While Not lvFitsRS.EOF
                    lvCount = lvCount + 1
                    lvItemName = lvFitsRS.Item("ItemName") & ""

                    lvQty = Val(lvFitsRS.Item("SumQty") & "")
                    lvAmt = Val(lvFitsRS.Item("SumAmt") & "")
                    ' Both quantity and amount totals are collected for every printed row,
                    ' whichever value column is shown.
                    lvAmtTotal = lvAmtTotal + lvAmt
                    lvQtyTotal = lvQtyTotal + lvQty
                    lvList = ""
                    lvList = lvList + CStr(lvCount) + "#"
                    lvList = lvList + lvItemName + "#"
                    If optRankQty.Checked = True Then
                        lvList = lvList + CStr(lvQty) + ";"
                    Else
                        lvList = lvList + FormatFS(lvAmt, gAmtFmt) + ";"
                    End If

                    .AddTable(lspFmt, lspList, lvList, "", "", True)
                    lvForm.AddFGLine(lvList)
                    ' Same stop rule as the detailed report: a rank count of zero or less never
                    ' matches, so every row prints.
                    If lvCount = lvRankCnt Then
                        Exit Do
                    End If

                    lvFitsRS.MoveNext()
                Loop
                If optRankQty.Checked = True Then
                    lspFmt = ">3650;"
                Else
                    lspFmt = ">3700;"
                End If
                lvList = "" + _T("總數") + " : " + CStr(lvQtyTotal) + ", " + _T("總金額") + " : " + FormatFS(lvAmtTotal, gAmtFmt) + ";"
                .AddTable(lspFmt, "", lvList)

                lvForm.AddFGLine(lvList)

                .FontSize = 11
                .CurrentY = .CurrentY + 300
                .Paragraph = "<" + _T("列印日期") & " : " & _
                                FormatFS(CStr(Now()), bmBase.gCalendar) + ">"

                lvForm.AddFGLine("")

                lvForm.AddFGLine("<" + _T("列印日期") & " : " & FormatFS(CStr(Now()), bmBase.gCalendar) + ">")

                .EndDoc()
            End With
            lvForm.ShowDialog()
        End With

EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("cmdPrintS_Click")
        GoTo EXIT_SUB
        Resume Next


    End Sub

    ''' <summary>
    ''' Compares the chosen period with the whole previous calendar month. Each period's items are
    ''' split into bands by cumulative share of amount, and the three bands print as side-by-side
    ''' tables.
    ''' </summary>
    Private Sub cmd2M_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd2M.Click
        On Error GoTo ERR_HANDLE

        Dim lvForm As New frmPrint
        Dim lvFitsRS As FitsRS
        Dim lspList As Object


        Dim lvDateB As Object
        Dim lvDateE As Object
        Dim lvDateBLast As Object
        Dim lvDateELast As Object
        Dim lvFmtH As Object
        Dim lvFmtD As Object
        Dim lspMsg As String = ""

        Dim lvDate As Integer
        Dim lvMonth As String = ""

        lvForm.fvHeader = _T("月排行比較分析")
        lvForm.fvProgID = "BK0303"

        ' Both date fields must be filled; otherwise the user is told and nothing is queried.
        If Trim(txtDateB.Text) = "" Or Trim(txtDateE.Text) = "" Then
            lspMsg = _T("請輸入統計日期")
            frmMsg.ShowMsg(lspMsg, "", False)


            Exit Sub
        End If

        lvDateB = CVDate(txtDateB.Text)
        lvDateE = CVDate(txtDateE.Text)

        ' The comparison period is the full calendar month before the begin date's month, taken
        ' from the first seven characters of the begin date. A begin date in month 03 gives day 01
        ' of month 02 through the day before day 01 of month 03, whatever end date was entered.
        lvMonth = LeftFS(txtDateB.Text, 7) + "/01"
        lvDateBLast = DateAdd("M", -1, CVDate(lvMonth))

        lvDateELast = DateAdd("d", -1, CVDate(lvMonth))
        lvDateBLast = Format(lvDateBLast, bmBase.gCalendar)
        lvDateELast = Format(lvDateELast, bmBase.gCalendar)

        ' The grids are cut back to their fixed rows before filling. The current period must be
        ' queried first so the LAST call writes onto the same rows.
        Me.fg2M.Rows = Me.fg2M.FixedRows
        Me.fg3M.Rows = Me.fg2M.FixedRows
        Me.fg4M.Rows = Me.fg2M.FixedRows

        Call QueryData_2M(lvDateB, lvDateE, "")
        Call QueryData_2M(lvDateBLast, lvDateELast, "LAST")

        lvForm.ResetPage(12)

        Dim lvRow As Integer
        Dim lvCol As Integer

        With lvForm.vsp

            .TableSep = "#;"

            .StartDoc()


            lvForm.AddFGLine(lvForm.fvHeader)
            lvForm.AddFGLine("")

            .CurrentY = .CurrentY + 200
            .TextAlign = CType(0, TextAlignSettings)
            .Paragraph = _T("本期期間") + " : " & lvDateB & _T("至") & lvDateE
            lvForm.AddFGLine(_T("統計期間") + " : " & lvDateB & _T("至") & lvDateE)

            .Paragraph = _T("期期間") + " : " & lvDateBLast & _T("至") & lvDateELast
            lvForm.AddFGLine(_T("比較期間") + " : " & lvDateBLast & _T("至") & lvDateELast)


            .Paragraph = _T("排行方式") + " : " + _T("依金額排名")
            lvForm.AddFGLine(_T("排行方式") + " : " + _T("依金額排名"))


            .CurrentY = .CurrentY + 500
            .TextAlign = CType(7, TextAlignSettings)

            ' Nine columns: four for the current period, a 200-twip spacer, and four for the
            ' previous period, matching grid columns 0-3, 4 and 5-8.
            lvFmtH = "<2400#>1000#>900#>900#" & _
                    "^200#" & _
                    "<2400#>1000#>900#>900;"

            lvFmtD = _T("  本期排行") + "(30%)#" + _T("金額   ") + "#" + _T("比率") + "(%)#" + _T("累計") + "(%)##" + _T("   上期排行") + "(30%)#" + _T("金額   ") + "#" + _T("比率") + "(%)#" + _T("累計") + "(%);"

            lspList = lvFmtD

            .AddTable(CStr(lvFmtH), "", CStr(lspList), "", "", True)
            lvForm.AddFGLine(lspList)

            ' Each grid row becomes one table row by joining its cells with #. Mid drops the
            ' leading # and ; closes the row, so cells A, B, C give A#B#C;.
            For lvRow = 1 To (Me.fg2M.Rows - 1)
                lspList = ""
                For lvCol = 0 To (Me.fg2M.Cols - 1)
                    lspList = lspList & "#" & Me.fg2M.Item(lvRow, lvCol)
                Next
                lspList = Mid(lspList, 2) + ";"
                .AddTable(CStr(lvFmtH), CStr(lvFmtD), CStr(lspList), "", "", True)

                lvForm.AddFGLine(lspList)
            Next

            .CurrentY = .CurrentY + 300

            lspList = _T("  本期排行") + "(30%-70%)#" + _T("金額   ") + "#" + _T("比率") + "(%)#" + _T("累計") + "(%)##" + _T("   上期排行") + "(30%-70%)#" + _T("金額   ") + "#" + _T("比率") + "(%)#" + _T("累計") + "(%);"


            .AddTable(CStr(lvFmtH), "", CStr(lspList), "", "", True)
            lvForm.AddFGLine(lspList)

            For lvRow = 1 To (Me.fg3M.Rows - 1)
                lspList = ""
                For lvCol = 0 To (Me.fg3M.Cols - 1)
                    lspList = lspList & "#" & Me.fg3M.Item(lvRow, lvCol)
                Next
                lspList = Mid(lspList, 2) + ";"
                .AddTable(CStr(lvFmtH), CStr(lvFmtD), CStr(lspList), "", "", True)
                lvForm.AddFGLine(lspList)
            Next

            .CurrentY = .CurrentY + 300
            lspList = _T("  本期排行") + "(70%-100%)#" + _T("金額   ") + "#" + _T("比率") + "(%)#" + _T("累計") + "(%)##" + _T("   上期排行") + "(70%-100%)#" + _T("金額   ") + "#" + _T("比率") + "(%)#" + _T("累計") + "(%);"

            .AddTable(CStr(lvFmtH), "", CStr(lspList), "", "", True)

            lvForm.AddFGLine(lspList)

            For lvRow = 1 To (Me.fg4M.Rows - 1)
                lspList = ""
                For lvCol = 0 To (Me.fg4M.Cols - 1)
                    lspList = lspList & "#" & Me.fg4M.Item(lvRow, lvCol)
                Next
                lspList = Mid(lspList, 2) + ";"
                .AddTable(CStr(lvFmtH), CStr(lvFmtD), CStr(lspList), "", "", True)
                lvForm.AddFGLine(lspList)
            Next

            .EndDoc()
        End With

        lvForm.ShowDialog()


EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("cmd2M_Click")
        GoTo EXIT_SUB
        Resume Next

    End Sub

    ''' <summary>
    ''' Fills one side of fg2M, fg3M and fg4M for one period: columns 0 to 3 normally, or 5 to 8
    ''' when pvType is LAST in any letter case. Items arrive in amount order, and each gets its
    ''' share and the running cumulative share. Rows go to fg2M until the cumulative passes 30, then
    ''' to fg3M until it passes 70, then to fg4M.
    ''' </summary>
    Private Sub QueryData_2M(ByVal pvDateB As Object, ByVal pvDateE As Object, ByVal pvType As Object)
        On Error GoTo ERR_HANDLE

        Dim lvFitsRS As FitsRS

        Dim lvDateB As Object
        Dim lvDateE As Object
        Dim lvRow As Integer
        Dim lvItemName As String
        Dim lvRate As Decimal
        Dim lvAmt As Decimal
        Dim lvAmtTotalPre As Decimal
        Dim lvAmtTotal2 As Decimal

        Dim lvSorted As Integer
        Dim lvPercent As Decimal
        Dim lvDateFmt As String
        Dim lvItemNameDesc As String
        Dim lvTPercent As Decimal
        Dim ColItemNo1 As Integer
        Dim ColItemNo2 As Integer
        Dim ColItemNo3 As Integer
        Dim ColItemNo4 As Integer

        If UCase(pvType) = "LAST" Then
            ColItemNo1 = 5
            ColItemNo2 = 6
            ColItemNo3 = 7
            ColItemNo4 = 8
        Else

            ColItemNo1 = 0
            ColItemNo2 = 1
            ColItemNo3 = 2
            ColItemNo4 = 3
        End If

        ' Total amount of lines with a positive price. The same filter is used in the grouped
        ' query below, so the item shares add up to about 100.
        vSQL = "select Sum(Qty) AS SumQty, Sum(Amt) AS TotalOrderAmt"
        vSQL = vSQL + " from ORDERI "
        vSQL = vSQL + " Where OrderDate >= " & goFC.QuotDate(pvDateB)
        vSQL = vSQL + " And OrderDate <= " & goFC.QuotDate(pvDateE)

        vSQL = vSQL + " And OrderI.Price > 0 "

        lvFitsRS = goFC.Execute(vSQL)
        If Not lvFitsRS.EOF Then
            lvAmtTotal2 = ValFS(lvFitsRS.Item("TotalOrderAmt") & "")
        Else
            lvAmtTotal2 = 0
        End If

        ' The left join keeps items whose TypeNo has no MENUTYPE row. Grouping also by TypeNo
        ' means a name sold under two types ranks twice.
        vSQL = "select OrderI.TypeNo, TypeName, ItemName, "
        vSQL = vSQL + " Sum(Qty) AS SumQty, Sum(Amt) AS SumAmt"
        vSQL = vSQL + " from ORDERI Left Join MENUTYPE "
        vSQL = vSQL + " on OrderI.TypeNo = MENUTYPE.TypeNo"
        vSQL = vSQL + " Where OrderDate >= " & goFC.QuotDate(pvDateB)
        vSQL = vSQL + " And OrderDate <= " & goFC.QuotDate(pvDateE)

        vSQL = vSQL + " And OrderI.Price > 0 "

        vSQL = vSQL + " GROUP BY OrderI.TypeNo, TypeName, ItemName"

        vSQL = vSQL + " Order BY Sum(Amt) DESC, Sum(Qty) DESC"
        lvFitsRS = goFC.Execute(vSQL)

        ' With no rows, the grids are left untouched and no total line is added.
        If lvFitsRS.EOF Then
            Exit Sub
        End If
        ' Each grid's Tag holds the last row this call wrote. Clearing it restarts the row cursor,
        ' so the LAST call reuses the rows the current call added and appends rows only when it
        ' runs past them.
        Me.fg2M.Tag = "" '排列在前30%
        Me.fg3M.Tag = "" '排列在前70%
        Me.fg4M.Tag = "" '排列在前100%

        lvSorted = 0
        lvTPercent = 0
        lvAmtTotalPre = 0

        Do While Not lvFitsRS.EOF
            lvItemName = lvFitsRS.Item("ItemName") & ""
            lvAmt = ValFS(lvFitsRS.Item("SumAmt") & "")

            lvAmtTotalPre = lvAmtTotalPre + lvAmt

            If lvAmtTotal2 = 0 Then
                lvRate = 0
            Else

                ' Share rounded half up to two decimals: 1234 of 10000 gives 1234*10000/10000 =
                ' 1234, plus 0.5 and Int gives 1234, divided by 100 is 12.34.
                lvRate = Int(((lvAmt * 10000) / lvAmtTotal2) + 0.5) / 100

            End If
            ' The cumulative share is rounded again to two decimals at each step, so it stays at
            ' the same precision as the printed rates.
            lvTPercent = Int(((lvTPercent + lvRate) * 100) + 0.5) / 100

            Select Case lvSorted
                Case 0
                    lvRow = ValFS(CStr(Me.fg2M.Tag))
                    If lvRow >= (Me.fg2M.Rows - 1) Then
                        Me.fg2M.AddItem("")
                        lvRow = Me.fg2M.Rows - 1
                    Else
                        lvRow = lvRow + 1
                    End If
                    Me.fg2M.Tag = lvRow
                    Me.fg2M.Item(lvRow, ColItemNo1) = lvItemName
                    Me.fg2M.Item(lvRow, ColItemNo2) = FormatFS(lvAmt, gAmtFmt)
                    Me.fg2M.Item(lvRow, ColItemNo3) = FormatFS(lvRate, "#0.00") & "%"
                    Me.fg2M.Item(lvRow, ColItemNo4) = FormatFS(lvTPercent, "#0.00") & "%"
                Case 1

                    lvRow = ValFS(CStr(Me.fg3M.Tag))
                    If lvRow >= (Me.fg3M.Rows - 1) Then
                        Me.fg3M.AddItem("")
                        lvRow = Me.fg3M.Rows - 1
                    Else
                        lvRow = lvRow + 1
                    End If

                    Me.fg3M.Tag = lvRow

                    Me.fg3M.Item(lvRow, ColItemNo1) = lvItemName
                    Me.fg3M.Item(lvRow, ColItemNo2) = FormatFS(lvAmt, gAmtFmt)
                    Me.fg3M.Item(lvRow, ColItemNo3) = FormatFS(lvRate, "#0.00") & "%"
                    Me.fg3M.Item(lvRow, ColItemNo4) = FormatFS(lvTPercent, "#0.00") & "%"
                Case 2
                    lvRow = ValFS(CStr(Me.fg4M.Tag))
                    If lvRow >= (Me.fg4M.Rows - 1) Then
                        Me.fg4M.AddItem("")
                        lvRow = Me.fg4M.Rows - 1
                    Else
                        lvRow = lvRow + 1
                    End If

                    Me.fg4M.Tag = lvRow

                    Me.fg4M.Item(lvRow, ColItemNo1) = lvItemName
                    Me.fg4M.Item(lvRow, ColItemNo2) = FormatFS(lvAmt, gAmtFmt)
                    Me.fg4M.Item(lvRow, ColItemNo3) = FormatFS(lvRate, "#0.00") & "%"
                    Me.fg4M.Item(lvRow, ColItemNo4) = FormatFS(lvTPercent, "#0.00") & "%"

            End Select

            ' The band changes after the row is written, so the item that first lifts the
            ' cumulative over 30 or 70 stays in the earlier band. Shares of 20, 15 and 40 put the
            ' first two in fg2M (cumulative 35) and the third in fg3M (75). The row-count test
            ' keeps a band from being skipped while its grid holds no row beyond its fixed rows.
            If lvTPercent > 30 And Me.fg2M.Rows > Me.fg2M.FixedRows Then
                lvSorted = 1
            End If
            If lvTPercent > 70 And Me.fg3M.Rows > Me.fg3M.FixedRows Then
                lvSorted = 2
            End If


            lvFitsRS.MoveNext()
        Loop

        ' After the loop, a total line with the summed amount goes on the next fg4M row; its rate
        ' cells stay empty.
        lvRow = ValFS(CStr(Me.fg4M.Tag))
        If lvRow >= (Me.fg4M.Rows - 1) Then
            Me.fg4M.AddItem("")
            lvRow = Me.fg4M.Rows - 1
        Else
            lvRow = lvRow + 1
        End If

        Me.fg4M.Item(lvRow, ColItemNo1) = _T("合計")
        Me.fg4M.Item(lvRow, ColItemNo2) = FormatFS(lvAmtTotalPre, gAmtFmt)
EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("QueryData_2M")
        GoTo EXIT_SUB
        Resume Next

    End Sub
    ''' <summary>
    ''' A cancelled date picker leaves the field unchanged.
    ''' </summary>
    Private Sub txtDateB_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDateB.DoubleClick
        On Error GoTo ERR_HANDLE

        Dim lspMsg As String = ""
        Dim lspCode As String = ""

        If frmDate.PickDate("", "") = False Then
            Exit Sub
        End If

        txtDateB.Text = frmDate.DatePicked

EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("txtDateB_DoubleClick")
        GoTo EXIT_SUB
        Resume Next
    End Sub


    Private Sub txtDateE_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDateE.DoubleClick
        On Error GoTo ERR_HANDLE
        Dim lspMsg As String = ""
        Dim lspCode As String = ""

        If frmDate.PickDate("", "") = False Then
            Exit Sub
        End If

        txtDateE.Text = frmDate.DatePicked

EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("txtDateE_DoubleClick")
        GoTo EXIT_SUB
        Resume Next
    End Sub

    Private Sub imgNextB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imgNextB.Click
        On Error GoTo ERR_HANDLE
        Dim lspMsg As String = ""
        Dim lspCode As String = ""
        Dim lspDate As String
        Dim lspDateMonthB As String


        ' Moves the range to the next whole month. The begin date's first eight characters plus 01
        ' give day 1 of its month; adding one month gives the new begin date. One more month less
        ' a day gives the end date. A begin on day 17 of month 05 becomes day 01 to day 30 of
        ' month 06.
        lspDateMonthB = LeftFS(txtDateB.Text, 8) + "01"
        lspDate = DateAdd("m", 1, lspDateMonthB)

        txtDateB.Text = FormatFS(lspDate, gCalendar)

        lspDate = DateAdd("m", 1, lspDate)
        lspDate = DateAdd("d", -1, lspDate)
        txtDateE.Text = FormatFS(lspDate, gCalendar)

EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("imgNextB_Click")
        GoTo EXIT_SUB
        Resume Next

    End Sub

    Private Sub imgPrevB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imgPrevB.Click
        On Error GoTo ERR_HANDLE
        Dim lspMsg As String = ""
        Dim lspCode As String = ""
        Dim lspDate As Date
        Dim lspDateB As String

        Dim lspDateMonthB As String

        ' Same steps as imgNextB_Click, but one month back. The end date is still the last day of
        ' the new begin month, so month 05 gives day 01 to day 30 of month 04.
        lspDateMonthB = LeftFS(txtDateB.Text, 8) + "01"

        lspDate = DateAdd("m", -1, lspDateMonthB)

        txtDateB.Text = FormatFS(lspDate, gCalendar)

        lspDate = DateAdd("m", 1, lspDate)
        lspDate = DateAdd("d", -1, lspDate)
        txtDateE.Text = FormatFS(lspDate, gCalendar)

EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("imgPrevB_Click")
        GoTo EXIT_SUB
        Resume Next

    End Sub


End Class
