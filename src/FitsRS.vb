Option Compare Text
Imports System.IO
Imports System.Text

''' <summary>
''' A result set read whole from the database: its rows are kept in memory and walked both ways.
''' Field names are matched without regard to case (PostgreSQL returns them in lower case).
''' </summary>
Public Class FitsRS
    Implements IRecordSetBase

    ''' <summary>
    ''' Names, types and row values run in parallel: index i of msNames, of moTypes and of each row
    ''' array describes the same column.
    ''' </summary>
    Private msNames As New List(Of String)
    Private moTypes As New List(Of Type)
    Private moRows As New List(Of Object())
    ''' <summary>
    ''' The current row; -1 and the row count are the positions off either end, and both read as
    ''' EOF.
    ''' </summary>
    Private miPos As Integer = 0

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Every row is read here, so the reader can be closed right after and the set walked both
    ''' ways; the whole result stays in memory.
    ''' </summary>
    Public Sub New(ByVal pReader As System.Data.Common.DbDataReader)
        Dim i As Integer
        For i = 0 To pReader.FieldCount - 1
            msNames.Add(pReader.GetName(i))
            moTypes.Add(pReader.GetFieldType(i))
        Next
        Do While pReader.Read()
            ' A fresh array for each row, because GetValues fills the array it is given and a
            ' shared one would leave every row holding the last row's values.
            Dim la(pReader.FieldCount - 1) As Object
            pReader.GetValues(la)
            moRows.Add(la)
        Loop
    End Sub

    Private Function ValueText(ByVal pv As Object) As String
        If pv Is Nothing OrElse IsDBNull(pv) Then Return ""
        If TypeOf pv Is Date Then Return DateText(CDate(pv))
        ' Booleans become "1" or "0"; dates go through DateText, so a date with no time gives only
        ' YYYY/MM/DD.
        If TypeOf pv Is Boolean Then Return IIf(CBool(pv), "1", "0")
        ' The invariant culture keeps the decimal point a period, e.g. 1234.5 reads 1234.5
        ' whatever the machine's settings.
        Return Convert.ToString(pv, Globalization.CultureInfo.InvariantCulture)
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As String Implements IRecordSetBase.Item
        Get
            ' Off either end the result is "" and no error, so an empty value and a missing row
            ' look the same.
            If EOF Then Return ""
            Return ValueText(moRows(miPos)(Index))
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal FieldName As String) As String Implements IRecordSetBase.Item
        Get
            Dim i As Integer = IndexOf(FieldName)
            ' An unknown name throws, while an index read off either end does not; IndexOf tells
            ' beforehand whether the name is there.
            If i < 0 Then Throw New ArgumentException("field not found: " & FieldName)
            Return Item(i)
        End Get
    End Property

    Public ReadOnly Property Value(ByVal FieldName As String) As String
        Get
            Return Item(FieldName)
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean Implements IRecordSetBase.EOF
        Get
            Return miPos < 0 OrElse miPos >= moRows.Count
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IRecordSetBase.MoveNext
        ' It stops at the row count, so a MovePrevious from there comes back to the last row.
        If miPos < moRows.Count Then miPos += 1
        Return Not EOF
    End Function

    Public Function MovePrevious() As Boolean Implements IRecordSetBase.MovePrevious
        ' It stops at -1, so a MoveNext from there lands on row 0.
        If miPos >= 0 Then miPos -= 1
        Return Not EOF
    End Function

    Public Function MoveLast() As Boolean Implements IRecordSetBase.MoveLast
        ' On an empty set this gives -1, which reads as EOF.
        miPos = moRows.Count - 1
        Return Not EOF
    End Function

    Public Function MoveFirst() As Boolean Implements IRecordSetBase.MoveFirst
        miPos = 0
        Return Not EOF
    End Function

    Public ReadOnly Property FieldCount() As Integer Implements IRecordSetBase.FieldCount
        Get
            Return msNames.Count
        End Get
    End Property

    Public ReadOnly Property FieldName(ByVal Index As Integer) As String
        Get
            Return msNames(Index)
        End Get
    End Property

    Public ReadOnly Property DataType(ByVal Index As Integer) As FitsDataType Implements IRecordSetBase.DataType
        Get
            ' Booleans, GUIDs, byte arrays and other types not listed give Unknown.
            Select Case Type.GetTypeCode(moTypes(Index))
                Case TypeCode.String, TypeCode.Char
                    Return FitsDataType.Text
                Case TypeCode.DateTime
                    Return FitsDataType.DateTime
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64,
                     TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return FitsDataType.Numeric
            End Select
            Return FitsDataType.Unknown
        End Get
    End Property

    Public ReadOnly Property IndexOf(ByVal psFieldName As String) As Integer Implements IRecordSetBase.IndexOf
        Get
            For i As Integer = 0 To msNames.Count - 1
                ' Compared without regard to case; when two columns share a name, the first one is
                ' found.
                If String.Compare(msNames(i), psFieldName, True) = 0 Then Return i
            Next
            Return -1
        End Get
    End Property

    ''' <summary>True when the statement gave no row at all.</summary>
    Public ReadOnly Property IsNull() As Boolean Implements IRecordSetBase.IsNull
        Get
            ' The current position plays no part: a set walked to its end is still not IsNull.
            Return moRows.Count = 0
        End Get
    End Property

    Public Sub Close()
        ' Names and types stay, so FieldCount and IndexOf still work after Close.
        moRows.Clear()
        miPos = 0
    End Sub

    Public Function WriteToFile(ByVal psFileName As String, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False, Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As Boolean Implements IRecordSetBase.WriteToFile
        Return WriteToFile(psFileName, Encoding.UTF8, psTableName, pbAppend, pbQuot, psSeparator)
    End Function

    ''' <summary>
    ''' Writes the rows from the current one on, a line each; with a table name, a first line of
    ''' the field names heads them.
    ''' </summary>
    Public Function WriteToFile(ByVal psFileName As String, ByVal pEncoding As System.Text.Encoding, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False, Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As Boolean Implements IRecordSetBase.WriteToFile
        Try
            Using writer As New StreamWriter(psFileName, pbAppend, pEncoding)
                ' The table name is only tested for being non-empty; the header is the field
                ' names, never quoted, whatever pbQuot says.
                If psTableName <> "" Then writer.WriteLine(String.Join(psSeparator, msNames))
                Do Until EOF
                    ' Starts at the current row and leaves the set at its end; call MoveFirst
                    ' beforehand to write every row.
                    writer.WriteLine(WriteToLine(pbQuot, psSeparator))
                    MoveNext()
                Loop
            End Using
            Return True
        Catch ex As Exception
            WriteErr(ex, "WriteToFile", psFileName)
            Return False
        End Try
    End Function

    Public Function WriteToLine(Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As String Implements IRecordSetBase.WriteToLine
        Dim lsLine As New StringBuilder
        For i As Integer = 0 To FieldCount - 1
            If i > 0 Then lsLine.Append(psSeparator)
            If pbQuot Then
                ' Inner quotes are doubled, so the value a"b is written "a""b".
                lsLine.Append("""" & Item(i).Replace("""", """""") & """")
            Else
                lsLine.Append(Item(i))
            End If
        Next
        Return lsLine.ToString
    End Function

    Public Function WriteToCSV(ByVal psFileName As String, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False) As Boolean Implements IRecordSetBase.WriteToCSV
        Return WriteToFile(psFileName, psTableName, pbAppend, True, ",")
    End Function
End Class
