Imports System.Configuration

''' <summary>The start: reads the settings, opens the database and runs the form the first argument names.</summary>
Public Module bmMain
    Private Function Setting(ByVal psKey As String, Optional ByVal psDefault As String = "") As String
        Dim ls As String = ConfigurationManager.AppSettings(psKey)
        ' A key missing from appSettings gives the default, but a key that is there with an empty
        ' value gives "".
        Return IIf(ls Is Nothing, psDefault, ls)
    End Function

    ''' <summary>Sets the globals from App.config and opens goFC; False when the database can't be opened.</summary>
    Public Function InitGlobals() As Boolean
        ' The log and error files sit beside the executable and take its name, e.g. a file named
        ' Prog writes Prog.log and Prog.err.
        gLOGFile = IO.Path.Combine(App.Path, App.EXEName & ".log")
        gERRFile = IO.Path.Combine(App.Path, App.EXEName & ".err")
        gCntStr = Setting("ConnectionString")
        gStoreID = Setting("StoreID")
        gPOSID = Setting("POSID")
        gUserID = Setting("UserID")
        gCustName = Setting("CustName")
        gOPDate = Setting("OPDate")
        ' With no OPDate set, today's date in gCalendar's format becomes the operating date.
        If gOPDate = "" Then gOPDate = FormatFS(Today, gCalendar)
        gvCustApp = Setting("CustApp")
        gvProdAPP = Setting("ProdAPP")
        gvInputCardType = Setting("InputCardType")
        gvDeductAmtCap = Setting("DeductAmtCap")
        gsInputCustCount = Setting("InputCustCount")
        LLID = Setting("LLID")

        ' The log and error paths are set before this, so a failed open can be logged by
        ' FitsConnection.
        goFC = New FitsConnection(gCntStr)
        If goFC.IsOpen Then
            WriteLog("DB connect OK:" & gCntStr)
        Else
            WriteLog("DB連線錯誤::" & gCntStr)
        End If
        Return goFC.IsOpen
    End Function

    Public Sub Main(ByVal psArgs() As String)
        Application.EnableVisualStyles()
        If Not InitGlobals() Then
            frmMsg.ShowMsg(_T("資料庫連線錯誤") & ":" & gCntStr, "", False)
            Exit Sub
        End If
        ' The first argument picks the form, in any case because of UCase; with no argument AP301
        ' runs.
        Dim lsProg As String = If(psArgs.Length > 0, UCase(psArgs(0) & ""), "AP301")
        Select Case lsProg
            Case "AP303"
                Application.Run(New fmAP303)
            Case "AP301"
                Application.Run(New fmAP301)
            Case Else
                ' An unknown name is only logged, and Main returns without showing any form.
                WriteLog("unknown program: " & lsProg)
        End Select
    End Sub
End Module
