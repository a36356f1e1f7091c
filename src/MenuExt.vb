Option Compare Text
Imports System.IO
Imports System.Text

''' <summary>
''' Exports menu, note, table, code and user data as JSON arrays in files with a .php name.
''' genJSONFile runs the queries, and the writers below stream each record set into a UTF-8 file,
''' adding columns from the ItemExt table over mfcMenuExt and, when msBIG5JP is Y, remapping
''' characters through mUnicodeMap.
''' </summary>
Public Class MenuExt
    ''' <summary>
    ''' Filled only by InitJPCode from JPUnicode.txt; its keys are matched in ConvBIG5JP, and an
    ''' empty map means no conversion at all.
    ''' </summary>
    Dim mUnicodeMap As New Dictionary(Of String, String)
    ''' <summary>
    ''' moFC is the caller's menu connection, mCntIDMENU serves the ID_USER query, and mfcMenuExt
    ''' serves the ItemExt lookups.
    ''' </summary>
    Dim moFC As FitsConnection
    Dim mCntIDMENU As FitsConnection
    Dim mfcMenuExt As FitsConnection
    Dim msCntMenuExt As String
    ''' <summary>
    ''' Both flags are compared with Y under Option Compare Text, so a lower-case y also switches
    ''' them on; msBIG5JP enables character remapping and msENG_JP adds the ENG and JP columns from
    ''' ItemExt.
    ''' </summary>
    Dim msBIG5JP As String
    Dim msENG_JP As String

    ''' <summary>
    ''' Keeps exactly one previous copy: an older .BAK is deleted, then the current file is renamed
    ''' to it, so MenuType.php becomes MenuType.php.BAK and the writer that follows starts without a
    ''' file. A missing file is skipped; an error is saved and execution resumes at the next
    ''' statement.
    ''' </summary>
    Private Sub BackupOutFile( _
              ByVal psFileName As String)
        On Error GoTo L1
        Dim lsBak As String


        lsBak = psFileName & ".BAK"
        If FileExists(lsBak) Then
            File.Delete(lsBak)
            DoEvents()
        End If

        If FileExists(psFileName) Then
            File.Move(psFileName, lsBak)
        End If

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorSave("BackupOutFile", "")
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens both helper connections and loads the character map; no error here reaches the caller,
    ''' because the handler reports through ErrorProc and resumes at the next statement.
    ''' </summary>
    Sub New( _
            ByVal poFC As FitsConnection, _
            ByVal psCntMenuExt As String, _
            ByVal psBIG5JP As String, _
            ByVal psENG_JP As String)
        On Error GoTo L1
        Dim CntIDMENU As String
        Dim lsMsg As String

        ' An empty string selects the Jet OLE DB file MenuExt.mdb in the process's current
        ' directory.
        If psCntMenuExt = "" Then
            msCntMenuExt = _
                "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=.\MenuExt.mdb;Persist Security Info=False"
        Else
            msCntMenuExt = psCntMenuExt
        End If
        mfcMenuExt = New FitsConnection(msCntMenuExt)

        moFC = poFC
        ' The ID_USER connection reuses the global gCntStr with BKSQL replaced by BK35MENU; a
        ' failed open is only logged, and construction goes on.
        CntIDMENU = gCntStr.Replace("BKSQL", "BK35MENU")
        mCntIDMENU = New FitsConnection(CntIDMENU)
        If mCntIDMENU.IsOpen Then
            WriteLog("DB connect OK:" & CntIDMENU)
        Else
            lsMsg = "DB連線錯誤::" & CntIDMENU
            WriteLog(lsMsg)
        End If

        msBIG5JP = psBIG5JP
        lsMsg = "BIG5JP=" & msBIG5JP
        WriteLog(lsMsg)

        ' InitJPCode runs only here, so the map reflects psBIG5JP as it was at construction.
        If msBIG5JP = "Y" Then Call InitJPCode()

        msENG_JP = psENG_JP
        lsMsg = "ENG_JP=" & msENG_JP
        WriteLog(lsMsg)
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("MenuExt_New")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reads JPUnicode.txt from App.Path line by line, skipping empty lines and lines with fewer
    ''' than three comma-separated fields. Without the file a message is shown and the map stays
    ''' empty, which makes ConvBIG5JP return its input unchanged.
    ''' </summary>
    Private Sub InitJPCode()
        On Error GoTo L1
        Dim ls As String
        Dim JPFILE As String
        Dim UniCodeEncoding As System.Text.UnicodeEncoding
        Dim lsMsg As String
        Dim lsConvert As String
        Dim la() As String

        mUnicodeMap.Clear()

        JPFILE = App.Path & "\" & "JPUnicode.txt"
        If FileExists(JPFILE) = False Then
            lsMsg = _T("請安裝日文轉換字碼表", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If

        Dim file As New System.IO.StreamReader(JPFILE)

        UniCodeEncoding = New System.Text.UnicodeEncoding()

        Do Until file.EndOfStream
            ls = file.ReadLine()
            If ls = "" Then Continue Do
            la = Split(ls, ",")
            If UBound(la) < 2 Then Continue Do

            Dim binary(1) As Byte

            ' The first and last two characters of the third field, each given the &H prefix,
            ' become binary(0) and binary(1). UnicodeEncoding is little-endian by default, so
            ' bytes &HAB then &HCD decode to the single character U+CDAB.
            binary(0) = Convert.ToByte(ValFS("&H" & LeftFS(la(2), 2)))
            binary(1) = Convert.ToByte(ValFS("&H" & RightFS(la(2), 2)))

            lsConvert = UniCodeEncoding.GetString(binary)

            ' Dictionary.Add throws on a repeated second field; the handler resumes after the Add,
            ' so the first mapping wins and reading continues with the next line.
            mUnicodeMap.Add(la(1), lsConvert)

        Loop
        file.Close()
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("InitJPCode")
        Resume Next
    End Sub
    ''' <summary>
    ''' Maps each character of psUniStr on its own: the key is the first five characters of
    ''' HexDump(character, 10). A hit appends the mapped text and a miss appends the original
    ''' character. An empty map or empty input returns psUniStr as it came, because the result is
    ''' cleared only after those exits.
    ''' </summary>
    Private Function ConvBIG5JP(ByVal psUniStr As String) As String
        On Error GoTo L1
        Dim lsUni As String
        Dim lsChr As String
        Dim i As Integer

        ConvBIG5JP = psUniStr

        If mUnicodeMap.Count = 0 Then Exit Function

        If psUniStr.Length = 0 Then Exit Function

        ConvBIG5JP = ""
        For i = 1 To psUniStr.Length
            lsChr = Mid(psUniStr, i, 1)

            lsUni = HexDump(lsChr, 10)

            lsUni = Mid(lsUni, 1, 5)
            If mUnicodeMap.ContainsKey(lsUni) = False Then
                ConvBIG5JP &= lsChr
            Else
                ConvBIG5JP &= mUnicodeMap(lsUni)
            End If
        Next i
L0:
        On Error Resume Next
        Exit Function
L1:
        ErrorProc("ConvBIG5JP")
        Resume Next
    End Function 'ConvBIG5JP

    ''' <summary>
    ''' Writes pRST as a JSON array with one object per row, keys in field order and every value
    ''' trimmed; an empty record set gives []. pRST is left at EOF. The result is True only once the
    ''' closing bracket is written; any error jumps to L1, is saved, and the file is closed wherever
    ''' it stopped.
    ''' </summary>
    Public Function MenuType2JSON( _
                ByRef pRST As FitsRS, _
                ByVal psFileName As String _
            ) As Boolean
        On Error GoTo L1
        Dim i As Integer
        Dim lsVal As String
        Dim liRec As Integer
        Dim lsWrite As String
        Dim lbOK As Boolean
        Dim fr As FitsRS
        Dim lsSQL As String
        Dim writer As StreamWriter
        Dim lsTypeNo As String

        lbOK = False

        ' The backup has to run before the StreamWriter opens, because the writer is created with
        ' append False and replaces the file.
        Call BackupOutFile(psFileName)

        writer = New StreamWriter(psFileName, False, Encoding.UTF8)

        liRec = 0
        lsSQL = ""

        lsWrite = "["
        writer.Write(lsWrite)
        liRec = 0
        Do Until pRST.EOF
            ' liRec counts the objects written, so only the first one goes out without a leading
            ' comma.
            If liRec = 0 Then
                lsWrite = "{"
            Else
                lsWrite = ",{"
            End If
            lsTypeNo = ""
            For i = 0 To pRST.FieldCount - 1
                If i = 0 Then
                    lsWrite &= ""
                Else
                    lsWrite &= ","
                End If
                lsVal = Trim(pRST(i))
                ' Handling depends on field order: TypeNo has to be read before Remark so the
                ' ItemExt lookup has its key, which the query in genJSONFile guarantees.
                Select Case UCase(pRST.FieldName(i))
                    Case "TYPENAME"
                        If msBIG5JP = "Y" Then
                            lsVal = ConvBIG5JP(lsVal)
                        End If
                    Case "TYPENO"
                        ' Type rows in ItemExt sit under a prefixed code, so TypeNo 12 is looked
                        ' up as TYPENO_12.
                        lsTypeNo = "TYPENO_" & lsVal
                    Case "REMARK"
                        If msBIG5JP = "Y" Then
                            lsVal = ConvBIG5JP(lsVal)
                        End If
                        If msENG_JP = "Y" Then
                            lsSQL = "Select * From ItemExt " & _
                                    "Where ItemCode = " & QuotStr(lsTypeNo, False)
                            fr = mfcMenuExt.Execute(lsSQL)
                            If fr.EOF = False Then
                                ' Both extra pairs end with a comma because the Remark pair is
                                ' appended right after them; without an ItemExt row they are left
                                ' out.
                                lsWrite &= FitsDB.QuotJSON("TypeNameENG") & ":" & FitsDB.QuotJSON(fr.Item("ItemDscpENG") & "") & ","
                                lsWrite &= FitsDB.QuotJSON("TypeNameJP") & ":" & FitsDB.QuotJSON(fr.Item("ItemDscpJP") & "") & ","
                            End If
                        End If
                End Select
                lsWrite &= FitsDB.QuotJSON(pRST.FieldName(i)) & ":" & FitsDB.QuotJSON(lsVal)
            Next i
            liRec += 1
            lsWrite &= "}"
            writer.Write(lsWrite)
            pRST.MoveNext()
        Loop
        lsWrite = "]"
        writer.Write(lsWrite)

        lbOK = True
L0:
        On Error Resume Next
        ' Close runs under Resume Next, so a writer that was never created does not raise a second
        ' error.
        writer.Close()
        Return lbOK
L1:
        ErrorSave("MenuType2JSON", "")
        Resume L0
    End Function
    ''' <summary>
    ''' Same array layout as MenuType2JSON but with no database lookups; only ItemNote and Remark
    ''' are remapped, and only when msBIG5JP is Y.
    ''' </summary>
    Public Function MenuNote2JSON( _
                ByRef pRST As FitsRS, _
                ByVal psFileName As String _
            ) As Boolean
        On Error GoTo L1
        Dim i As Integer
        Dim lsVal As String
        Dim liRec As Integer
        Dim lsWrite As String
        Dim lbOK As Boolean
        Dim writer As StreamWriter
        Dim lsItemCode As String

        lbOK = False

        Call BackupOutFile(psFileName)

        writer = New StreamWriter(psFileName, False, Encoding.UTF8)

        liRec = 0
        lsItemCode = ""

        lsWrite = "["
        writer.Write(lsWrite)
        liRec = 0
        Do Until pRST.EOF
            If liRec = 0 Then
                lsWrite = "{"
            Else
                lsWrite = ",{"
            End If
            For i = 0 To pRST.FieldCount - 1
                If i = 0 Then
                    lsWrite &= ""
                Else
                    lsWrite &= ","
                End If
                lsVal = Trim(pRST(i))
                Select Case UCase(pRST.FieldName(i))
                    Case "ITEMNOTE"
                        If msBIG5JP = "Y" Then
                            lsVal = ConvBIG5JP(lsVal)
                        End If
                    Case "REMARK"
                        If msBIG5JP = "Y" Then
                            lsVal = ConvBIG5JP(lsVal)
                        End If
                End Select
                lsWrite &= FitsDB.QuotJSON(pRST.FieldName(i)) & ":" & FitsDB.QuotJSON(lsVal)
            Next i
            liRec += 1
            lsWrite &= "}"
            writer.Write(lsWrite)
            pRST.MoveNext()
        Loop
        lsWrite = "]"
        writer.Write(lsWrite)

        lbOK = True
L0:
        On Error Resume Next
        writer.Close()
        Return lbOK
L1:
        ErrorSave("MenuNote2JSON", "")
        Resume L0
    End Function

    ''' <summary>
    ''' Same array layout, with each item enriched from ItemExt by the row's ItemCode; ItemCode has
    ''' to precede ImgFile and Remark in the field list, as the genJSONFile query orders them. The
    ''' error label is L2 because L0 marks the skip point inside the loop.
    ''' </summary>
    Public Function MenuItem2JSON( _
                ByRef pRST As FitsRS, _
                ByVal psFileName As String, _
                ByVal psHttpImgDir As String _
            ) As Boolean
        On Error GoTo L2
        Dim i As Integer
        Dim lsVal As String
        Dim liRec As Integer
        Dim lsWrite As String
        Dim lbOK As Boolean
        Dim fr As FitsRS
        Dim lsSQL As String
        Dim lsItemCode As String
        Dim writer As StreamWriter
        Dim lsDscp As String
        Dim liNoMPO As Integer

        lbOK = False

        Call BackupOutFile(psFileName)

        writer = New StreamWriter(psFileName, False, Encoding.UTF8)

        liRec = 0
        lsSQL = ""

        lsWrite = "["
        writer.Write(lsWrite)
        lsItemCode = ""
        lsDscp = ""
        liRec = 0
        Do Until pRST.EOF
            If liRec = 0 Then
                lsWrite = "{"
            Else
                lsWrite = ",{"
            End If
            For i = 0 To pRST.FieldCount - 1
                If i = 0 Then
                    ' Reset at the start of every row, so a row without an ItemCode never uses the
                    ' previous row's code.
                    lsItemCode = ""
                    lsWrite &= ""
                Else
                    lsWrite &= ","
                End If
                lsVal = Trim(pRST(i))
                Select Case UCase(pRST.FieldName(i))
                    Case "ITEMCODE"
                        lsItemCode = lsVal
                    Case "ITEMNAME"
                        If msBIG5JP = "Y" Then
                            lsVal = ConvBIG5JP(lsVal)
                        End If
                    Case "KPTYPE"
                    ' ImgFile is replaced by a URL built from the item code, so directory img and
                    ' code A01 give img/A01.jpg; without a code the stored value stays.
                    Case "IMGFILE"
                        If lsItemCode <> "" Then
                            lsVal = psHttpImgDir & "/" & lsItemCode & ".jpg"
                        End If
                    Case "REMARK"
                        If lsItemCode <> "" Then
                            lsSQL = "Select * From ItemExt Where ItemCode = " & QuotStr(lsItemCode, False)
                            fr = mfcMenuExt.Execute(lsSQL)
                            If fr.EOF = False Then
                                lsDscp = fr.Item("ItemDscp") & ""
                                ' CInt on an empty or non-numeric NoMPO raises an error, which
                                ' goes to L2 and ends the export with False.
                                liNoMPO = CInt(fr.Item("NoMPO") & "")
                                ' A NoMPO above zero drops the whole row. GoTo L0 skips the write
                                ' and the liRec increment, and the next row overwrites the
                                ' half-built lsWrite, so the commas stay correct even when the
                                ' first rows are dropped.
                                If liNoMPO > 0 Then
                                    GoTo L0
                                End If

                                If msENG_JP = "Y" Then
                                    lsWrite &= FitsDB.QuotJSON("ItemNameENG") & ":" & FitsDB.QuotJSON(fr.Item("ItemNameENG") & "") & ","
                                    lsWrite &= FitsDB.QuotJSON("ItemNameJP") & ":" & FitsDB.QuotJSON(fr.Item("ItemNameJP") & "") & ","
                                    lsWrite &= FitsDB.QuotJSON("ItemDscpENG") & ":" & FitsDB.QuotJSON(fr.Item("ItemDscpENG") & "") & ","
                                    lsWrite &= FitsDB.QuotJSON("ItemDscpJP") & ":" & FitsDB.QuotJSON(fr.Item("ItemDscpJP") & "") & ","
                                End If
                            Else
                                lsDscp = ""
                            End If
                            ' A non-empty ItemDscp replaces the Remark value; otherwise Remark is
                            ' written as read.
                            If lsDscp <> "" Then
                                lsVal = lsDscp
                            End If
                        End If
                End Select
                lsWrite &= FitsDB.QuotJSON(pRST.FieldName(i)) & ":" & FitsDB.QuotJSON(lsVal)
            Next i
            liRec += 1
            lsWrite &= "}"
            writer.Write(lsWrite)
L0:
            pRST.MoveNext()
        Loop
        lsWrite = "]"
        writer.Write(lsWrite)

        lbOK = True
L1:
        On Error Resume Next
        writer.Close()
        Return lbOK
L2:
        ErrorSave("MenuItem2JSON", "")
        Resume L1
    End Function

    ''' <summary>
    ''' Writes every field of each row trimmed and otherwise unchanged, in the same array layout. It
    ''' deletes an existing file rather than backing it up, so genJSONFile calls BackupOutFile
    ''' before it.
    ''' </summary>
    Public Function ID_USER_2JSON( _
                ByRef pRST As FitsRS, _
                ByVal psFileName As String _
            ) As Boolean
        On Error GoTo L1
        Dim i As Integer
        Dim lsVal As String
        Dim liRec As Integer
        Dim lsWrite As String
        Dim lbOK As Boolean
        Dim lsSQL As String
        Dim writer As StreamWriter

        lbOK = False

        If FileExists(psFileName) Then
            File.Delete(psFileName)
            DoEvents()
        End If

        writer = New StreamWriter(psFileName, False, Encoding.UTF8)

        liRec = 0
        lsSQL = ""

        lsWrite = "["
        writer.Write(lsWrite)
        liRec = 0
        Do Until pRST.EOF
            If liRec = 0 Then
                lsWrite = "{"
            Else
                lsWrite = ",{"
            End If
            For i = 0 To pRST.FieldCount - 1
                If i = 0 Then
                    lsWrite &= ""
                Else
                    lsWrite &= ","
                End If
                lsVal = Trim(pRST(i))
                ' UserPwd goes out as the database keeps it: the exported file can be served, so
                ' no password is decrypted into it.
                lsWrite &= FitsDB.QuotJSON(pRST.FieldName(i)) & ":" & FitsDB.QuotJSON(lsVal)
            Next i
            liRec += 1
            lsWrite &= "}"
            writer.Write(lsWrite)
            pRST.MoveNext()
        Loop
        lsWrite = "]"
        writer.Write(lsWrite)

        lbOK = True
L0:
        On Error Resume Next
        writer.Close()
        Return lbOK
L1:
        ErrorSave("ID_USER_2JSON", "")
        Resume L0
    End Function 'ID_USER_2JSON

    ''' <summary>
    ''' Writes the files into psFilePath in a fixed order: MenuType, MenuItem, MenuNote, TblInfo
    ''' when that table exists, xxCode, then ID_USER. True means every step ran without an error
    ''' reaching this handler. A closed mfcMenuExt is logged and returns False before any query or
    ''' file is touched.
    ''' </summary>
    Public Function genJSONFile( _
            ByVal psFilePath As String, _
            ByVal psHttpImgDir As String _
        ) As Boolean
        On Error GoTo L1
        Dim lbOK As Boolean
        Dim fr As FitsRS
        Dim lsMsg As String = ""
        Dim lsJSON As String = ""

        lbOK = False

        If mfcMenuExt.IsOpen = False Then
            lsMsg = _T("MenuExt資料庫未開啟", "") & ":" & mfcMenuExt.ConnectionString
            WriteLog(lsMsg)
            Exit Function
        End If

        ' Leaves out types numbered 900 or more, types whose Remark contains POS or equals IX, and
        ' the two TypeName values passed through _T.
        vSQL = "select TypeNo, TypeName, Price1Cap, Price2Cap, Price3Cap, Remark "
        vSQL &= "from MenuType where TypeNo < 900 "
        vSQL &= "  and not ( remark like '%POS%' ) "
        vSQL &= "  and not ( remark = 'IX' ) "
        vSQL &= " and TypeName <> " & QuotStr(_T("非折扣類", ""), False)
        vSQL &= " and TypeName <> " & QuotStr(_T("券類", ""), False)
        vSQL &= "order by TypeNo "
        fr = moFC.Execute(vSQL)
        Call MenuType2JSON(fr, psFilePath & "\MenuType.php")

        vSQL = "select TypeNo, ItemNo, ItemName, ItemType, Price1, Price2, Price3, "
        vSQL &= "KPtype, CtrlFlag, ItemCode, ImgFile, Remark, AvailTime, OpenCode "
        vSQL &= " FROM MENUITEM "
        ' Only items numbered below 900 are exported, sorted by type and then item, so the array
        ' follows menu order.
        vSQL &= "where itemno < 900 "
        vSQL &= "order by typeno, itemno "
        fr = moFC.Execute(vSQL)
        Call MenuItem2JSON(fr, psFilePath & "\MenuItem.php", psHttpImgDir)
        WriteLog("php轉出:" & psFilePath & "\MenuItem.php")

        vSQL = "select Typeno, ListNo, ItemNote, Remark, "
        ' Every note object gets an added empty value column.
        vSQL &= " '' as value "
        vSQL &= "from menunote "
        vSQL &= "Order By  typeno, listno "
        fr = moFC.Execute(vSQL)
        Call MenuNote2JSON(fr, psFilePath & "\MenuNote.php")

        ' TblInfo is optional: its file is backed up and rewritten only when the table exists,
        ' otherwise the earlier file stays as it was.
        If moFC.TableExists("TblInfo") Then
            vSQL = "select AreaNo, TblNo, TblName, "
            vSQL &= " TblType, TblSeat, Remark "
            vSQL &= "from TBLINFO "
            vSQL &= "Order By  AreaNo, TblNo "
            fr = moFC.Execute(vSQL)
            Call BackupOutFile(psFilePath & "\TblInfo.php")
            Call FitsDB.Rst2JSON(fr, psFilePath & "\TblInfo.php")
        End If

        vSQL = "select CodeType, Code, Dscp, "
        vSQL &= " ProgCode, DscpE, Remark "
        vSQL &= "from XXCODE "
        vSQL &= "Order By  CodeType, Code "
        fr = moFC.Execute(vSQL)
        Call FitsDB.Rst2JSON(fr, psFilePath & "\xxCode.php")

        vSQL = "select UserID, UserName, UserPwd "
        vSQL &= "from ID_USER "
        vSQL &= "Order By  GrpID, UserID "
        ' User rows come from the separate connection built in the constructor, sorted by group
        ' and then user.
        fr = mCntIDMENU.Execute(vSQL)
        Call BackupOutFile(psFilePath & "\ID_USER.php")
        Call ID_USER_2JSON(fr, psFilePath & "\ID_USER.php")

        lbOK = True
L0:
        On Error Resume Next
        Return lbOK
L1:
        ErrorSave("genJSONFile", "")
        Resume L0
    End Function 'genJSONFile

End Class
