''' <summary>
''' Declares the data-access contract: an IConnection runs SQL through Execute and returns an
''' IRecordSetBase. That is a row cursor whose fields read as strings by index or by name, and whose
''' rows can be exported as delimited text.
''' </summary>
Public Interface IConnection
    ''' <summary>
    ''' piRecAffected is ByRef so the caller receives the count of affected rows, as
    ''' RecordBase.Delete reads it.
    ''' </summary>
    Function Execute(Optional ByVal psSQL As String = "", Optional ByRef piRecAffected As Integer = 0) As IRecordSetBase
End Interface
Public Interface IRecordSetBase
    ''' <summary>
    ''' Two default overloads let rs(0) and rs("Name") both return a field as a String.
    ''' </summary>
    Default ReadOnly Property Item(ByVal Index As Integer) As String
    Default ReadOnly Property Item(ByVal FieldName As String) As String
    ReadOnly Property EOF() As Boolean
    Function MoveNext() As Boolean
    Function MovePrevious() As Boolean
    Function MoveLast() As Boolean
    Function MoveFirst() As Boolean
    ReadOnly Property FieldCount() As Integer
    ReadOnly Property DataType(ByVal Index As Integer) As FitsDataType
    ReadOnly Property IndexOf(ByVal psFieldName As String) As Integer
    ReadOnly Property IsNull() As Boolean
    Function WriteToFile( _
            ByVal psFileName As String, _
            Optional ByVal psTableName As String = "", _
            Optional ByVal pbAppend As Boolean = False, _
            Optional ByVal pbQuot As Boolean = True, _
            Optional ByVal psSeparator As String = "," _
            ) As Boolean
    ''' <summary>
    ''' Same export as the overload above, with an explicit text encoding; the defaults are
    ''' overwrite, quoted values and a comma separator.
    ''' </summary>
    Function WriteToFile( _
        ByVal psFileName As String, _
        ByVal pEncoding As System.Text.Encoding, _
        Optional ByVal psTableName As String = "", _
        Optional ByVal pbAppend As Boolean = False, _
        Optional ByVal pbQuot As Boolean = True, _
        Optional ByVal psSeparator As String = "," _
        ) As Boolean
    Function WriteToLine(Optional ByVal pbQuot As Boolean = True, Optional ByVal psSeparator As String = ",") As String
    Function WriteToCSV(ByVal psFileName As String, Optional ByVal psTableName As String = "", Optional ByVal pbAppend As Boolean = False) As Boolean
End Interface
