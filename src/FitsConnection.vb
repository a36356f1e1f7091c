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
        If Not mbOpen Then WriteLog("DB not open: " & psSQL)
        Return Run(psSQL, {}, piRecAffected)
    End Function

    ''' <summary>Runs psSQL with its values as the parameters @p0, @p1 ... in order.</summary>
    Public Function Query(ByVal psSQL As String, ParamArray pvParams() As Object) As FitsRS
        Return Run(psSQL, pvParams, 0)
    End Function

    ''' <summary>Runs psSQL with the parameters @p0, @p1 ...; a failure is logged and gives no rows and piRecAffected -1.</summary>
    Private Function Run(ByVal psSQL As String, ByVal pvParams() As Object, ByRef piRecAffected As Integer) As FitsRS
        piRecAffected = -1
        If Not mbOpen Then Return New FitsRS()
        Try
            Using cmd As New NpgsqlCommand(psSQL, mCnt)
                For i As Integer = 0 To pvParams.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, If(pvParams(i), DBNull.Value))
                Next
                Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                    Dim rs As New FitsRS(rdr)
                    rdr.Close()
                    piRecAffected = rdr.RecordsAffected
                    Return rs
                End Using
            End Using
        Catch ex As Exception
            WriteErr(ex, "Execute", psSQL)
            Return New FitsRS()
        End Try
    End Function

    Private Function IConnection_Execute(Optional ByVal psSQL As String = "", Optional ByRef piRecAffected As Integer = 0) As IRecordSetBase Implements IConnection.Execute
        Return Execute(psSQL, piRecAffected)
    End Function

    ''' <summary>The quoted literal a date column compares with: 'YYYY/MM/DD' (with the time when given).</summary>
    Public Function QuotDate(ByVal pvDate As Object) As String
        If TypeOf pvDate Is Date Then Return "'" & DateText(CDate(pvDate)) & "'"
        Dim ls As String = DateNorm(pvDate)
        If IsDate(ls) Then Return "'" & DateText(CDate(ls)) & "'"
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
        Dim liAffected As Integer
        Run("delete from " & psTable & " where rno = @p0", {plRNo}, liAffected)
        Return liAffected > 0
    End Function
End Class
