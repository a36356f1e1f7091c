Option Compare Text

Imports ADODB
Imports C1.Win.C1FlexGrid.Classic

''' <summary>
''' Edit state of a RecordBase: Original after loading, AddNew or Update after edits, Delete when
''' marked for removal, and Empty when there is nothing to save.
''' </summary>
Public Enum RecordStatus
    AddNew = 1
    Update = 2
    Original = 0
    Delete = 3
    Empty = -1
End Enum
''' <summary>
''' Holds one row as lower-cased field names mapped to strings and tracks its edit state, so Save
''' can pick insert, update or delete. Subclasses supply the actual AddNew and Update for the table
''' named in mTableName.
''' </summary>
Public MustInherit Class RecordBase
    Protected mDict As Dictionary(Of String, String) = Nothing
    Protected mTableName As String = ""
    Private mStatus As RecordStatus

    ''' <summary>
    ''' 新增記錄
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function AddNew( _
            ByRef pCnt As FitsConnection _
        ) As Boolean

    ''' <summary>
    ''' 更新記錄
    ''' </summary>
    ''' <param name="pCnt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function Update( _
            ByVal pCnt As FitsConnection _
        ) As Boolean


    ''' <summary>
    ''' 新增記錄
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function AddNew( _
            ByRef pCnt As ADODB.Connection _
        ) As Boolean

    ''' <summary>
    ''' 更新記錄
    ''' </summary>
    ''' <param name="pCnt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function Update( _
            ByVal pCnt As ADODB.Connection _
        ) As Boolean

    Public Sub New()
        mDict = New Dictionary(Of String, String)
        mStatus = RecordStatus.Empty
    End Sub
    ''' <summary>
    ''' Copies only the current row of pRS; at EOF the record stays Empty with no fields. Null
    ''' values become empty strings, dates go through FormatDate, and the listed numeric types pass
    ''' through Val, so the text 12.50 is stored as 12.5. Other types keep their text.
    ''' </summary>
    Public Sub New( _
            ByRef pRS As ADODB.Recordset _
        )
        mDict = New Dictionary(Of String, String)
        mStatus = RecordStatus.Empty

        If pRS.EOF Then Exit Sub

        Dim k As String
        Dim v As String
        Dim typ As DataTypeEnum

        For i As Integer = 0 To pRS.Fields.Count - 1
            k = pRS.Fields(i).Name.ToLower
            v = pRS.Fields(i).Value & ""
            typ = pRS.Fields(i).Type

            Select Case typ
                Case DataTypeEnum.adDate,
                    DataTypeEnum.adDBTimeStamp,
                    DataTypeEnum.adFileTime

                    v = FormatDate(v)

                Case DataTypeEnum.adCurrency,
                    DataTypeEnum.adDecimal,
                    DataTypeEnum.adInteger,
                    DataTypeEnum.adNumeric
                    Dim ldbl As Double = Val(v)
                    v = ldbl
            End Select

            ' Add throws if two fields have names that differ only in case, since every key is
            ' lower-cased.
            mDict.Add(k, v)
        Next
        mStatus = RecordStatus.Original
    End Sub 'Constructor
    ''' <summary>
    ''' Rebuilds the grid below its fixed rows with one row per record, filling each column from the
    ''' value whose key matches the column Name; a name with no match gives an empty cell.
    ''' </summary>
    Public Shared Sub LoadFG( _
            ByRef pGrid As C1FlexGridClassic, _
            ByVal pList As List(Of RecordBase) _
        )

        pGrid.Rows = pGrid.FixedRows

        For i As Integer = 0 To pList.Count - 1
            Dim fm As RecordBase = pList(i)
            pGrid.AddItem("")
            For j As Integer = 0 To pGrid.Cols - 1
                Dim lsName As String = pGrid.ColumnCollection(j).Name
                Dim lsVal As String = fm.Item(lsName)
                pGrid(pGrid.Rows - 1, j) = lsVal
            Next
        Next
    End Sub 'LoadFG
#Region "Property"
    Public Property RecStatus() As RecordStatus
        Get
            Return mStatus
        End Get
        Set(ByVal value As RecordStatus)
            ' Without an rno the row is not in the table yet, so marking it Delete empties it and
            ' marking it Update turns it into AddNew.
            If RecordStatus.Delete = value AndAlso _
                    RNo = 0 Then
                mStatus = RecordStatus.Empty
            ElseIf RecordStatus.Update = value AndAlso _
                    RNo = 0 Then
                mStatus = RecordStatus.AddNew
            Else
                mStatus = value
            End If
        End Set
    End Property

    ReadOnly Property Count() As Integer
        Get
            Return mDict.Count
        End Get
    End Property

    Default Property Item(ByVal psKey As String) As String
        Get
            ' Keys are lower-cased, so lookups ignore case, and a missing key reads as an empty
            ' string.
            Dim k As String = psKey.ToLower
            If mDict.ContainsKey(k) = False Then Return ""
            Return mDict(k)
        End Get
        Set(ByVal value As String)
            Dim k As String
            k = psKey.ToLower
            If mDict.ContainsKey(k) = False Then
                mDict.Add(k, value)
            Else
                mDict(k) = value
            End If
            ' Any write, even of an unchanged value, sets AddNew when RNo is 0 and Update
            ' otherwise, which also replaces a pending Delete.
            If RNo = 0 Then
                mStatus = RecordStatus.AddNew
            Else
                mStatus = RecordStatus.Update
            End If
        End Set
    End Property

    ReadOnly Property RNo() As Long
        Get
            ' rno is the row key; a missing or non-numeric value counts as 0, meaning the row is
            ' not stored yet.
            If mDict.ContainsKey("rno") = False Then Return 0
            Return Val(mDict("rno"))
        End Get
    End Property
    Property Remark() As String
        Get
            Return Item("Remark")
        End Get
        Set(ByVal value As String)
            Item("Remark") = value
        End Set
    End Property

    Property UserID() As String
        Get
            Return Item("UserID")
        End Get
        Set(ByVal value As String)
            Item("UserID") = value
        End Set
    End Property

    ReadOnly Property FileDate() As String
        Get
            Return Item("FileDate")
        End Get
    End Property

    '此欄位主要在紀錄最後更新時間
    ReadOnly Property UpdDate() As String
        Get
            Return Item("UpdDate")
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Picks the operation from the state. Empty does nothing and succeeds, and Delete removes the
    ''' row by rno but fails without a table name. No rno, or AddNew, inserts. Any other state with
    ''' an rno calls Update, including an untouched Original row.
    ''' </summary>
    Public Function Save(ByRef pCnt As FitsConnection) As Boolean
        '-1:無資料
        If RecStatus = RecordStatus.Empty Then Return True

        '3:表示刪除,欄位值rno為key
        If RecStatus = RecordStatus.Delete Then
            If mTableName = "" Then
                Return False
            End If
            Return pCnt.DelByRNo(mTableName, RNo)
        End If

        '1:新增
        If RNo = 0 Then
            Return AddNew(pCnt)
        End If

        '2:資料存在,更新資料
        If RecStatus = RecordStatus.AddNew Then
            Return AddNew(pCnt)
        Else
            Return Update(pCnt)
        End If
    End Function 'Save
    ''' <summary>
    ''' Runs a delete directly, without looking at RecStatus or changing it. A record that CanDelete
    ''' rejects returns True with nothing executed, and success needs at least one affected row.
    ''' Errors are logged with the SQL and give False.
    ''' </summary>
    Public Function Delete(ByVal pCnt As FitsConnection) As Boolean
        Dim lRno As Long = RNo
        If CanDelete = False Then
            Return True
        End If
        Dim lsSql As String

        lsSql = "delete from " & mTableName & " where rno =  " & lRno
        Dim piAffected As Integer = 0
        Try
            pCnt.Execute(lsSql, piAffected)

            If piAffected > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            WriteErr(ex, "", lsSql)
            Return False
        End Try
    End Function 'Delete
    ReadOnly Property CanDelete() As Boolean
        Get
            If RNo > 0 AndAlso mTableName <> "" Then
                Return True
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Returns an empty string for empty or unparsable input. Otherwise a trimmed value longer than
    ''' 10 characters keeps its time as yyyy-MM-dd HH:mm:ss, and a shorter one gives yyyy-MM-dd
    ''' only.
    ''' </summary>
    Private Function FormatDate(ByVal psDate As String) As String
        If psDate = "" Then Return ""
        If IsDate(psDate) = False Then Return ""
        psDate = psDate.Trim

        Dim i As Integer = psDate.Length()

        Dim dat As Date = CVDate(psDate)

        If i > 10 Then
            Return Format(dat, "yyyy-MM-dd HH:mm:ss")
        End If

        Return Format(dat, "yyyy-MM-dd")
    End Function
End Class
