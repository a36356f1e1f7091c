Option Compare Text

Partial Public Class fmAP301

    ''' <summary>
    ''' Sets the captions, the report date (the business date), the report options from the param
    ''' table and the option checkboxes saved by SetChkSetting.
    ''' </summary>
    Private Sub initForm()
        On Error GoTo ERR_HANDLE

        ToolTip1.SetToolTip(Me.lblProgID, App.UpdateDate)
        initCaption(Me)
        Me.lblDate.Text = Format(Now(), gCalendar)
        Me.lblMode.Text = gUserID
        Me.lblMsg.Text = msVER_ID
        WriteLog(lblProgID.Text & ": " & msVER_ID)
        Me.Timer1.Interval = 1000
        Me.Timer1.Enabled = False

        txtDateB.Text = FormatFS(gOPDate, gCalendar)

        msDRCountS1 = ParamFlag("DRCountS1")
        msDRPrintTimeRpt = ParamFlag("DRPrintTimeRpt")
        msDRPrintTblType = ParamFlag("DRPrintTblType")
        msDRNoDoItemDetail = ParamFlag("DRNoDoItemDetail")
        msDRInvoiceSum = ParamFlag("DRInvoiceSum")
        msDRPrintFreeAmtSum = ParamFlag("DRPrintFreeAmtSum")
        msDRPrintCashCount = ParamFlag("DRPrintCashCount")
        msDRTaxIsSales = ParamFlag("DRTaxIsSales")
        mvShiftReportByPOSID = ParamFlag("ShiftReportByPOSID")
        mvShiftReportItemSum = ParamFlag("ShiftReportItemSum")
        mvDailyReportItemSum = ParamFlag("DailyReportItemSum")
        mvWithKPTypeK = ParamFlag("WithKPTypeK")
        mvBatchKey = ParamFlag("BatchKey")
        mvAR01Key = ParamFlag("AR01Key")
        mvAR01SendBuf = ""

        RestoreChkSetting(Me)

EXIT_SUB:
        On Error Resume Next
        Exit Sub
ERR_HANDLE:
        ErrorProc("initForm")
        GoTo EXIT_SUB
    End Sub

    ''' <summary>The value of a param, "" when it is not set.</summary>
    Private Function ParamFlag(ByVal psName As String) As String
        Dim lv As Object = ""
        If Not goFC.GetParamValue(psName, lv) Then Return ""
        Return UCase(lv & "")
    End Function

    ''' <summary>Checks each checkbox whose state SetChkSetting saved as "Y".</summary>
    Private Sub RestoreChkSetting(ByVal pCtl As Control)
        For Each c As Control In pCtl.Controls
            If TypeOf c Is CheckBox Then
                CType(c, CheckBox).Checked = (GetSetting("AP7", ChkSection(c), c.Name) = "Y")
            End If
            RestoreChkSetting(c)
        Next
    End Sub

    ''' <summary>The 8cm daily report: the date is checked as cmdPrint checks it.</summary>
    Private Sub cmdPrintS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintS.Click
        On Error GoTo ErrorHandler
        If IsDate(txtDateB.Text) = False Then
            frmMsg.ShowMsg(_T("請輸入正確日期", ""), "", False)
            Exit Sub
        End If
        PrintDailyRpt(txtDateB.Text, "Y", False)
ExitHandler:
        Exit Sub
ErrorHandler:
        ErrorProc("cmdPrintS_Click")
        Resume ExitHandler
    End Sub

    ''' <summary>Opens the log file, or shows its path in lblMsg when the file does not exist.</summary>
    Private Sub lblDate_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDate.DoubleClick
        OpenOrSay(gLOGFile)
    End Sub

    ''' <summary>Opens the error file, or shows its path in lblMsg when it does not exist.</summary>
    Private Sub lblMode_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMode.DoubleClick
        OpenOrSay(gERRFile)
    End Sub

    Private Sub OpenOrSay(ByVal psFile As String)
        If FileExists(psFile) Then
            OpenTxtFile(psFile)
        Else
            DisplblMsg(lblMsg, _T("沒找到檔案:") + psFile, 0)
        End If
    End Sub

    ''' <summary>Shows the program's build time as lblProgID's tooltip.</summary>
    Private Sub lblProgID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblProgID.Click
        ToolTip1.SetToolTip(Me.lblProgID, App.UpdateDate)
    End Sub

    ''' <summary>While the timer runs, lblMode shows the time.</summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        lblMode.Text = Format(Now, "HH:mm:ss")
    End Sub

    ''' <summary>End terminates the program at once, as fmAP303's does.</summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        End
    End Sub
End Class
