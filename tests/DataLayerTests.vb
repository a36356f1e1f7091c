''' <summary>FitsConnection and FitsRS on the local PostgreSQL, through IConnection and IRecordSetBase.</summary>
Public Class DataLayerTests
    ''' <summary>
    ''' The constructor runs before every test, so each test starts from exactly three PayType rows
    ''' (codes 1 to 3) and one WriteSlip param.
    ''' </summary>
    Public Sub New()
        Init()
        Clear("xxCode", "xxParam")
        Exec("insert into xxCode (CodeType, Code, Dscp) values ('PayType', '1', '信用卡'), ('PayType', '2', '簽帳'), ('PayType', '3', 'Line Pay')",
             "insert into xxParam (ParamName, ParamValue) values ('WriteSlip', 'Y')")
    End Sub

    <Fact>
    Public Sub QueryWalksRowsBothWaysWithNamesInAnyCase()
        Dim cnt As IConnection = goFC
        Dim rs As IRecordSetBase = cnt.Execute("select Code, Dscp from xxCode where CodeType = 'PayType' order by Code")
        Assert.Equal(2, rs.FieldCount)
        ' IndexOf is zero-based and ignores case, so "DSCP" finds the second column, 1.
        Assert.Equal(1, rs.IndexOf("DSCP"))
        Assert.Equal("1", rs("CODE"))
        Assert.True(rs.MoveNext())
        Assert.Equal("簽帳", rs("Dscp"))
        Assert.True(rs.MoveLast())
        Assert.Equal("Line Pay", rs(1))
        ' MoveNext past the last row returns False and leaves EOF True; MovePrevious then steps
        ' back onto code 3.
        Assert.False(rs.MoveNext())
        Assert.True(rs.EOF)
        Assert.True(rs.MovePrevious())
        Assert.Equal("3", rs("code"))
        rs.MoveFirst()
        Assert.Equal("1", rs(0))
        Assert.Equal(FitsDataType.Text, rs.DataType(0))
    End Sub

    <Fact>
    Public Sub EmptyResultAndFailingStatement()
        Dim cnt As IConnection = goFC
        Dim rs As IRecordSetBase = cnt.Execute("select Code from xxCode where CodeType = 'NONE'")
        Assert.True(rs.EOF)
        Assert.True(rs.IsNull)
        Dim li As Integer
        ' A failing statement does not throw: it returns a recordset at EOF, sets the count to −1
        ' and writes the error text to gERRFile.
        rs = cnt.Execute("select NoSuchColumn from xxCode", li)
        Assert.True(rs.EOF)
        Assert.Equal(-1, li)
        Assert.Contains("NoSuchColumn", File.ReadAllText(gERRFile), StringComparison.OrdinalIgnoreCase)
        ' For an update, the count is the number of rows changed: here the three PayType rows.
        cnt.Execute("update xxCode set Remark = 'x' where CodeType = 'PayType'", li)
        Assert.Equal(3, li)
    End Sub

    <Fact>
    Public Sub WriteToCSVReadsBack()
        Dim lsFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "autobak_paytype.csv")
        Dim rs As IRecordSetBase = goFC.Execute("select Code, Dscp from xxCode order by Code")
        Assert.True(rs.WriteToCSV(lsFile, "xxCode"))
        Dim la() As String = File.ReadAllLines(lsFile)
        ' The header holds the column names lowercase, as PostgreSQL returns unquoted identifiers,
        ' while every value is written in double quotes.
        Assert.Equal({"code,dscp", """1"",""信用卡""", """2"",""簽帳""", """3"",""Line Pay"""}, la)
    End Sub

    <Fact>
    Public Sub GetParamValueOfNamePresentAndMissing()
        Dim lv As Object = ""
        Assert.True(goFC.GetParamValue("WriteSlip", lv))
        Assert.Equal("Y", lv)
        lv = "old"
        ' A missing name returns False and leaves the ByRef value as it was.
        Assert.False(goFC.GetParamValue("NoSuchParam", lv))
        Assert.Equal("old", lv)
    End Sub
End Class
