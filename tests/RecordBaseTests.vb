Imports C1.Win.C1FlexGrid.Classic

''' <summary>A record of xxAPLog, as a caller of RecordBase defines one.</summary>
Public Class APLogRecord
    Inherits RecordBase

    Public Sub New()
        mTableName = "xxAPLog"
    End Sub

    Public Sub New(ByVal pRS As ADODB.Recordset)
        MyBase.New(pRS)
        ' This is set after the base constructor has copied the recordset's fields.
        mTableName = "xxAPLog"
    End Sub

    Public Overrides Function AddNew(ByRef pCnt As FitsConnection) As Boolean
        ' With returning RNo, the query gives back a row only when the insert happened, so Not EOF
        ' is True exactly on success; @p0 and @p1 take the values in the order passed.
        Return Not pCnt.Query("insert into xxAPLog (ProgID, LogMsg) values (@p0, @p1) returning RNo", Item("ProgID"), Item("LogMsg")).EOF
    End Function

    Public Overrides Function Update(ByVal pCnt As FitsConnection) As Boolean
        ' When no row has this RNo the update returns no row, so Update reports False.
        Return Not pCnt.Query("update xxAPLog set LogMsg = @p0 where RNo = @p1 returning RNo", Item("LogMsg"), RNo).EOF
    End Function

    Public Overrides Function AddNew(ByRef pCnt As ADODB.Connection) As Boolean
        Return False
    End Function

    Public Overrides Function Update(ByVal pCnt As ADODB.Connection) As Boolean
        Return False
    End Function
End Class

''' <summary>RecordBase's saving, deleting, grid loading and ADODB constructor.</summary>
Public Class RecordBaseTests
    Public Sub New()
        Init()
        Clear("xxAPLog")
    End Sub

    Private Function Msgs() As String
        ' Ordering by RNo joins the messages in insert order, and the result is empty when the
        ' table is empty.
        Dim rs As FitsRS = goFC.Execute("select LogMsg from xxAPLog order by RNo")
        Dim ls As New List(Of String)
        Do Until rs.EOF
            ls.Add(rs("LogMsg"))
            rs.MoveNext()
        Loop
        Return String.Join(",", ls)
    End Function

    Private Function Stored(ByVal psMsg As String) As APLogRecord
        Dim rs As FitsRS = goFC.Query("select RNo, LogMsg from xxAPLog where LogMsg = @p0", psMsg)
        Dim rec As New APLogRecord
        rec("RNo") = rs("RNo")
        rec("LogMsg") = rs("LogMsg")
        ' Marking the record Original makes the next field change move it to Update, as the test
        ' checks.
        rec.RecStatus = RecordStatus.Original
        Return rec
    End Function

    <Fact>
    Public Sub SaveAddsUpdatesAndDeletesByStatus()
        Dim rec As New APLogRecord
        ' A new record with no fields saves True and inserts nothing.
        Assert.True(rec.Save(goFC))
        Assert.Equal("", Msgs())
        rec("ProgID") = "T" : rec("LogMsg") = "new"
        Assert.Equal(RecordStatus.AddNew, rec.RecStatus)
        Assert.True(rec.Save(goFC))
        Assert.Equal("new", Msgs())

        Dim lStored As APLogRecord = Stored("new")
        lStored("LogMsg") = "changed"
        Assert.Equal(RecordStatus.Update, lStored.RecStatus)
        Assert.True(lStored.Save(goFC))
        Assert.Equal("changed", Msgs())

        ' Setting Delete makes Save remove the row; once the row is gone, the same record's Save
        ' reports False.
        lStored.RecStatus = RecordStatus.Delete
        Assert.True(lStored.Save(goFC))
        Assert.Equal("", Msgs())
        Assert.False(lStored.Save(goFC))
    End Sub

    <Fact>
    Public Sub DeleteByRNo()
        Dim rec As New APLogRecord
        rec("LogMsg") = "a" : rec.Save(goFC)
        rec = New APLogRecord
        rec("LogMsg") = "b" : rec.Save(goFC)
        ' A record with no RNo deletes nothing, yet Delete returns True; row b is still there
        ' afterwards.
        Assert.True(New APLogRecord().Delete(goFC))
        Assert.True(Stored("a").Delete(goFC))
        Assert.Equal("b", Msgs())
        Dim lGone As APLogRecord = Stored("b")
        lGone.Delete(goFC)
        ' Deleting a row that is already gone returns False.
        Assert.False(lGone.Delete(goFC))
    End Sub

    <Fact>
    Public Sub LoadFGFillsTheNamedColumnsAndTheADODBConstructorFormats()
        ' The recordset is built in memory with no connection, one typed field per case the
        ' constructor formats.
        Dim rs As New ADODB.Recordset
        rs.Fields.Append("RNo", ADODB.DataTypeEnum.adInteger)
        rs.Fields.Append("LogMsg", ADODB.DataTypeEnum.adVarChar)
        rs.Fields.Append("FileDate", ADODB.DataTypeEnum.adDBTimeStamp)
        rs.Fields.Append("Amt", ADODB.DataTypeEnum.adCurrency)
        rs.AddNew()
        rs.Fields("RNo").Value = 7
        rs.Fields("LogMsg").Value = "x"
        rs.Fields("FileDate").Value = "2026/11/20 13:05:09"
        rs.Fields("Amt").Value = "12.50"
        rs.MoveFirst()
        ' The constructor copies the current row and marks it Original. It formats a timestamp as
        ' yyyy-MM-dd HH:mm:ss and a currency without trailing zeros (12.50 becomes "12.5"), and
        ' looks field names up ignoring case.
        Dim rec As New APLogRecord(rs)
        Assert.Equal(RecordStatus.Original, rec.RecStatus)
        Assert.Equal("2026-11-20 13:05:09", rec("filedate"))
        Assert.Equal("12.5", rec("Amt"))

        Dim fg As New C1FlexGridClassic
        fg.Cols = 3
        fg.ColumnCollection(0).Name = "LogMsg"
        fg.ColumnCollection(1).Name = "RNo"
        fg.ColumnCollection(2).Name = "None"
        fg.AddItem("old")
        ' LoadFG fills grid columns by their Name, not by position: LogMsg goes to column 0 and
        ' RNo to column 1, while the column named None matches no field and stays empty.
        RecordBase.LoadFG(fg, New List(Of RecordBase) From {rec, rec})
        Assert.Equal(3, fg.Rows)
        Assert.Equal("x", fg(2, 0))
        Assert.Equal("7", fg(2, 1))
        Assert.Equal("", fg(2, 2))

        ' Past the last row the record is empty, and saving it inserts nothing.
        rs.MoveNext()
        Assert.True(New APLogRecord(rs).Save(goFC))
        ' count(*) comes back and is compared as the text "0".
        Assert.Equal("0", goFC.Execute("select count(*) from xxAPLog")(0))
    End Sub
End Class

''' <summary>CServMO.StopServ with no server started: the error is logged, not thrown.</summary>
Public Class CServMOTests
    <Fact>
    Public Sub StopServLogsItsError()
        Init()
        Call New CServMO().StopServ()
        Assert.Contains("StopServer", File.ReadAllText(gERRFile))
    End Sub
End Class
