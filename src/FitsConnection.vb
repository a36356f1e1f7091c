Option Compare Text
Imports Npgsql

''' <summary>
''' The program's database connection, on PostgreSQL through Npgsql. A connection string that
''' can't be opened leaves IsOpen False and is logged.
''' </summary>
Public Class FitsConnection
    Implements IConnection

    Private mCnt As NpgsqlConnection
    Private msCntStr As String
    Private mbOpen As Boolean
    Private mDscp As DBType = DBType.Unknow

    ''' <summary>The statement that Execute runs when it is given none.</summary>
    Public Property SQL As String = ""

    Public Sub New(ByVal psCntStr As String)
        msCntStr = psCntStr
        Try
            mCnt = New NpgsqlConnection(psCntStr)
            mCnt.Open()
            mbOpen = True
            mDscp = DBType.Postgres
        Catch ex As Exception
            mbOpen = False
            WriteErr(ex, "FitsConnection", psCntStr)
        End Try
    End Sub

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return mbOpen
        End Get
    End Property

    Public ReadOnly Property ConnectionString As String
        Get
            Return msCntStr
        End Get
    End Property

    Public ReadOnly Property Dscp As DBType
        Get
            Return mDscp
        End Get
    End Property

    ''' <summary>
    ''' Runs psSQL (or SQL when it is empty) and returns its rows; piRecAffected gets the count of
    ''' rows a statement changed. A failing statement is logged and gives an empty result with
    ''' piRecAffected -1.
    ''' </summary>
    Public Function Execute(Optional ByVal psSQL As String = "", Optional ByRef piRecAffected As Integer = 0) As FitsRS
        If psSQL = "" Then psSQL = SQL
        piRecAffected = 0
        If Not mbOpen Then
            piRecAffected = -1
            WriteLog("DB not open: " & psSQL)
            Return New FitsRS()
        End If
        Try
            Using cmd As New NpgsqlCommand(psSQL, mCnt)
                Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                    Dim rs As New FitsRS(rdr)
                    rdr.Close()
                    piRecAffected = rdr.RecordsAffected
                    Return rs
                End Using
            End Using
        Catch ex As Exception
            piRecAffected = -1
            WriteErr(ex, "Execute", psSQL)
            Return New FitsRS()
        End Try
    End Function

    ''' <summary>Runs psSQL with its values as the parameters @p0, @p1 ... in order.</summary>
    Public Function Query(ByVal psSQL As String, ParamArray pvParams() As Object) As FitsRS
        If Not mbOpen Then Return New FitsRS()
        Try
            Using cmd As New NpgsqlCommand(psSQL, mCnt)
                For i As Integer = 0 To pvParams.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, If(pvParams(i), DBNull.Value))
                Next
                Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                    Return New FitsRS(rdr)
                End Using
            End Using
        Catch ex As Exception
            WriteErr(ex, "Query", psSQL)
            Return New FitsRS()
        End Try
    End Function

    Private Function IConnection_Execute(Optional ByVal psSQL As String = "", Optional ByRef piRecAffected As Integer = 0) As IRecordSetBase Implements IConnection.Execute
        Return Execute(psSQL, piRecAffected)
    End Function

    ''' <summary>The quoted literal a date column compares with: 'YYYY/MM/DD' (with the time when given).</summary>
    Public Function QuotDate(ByVal pvDate As Object) As String
        If TypeOf pvDate Is Date Then pvDate = CDate(pvDate).ToString("yyyy/MM/dd HH:mm:ss")
        Dim ls As String = Trim(pvDate & "")
        If ls.Length = 8 AndAlso IsNumeric(ls) Then ls = ls.Substring(0, 4) & "/" & ls.Substring(4, 2) & "/" & ls.Substring(6, 2)
        If IsDate(ls) Then
            Dim ld As Date = CDate(ls)
            If ld.TimeOfDay.Ticks = 0 Then Return "'" & ld.ToString("yyyy/MM/dd") & "'"
            Return "'" & ld.ToString("yyyy/MM/dd HH:mm:ss") & "'"
        End If
        Return QuotStr(ls, False)
    End Function

    ''' <summary>Reads a value of the param table; False when the name is not there.</summary>
    Public Function GetParamValue(ByVal psName As String, ByRef pvValue As Object) As Boolean
        Dim rs As FitsRS = Query("select ParamValue from xxParam where ParamName = @p0", psName)
        If rs.EOF Then Return False
        pvValue = rs(0)
        Return True
    End Function

    Public Function TableExists(ByVal psTable As String) As Boolean
        Return Not Query("select table_name from information_schema.tables where lower(table_name) = lower(@p0)", psTable).EOF
    End Function

    ''' <summary>Deletes the row of psTable whose rno is plRNo; True when one was deleted.</summary>
    Public Function DelByRNo(ByVal psTable As String, ByVal plRNo As Long) As Boolean
        If Not mbOpen Then Return False
        Try
            Using cmd As New NpgsqlCommand("delete from " & psTable & " where rno = @rno", mCnt)
                cmd.Parameters.AddWithValue("rno", plRNo)
                Return cmd.ExecuteNonQuery() > 0
            End Using
        Catch ex As Exception
            WriteErr(ex, "DelByRNo", psTable)
            Return False
        End Try
    End Function
End Class
