' Sends the sales totals for the operating month and the month before it to a remote host over
' TCP, and handles the print button. SendAR01 sums M_CHECK order amounts over calendar-month
' ranges built from the operating date and appends them to the form-level mvAR01SendBuf. It then
' opens one connection and exchanges two requests on it, a key request and then a mail request
' carrying that buffer. cmdPrint_Click validates the entered date before choosing a report
' routine. Option Compare Text makes the string comparisons here case-insensitive.
Option Compare Text

Imports ADODB
Imports System.Net.Sockets

Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True once the mail request gets any reply, even a non-"00" status. Connection or
    ''' send failures, and any non-"00" status on the key request, leave it False. Whatever
    ''' mvAR01SendBuf already holds is sent ahead of the totals appended here.
    ''' </summary>
    Public Function SendAR01(ByVal pvOPDate As String) As Boolean
        '******************************************************************************
        'SendAR01営業情報傳輸(距離上次∼與本月之營業額傳到總部發往各店公告)
        '******************************************************************************
        On Error GoTo ErrorHandler
        Dim rsTmp As FitsRS
        Dim tmpHostIP, tmpPort, tmpGB2312 As String
        Dim tmpConnMsg As String
        Dim tmpRevStr As String = ""
        Dim tmpBuf As String
        Dim tcpClient As TcpClient
        Dim networkStream As NetworkStream
        Dim tmp0$
        Dim stMonth As Object, edMonth As Object, tmpMonth As Object, tmpYear As Object

        '
        tmpBuf = "POS:" & gPOSID & ", AR01Key=" & mvAR01Key
        WriteAPLog(App.EXEName, _T("營業回報", ""), tmpBuf, Nothing)

        '--Get begin month
        tmpMonth = Month(pvOPDate)
        tmpYear = Year(pvOPDate)
        stMonth = tmpYear & "/" & FormatFS(tmpMonth, "00") & "/01"
        '--Get end month
        If tmpMonth = 12 Then
            tmpYear = tmpYear + 1
            tmpMonth = 1
        Else
            tmpMonth = tmpMonth + 1
        End If
        edMonth = tmpYear & "/" & FormatFS(tmpMonth, "00") & "/01"
        '2014/08/06 ADD-S
        vSQL = "select sum(OrderAmt) as sales "
        vSQL = vSQL & " From M_CHECK"
        vSQL = vSQL & " where opdate >= " & goFC.QuotDate(stMonth)
        vSQL = vSQL & "   and opdate < " & goFC.QuotDate(edMonth)
        rsTmp = goFC.Execute(vSQL, 0)
        ' Appending "" stops a Null sum, from a month with no checks, from raising an error.
        If Not rsTmp.EOF Then
            tmp0 = ValFS(rsTmp("sales") & "")
            tmpBuf = _T("本月累計: ", "") & FormatFS(tmp0, "#,##0")
            ' The current-month total goes on a new line. The previous-month total below is added
            ' to the same line after two spaces.
            mvAR01SendBuf = mvAR01SendBuf & vbCrLf & tmpBuf
        End If
        '2014/08/06 ADD-E

        '--Get end of last month
        tmpMonth = Month(pvOPDate)
        tmpYear = Year(pvOPDate)
        edMonth = tmpYear & "/" & FormatFS(tmpMonth, "00") & "/01"
        '--Get begin of last month
        If tmpMonth = 1 Then
            tmpYear = tmpYear - 1
            tmpMonth = 12
        Else
            tmpMonth = tmpMonth - 1
        End If
        stMonth = tmpYear & "/" & FormatFS(tmpMonth, "00") & "/01"
        '2014/08/06 ADD-S
        vSQL = "select sum(OrderAmt) as sales "
        vSQL = vSQL & " From M_CHECK"
        vSQL = vSQL & " where opdate >= " & goFC.QuotDate(stMonth)
        vSQL = vSQL & "   and opdate < " & goFC.QuotDate(edMonth)
        rsTmp = goFC.Execute(vSQL, 0)
        If Not rsTmp.EOF Then
            tmp0 = ValFS(rsTmp("sales") & "")
            tmpBuf = _T("上月累計: ", "") & FormatFS(tmp0, "#,##0")
            mvAR01SendBuf = mvAR01SendBuf & "  " & tmpBuf
        End If
        '2014/08/06 ADD-E

        '2013/05/31 ADD-S
        '=============================================================
        tmpHostIP = "" : tmpPort = ""
        ' If the parameter lookup fails or returns an empty value, the built-in host and port are
        ' used.
        If goFC.GetParamValue("AR01HostIP", tmpHostIP) = False Then tmpHostIP = ""
        If tmpHostIP = "" Then tmpHostIP = "203.0.113.10"
        If goFC.GetParamValue("AR01Port", tmpPort) = False Then tmpPort = ""
        If tmpPort = "" Then tmpPort = "3600"
        tcpClient = New TcpClient
        tmpConnMsg = ""
        If SockConnect(tcpClient, tmpHostIP, tmpPort, tmpConnMsg, 5) = False Then
            tmpBuf = _T("連線錯誤", "") & ":" & tmpConnMsg
            frmMsg.ShowMsg(tmpBuf, "", False)
            ' Returns False; ExitHandler closes the client, and skips the stream never opened.
            GoTo ExitHandler
        End If
        networkStream = tcpClient.GetStream
        '=============================================================
        '2013/05/31 ADD-E

        '2014/10/23 ADD
        If LLID = "GB" Then
            tmpGB2312 = "GB"
        Else
            tmpGB2312 = "00"
        End If

        '--Send "AR01SEND_KEY"
        tmpBuf = "AR01SEND_KEY" & tmpGB2312 & FormatFS(pvOPDate, "YYYYMMDD") & mvAR01Key
        ' Status "99" is logged and shown to the user. Any other status except "00" is only
        ' logged. In both cases nothing more is sent.
        If SockSendRecv(networkStream, tmpBuf, tmpRevStr, "N", 30) = False Then
            tmpBuf = _T("資料傳輸錯誤", "") & ":" & "SendAR01"
            frmMsg.ShowMsg(tmpBuf, "", False)
            GoTo ExitHandler
        ElseIf Mid(tmpRevStr, 13, 2) = "99" Then
            '--己過保固期
            tmpBuf = _T("本店己超過保固期了,無法再傳送業績報告", "")
            WriteAPLog(App.EXEName, _T("營業回報", ""), tmpBuf, Nothing)
            frmMsg.ShowMsg(tmpBuf, "", False)
            GoTo ExitHandler
        ElseIf Mid(tmpRevStr, 13, 2) <> "00" Then
            tmpBuf = _T("回應錯誤", "") & ":" & tmpRevStr
            WriteAPLog(App.EXEName, _T("營業回報", ""), tmpBuf, Nothing)
            GoTo ExitHandler
        End If
        '
        tmpRevStr = ""
        tmpBuf = _T("店代號:", "") & gStoreID
        WriteAPLog(App.EXEName, _T("營業回報", ""), tmpBuf, Nothing)

        ' The store ID and the report text are separated by "|".
        tmpBuf = "AR01SENDMAIL" & tmpGB2312 & gStoreID & "|" & mvAR01SendBuf
        If SockSendRecv(networkStream, tmpBuf, tmpRevStr, "N", 30) = False Then
            tmpBuf = _T("資料傳輸錯誤", "") & ":" & "SendAR01"
            frmMsg.ShowMsg(tmpBuf, "", False)
        Else
            ' A non-"00" reply is logged together with the host and port, but the function still
            ' returns True.
            If Mid(tmpRevStr, 13, 2) = "00" Then
                tmpBuf = _T("營業回報OK", "")
                WriteAPLog(App.EXEName, _T("營業回報", ""), tmpBuf, Nothing)
                WriteLog(tmpBuf)
            Else
                tmpBuf = _T("主機回應:", "") & tmpRevStr & "/" & tmpHostIP & ":" & tmpPort
                WriteAPLog(App.EXEName, _T("營業回報", ""), tmpBuf, Nothing)
                WriteLog(tmpBuf)
            End If
            SendAR01 = True
        End If

' Every path ends here. Resume Next lets Close on a stream that was never opened fail without
' raising an error.
ExitHandler:
        On Error Resume Next
        networkStream.Close()
        tcpClient.Close()
        Exit Function

ErrorHandler:
        ' After the error is reported, control moves to ExitHandler so the socket is still closed.
        ErrorProc("fmAP301_SendAR01")
        Resume ExitHandler
        Resume Next
    End Function

    Private Sub chkPayTypeRpt_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub

    ''' <summary>
    ''' The date must parse with IsDate before anything prints. Because of Option Compare Text,
    ''' gvCustApp matches "LANRAREL" in any letter case.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        On Error GoTo ErrorHandler
        Dim ErrMsg As String = ""
        Dim tmpLogLevel As String = ""
        Dim tmpDate As Object
        '日期檢查
        tmpDate = txtDateB.Text
        If IsDate(CStr(tmpDate)) = False Then
            ErrMsg = _T("請輸入正確日期", "")
            frmMsg.ShowMsg(ErrMsg, "", False)
            Exit Sub
        End If
        '
        If gvCustApp = "LANRAREL" Then
            PrintDailyRptByLANRAREL(CStr(tmpDate))
        Else
            PrintDailyRpt(CStr(tmpDate), "", False)
        End If


ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdPrint_Click")
        Resume ExitHandler
        Resume Next
    End Sub
End Class
