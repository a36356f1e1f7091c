Option Compare Text
Imports System.IO
Imports System.Text

''' <summary>The program's globals and the helpers that every form calls.</summary>
Public Module bmBase
    Public gStoreID As String = ""
    Public gUserID As String = ""
    Public gPOSID As String = ""
    Public gOPDate As String = ""
    Public gCustName As String = ""
    Public gCntStr As String = ""
    Public gLOGFile As String = ""
    Public gERRFile As String = ""
    Public gAmtFmt As String = "#,##0"
    Public gCalendar As String = "yyyy/MM/dd"
    Public gvCustApp As String = ""
    Public gvProdAPP As String = ""
    Public gvInputCardType As String = ""
    Public gvDeductAmtCap As String = ""
    Public gsInputCustCount As String = ""
    Public LLID As String = ""

    ''' <summary>The text in the user's language: no translation tables exist, so it comes back unchanged.</summary>
    Public Function _T(ByVal psText As String, Optional ByVal psKey As String = "") As String
        Return psText
    End Function

    ''' <summary>The number at the start of pv, thousands separators allowed; 0 for empty or Nothing.</summary>
    Public Function ValFS(ByVal pv As Object) As Double
        Dim ls As String = Trim(pv & "")
        If ls.StartsWith("&H", StringComparison.OrdinalIgnoreCase) Then Return Val(ls)
        Return Val(ls.Replace(",", ""))
    End Function

    ''' <summary>psText as a quoted SQL string literal; pbUnicode prefixes N where the database is MSSQL.</summary>
    Public Function QuotStr(ByVal psText As Object, Optional ByVal pbUnicode As Boolean = True) As String
        Dim ls As String = "'" & (psText & "").Replace("'", "''") & "'"
        If pbUnicode AndAlso goFC IsNot Nothing AndAlso goFC.Dscp = DBType.MSSQL Then ls = "N" & ls
        Return ls
    End Function

    Public Function QuotDate(ByVal pvDate As Object) As String
        Return goFC.QuotDate(pvDate)
    End Function

    ''' <summary>
    ''' Formats pv with a format string, VB6 date tokens (YYYY, DD) included; a date given as
    ''' YYYYMMDD or as text is read as a date when the format is a date's.
    ''' </summary>
    Public Function FormatFS(ByVal pv As Object, ByVal psFmt As String) As String
        Dim lsFmt As String = psFmt.Replace("YYYY", "yyyy").Replace("YY", "yy").Replace("DD", "dd")
        If pv Is Nothing OrElse IsDBNull(pv) Then pv = ""
        If lsFmt.IndexOfAny("yd".ToCharArray) >= 0 OrElse lsFmt.Contains("HH") Then
            If TypeOf pv Is Date Then Return CDate(pv).ToString(lsFmt)
            Dim ls As String = DateNorm(pv)
            If IsDate(ls) Then Return CDate(ls).ToString(lsFmt)
            Return ls
        End If
        If IsNumeric(pv) Then Return Format(CDec(pv), lsFmt)
        Return Format(pv, lsFmt)
    End Function

    Public Function LeftFS(ByVal psText As Object, ByVal piLen As Integer) As String
        Return Strings.Left(psText & "", piLen)
    End Function

    Public Function RightFS(ByVal psText As Object, ByVal piLen As Integer) As String
        Return Strings.Right(psText & "", piLen)
    End Function

    ''' <summary>Columns psText takes on a slip printer: a character past ASCII takes two.</summary>
    Private Function TextWidth(ByVal psText As String) As Integer
        Dim li As Integer = 0
        For Each c As Char In psText
            li += IIf(AscW(c) > 255, 2, 1)
        Next
        Return li
    End Function

    ''' <summary>psText cut or padded on the right to piLen columns.</summary>
    Public Function FixLenLeft(ByVal psText As Object, ByVal piLen As Integer) As String
        Dim ls As String = psText & ""
        Do While TextWidth(ls) > piLen
            ls = ls.Substring(0, ls.Length - 1)
        Loop
        Return ls & Space(piLen - TextWidth(ls))
    End Function

    ''' <summary>psText right-aligned in piLen columns (cut on the left when longer).</summary>
    Public Function FixLenRight(ByVal psText As Object, ByVal piLen As Integer) As String
        Dim ls As String = psText & ""
        Do While TextWidth(ls) > piLen
            ls = ls.Substring(1)
        Loop
        Return Space(piLen - TextWidth(ls)) & ls
    End Function

    ''' <summary>The text of pv trimmed, a date given as YYYYMMDD written YYYY/MM/DD.</summary>
    Friend Function DateNorm(ByVal pv As Object) As String
        Dim ls As String = Trim(pv & "")
        If ls.Length = 8 AndAlso IsNumeric(ls) Then ls = ls.Substring(0, 4) & "/" & ls.Substring(4, 2) & "/" & ls.Substring(6, 2)
        Return ls
    End Function

    ''' <summary>A date as the program writes it: YYYY/MM/DD, with the time when it has one.</summary>
    Friend Function DateText(ByVal pd As Date) As String
        If pd.TimeOfDay.Ticks = 0 Then Return pd.ToString("yyyy/MM/dd")
        Return pd.ToString("yyyy/MM/dd HH:mm:ss")
    End Function

    Public Function CVDate(ByVal pv As Object) As Date
        Return CDate(DateNorm(pv))
    End Function

    ''' <summary>The day of the week of the date, as one Chinese character.</summary>
    Public Function CWeekDay(ByVal pvDate As Object) As String
        Return Mid("日一二三四五六", Weekday(CVDate(pvDate)), 1)
    End Function

    Public Function FileExists(ByVal psFile As String) As Boolean
        Return psFile <> "" AndAlso File.Exists(psFile)
    End Function

    ''' <summary>Shows a text file in a window of its own.</summary>
    Public Sub OpenTxtFile(ByVal psFile As String)
        Dim frm As New Form With {.Text = psFile, .Width = 700, .Height = 500}
        frm.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
                         .Dock = DockStyle.Fill, .Text = File.ReadAllText(psFile, Encoding.UTF8)})
        frm.Show()
    End Sub

    Public Sub DoEvents()
        Application.DoEvents()
    End Sub

    ''' <summary>Shows the message in the label; unless piMode is 0 it is logged too.</summary>
    Public Sub DisplblMsg(ByVal plbl As Label, ByVal psMsg As String, Optional ByVal piMode As Integer = 1)
        plbl.Text = psMsg
        If piMode <> 0 Then WriteLog(psMsg)
        plbl.Refresh()
    End Sub

    ''' <summary>Puts the form's controls' captions through _T.</summary>
    Public Sub initCaption(ByVal pCtl As Control)
        pCtl.Text = _T(pCtl.Text)
        For Each c As Control In pCtl.Controls
            initCaption(c)
        Next
    End Sub

    ''' <summary>Fills the grid's rows below its fixed rows with the rows of the statement.</summary>
    Public Sub FGLoad(ByVal pGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal psSQL As String)
        Dim rs As FitsRS = goFC.Execute(psSQL)
        pGrid.Rows = pGrid.FixedRows
        Do Until rs.EOF
            pGrid.AddItem("")
            For j As Integer = 0 To Math.Min(rs.FieldCount, pGrid.Cols) - 1
                pGrid(pGrid.Rows - 1, j) = rs(j)
            Next
            rs.MoveNext()
        Loop
    End Sub

    ''' <summary>The text of a message by its id.</summary>
    Public Function IDMsg(ByVal psID As String, Optional ByVal ps1 As String = "", Optional ByVal ps2 As String = "", Optional ByVal ps3 As String = "") As String
        Dim ls As String
        Select Case psID
            Case "NoData" : ls = _T("查無資料")
            Case Else : ls = psID
        End Select
        Return Trim(ls & " " & ps1 & " " & ps2 & " " & ps3)
    End Function

    ''' <summary>The text's bytes (UTF-16, low byte first) in hex, each followed by a space, cut to piLen characters when it is given.</summary>
    Public Function HexDump(ByVal psText As String, Optional ByVal piLen As Integer = 0) As String
        Dim sb As New StringBuilder
        For Each b As Byte In Encoding.Unicode.GetBytes(psText & "")
            sb.Append(b.ToString("X2") & " ")
        Next
        If piLen > 0 AndAlso sb.Length > piLen Then Return sb.ToString(0, piLen)
        Return sb.ToString
    End Function

    ''' <summary>Saves a checkbox's state ("Y"/"N") under AP7, in the section psSection or the form's name without "fm".</summary>
    Public Sub SetChkSetting(ByVal sender As Object, ByVal psSection As String)
        Dim chk As CheckBox = TryCast(sender, CheckBox)
        If chk Is Nothing Then Exit Sub
        If psSection = "" Then psSection = ChkSection(chk)
        SaveSetting("AP7", psSection, chk.Name, IIf(chk.Checked, "Y", "N"))
    End Sub

    Friend Function ChkSection(ByVal pCtl As Control) As String
        Dim frm As Form = pCtl.FindForm
        Dim ls As String = IIf(frm Is Nothing, "", frm.Name)
        If ls.StartsWith("fm") Then ls = ls.Substring(2)
        Return ls
    End Function

    Public Function GetParamValue(ByVal psName As String, ByRef pvValue As Object, Optional ByVal poFC As FitsConnection = Nothing) As Boolean
        If poFC Is Nothing Then poFC = goFC
        Return poFC.GetParamValue(psName, pvValue)
    End Function

    ''' <summary>Writes the current error (Err) of psProc to the error file.</summary>
    Public Sub ErrorProc(ByVal psProc As String)
        WriteErrLine(psProc & ": " & Err.Number & " " & Err.Description)
    End Sub

    ''' <summary>Writes the current error (Err) of psProc, with psMsg, to the error file.</summary>
    Public Sub ErrorSave(ByVal psProc As String, Optional ByVal psMsg As String = "")
        WriteErrLine(psProc & ": " & Err.Number & " " & Err.Description & " " & psMsg)
    End Sub

    Public Sub WriteErr(ByVal ex As Exception, ByVal psProc As String, ByVal psMsg As String)
        WriteErrLine(psProc & ": " & ex.Message & " " & psMsg)
    End Sub

    Private Sub WriteErrLine(ByVal psText As String)
        AppendLine(gERRFile, psText)
    End Sub

    Public Sub WriteLog(ByVal psText As String)
        AppendLine(gLOGFile, psText)
    End Sub

    Private Sub AppendLine(ByVal psFile As String, ByVal psText As String)
        If psFile = "" Then Exit Sub
        Try
            File.AppendAllText(psFile, Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & psText & vbCrLf, Encoding.UTF8)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>Records a program's action in xxAPLog.</summary>
    Public Sub WriteAPLog(ByVal psProgID As String, ByVal psAction As String, ByVal psMsg As String, Optional ByVal poFC As FitsConnection = Nothing)
        If poFC Is Nothing Then poFC = goFC
        poFC.Query("insert into xxAPLog (ProgID, ActionID, LogMsg, FileDate, UserID) values (@p0, @p1, @p2, @p3, @p4)",
                   psProgID, psAction, psMsg, Now, gUserID)
    End Sub

    ''' <summary>Connects pClient to psHost:psPort within piSeconds; on failure psMsg says why.</summary>
    Public Function SockConnect(ByRef pClient As System.Net.Sockets.TcpClient, ByVal psHost As String, ByVal psPort As String, ByRef psMsg As String, ByVal piSeconds As Integer) As Boolean
        Try
            Dim lTask As Threading.Tasks.Task = pClient.ConnectAsync(psHost, CInt(ValFS(psPort)))
            If Not lTask.Wait(piSeconds * 1000) Then
                psMsg = "timeout " & psHost & ":" & psPort
                Return False
            End If
            Return pClient.Connected
        Catch ex As Exception
            psMsg = If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message) & " " & psHost & ":" & psPort
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends psText and a closing byte 3, then reads the reply up to its byte 3 within piSeconds.
    ''' psUTF8 "Y" sends UTF-8, any other value Big5.
    ''' </summary>
    Public Function SockSendRecv(ByVal pStream As System.Net.Sockets.NetworkStream, ByVal psText As String, ByRef psReply As String, ByVal psUTF8 As String, ByVal piSeconds As Integer) As Boolean
        Dim lEnc As Encoding = Encoding.UTF8
        If psUTF8 <> "Y" Then
            Try
                lEnc = Encoding.GetEncoding(950)
            Catch ex As Exception
                lEnc = Encoding.UTF8
            End Try
        End If
        Try
            pStream.ReadTimeout = piSeconds * 1000
            Dim lbOut() As Byte = lEnc.GetBytes(psText)
            pStream.Write(lbOut, 0, lbOut.Length)
            pStream.WriteByte(3)
            Dim lIn As New MemoryStream
            Do
                Dim li As Integer = pStream.ReadByte()
                If li < 0 Then Exit Do
                If li = 3 Then Exit Do
                lIn.WriteByte(CByte(li))
            Loop
            psReply = lEnc.GetString(lIn.ToArray)
            Return psReply <> ""
        Catch ex As Exception
            WriteLog("SockSendRecv: " & ex.Message)
            Return False
        End Try
    End Function
End Module
