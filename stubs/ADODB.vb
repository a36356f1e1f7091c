' Stand-in for ADODB (Microsoft ActiveX Data Objects, COM), which is not to be had here: a
' Recordset holds its fields and rows in memory, so that RecordBase's constructor can be fed.
Namespace ADODB
    Public Enum DataTypeEnum
        adEmpty = 0
        adInteger = 3
        adCurrency = 6
        adDate = 7
        adDecimal = 14
        adFileTime = 64
        adDBTimeStamp = 135
        adNumeric = 131
        adVarChar = 200
    End Enum

    ''' <summary>The connection type RecordBase's AddNew and Update take; its subclasses use it.</summary>
    Public Class Connection
        Public Property ConnectionString As String = ""
    End Class

    Public Class Field
        Friend moRS As Recordset
        Friend miIndex As Integer
        Public Property Name As String
        Public Property Type As DataTypeEnum

        ''' <summary>The field's value in the current row.</summary>
        Public Property Value As Object
            Get
                Return moRS.moRows(moRS.miPos)(miIndex)
            End Get
            Set(ByVal v As Object)
                moRS.moRows(moRS.miPos)(miIndex) = v
            End Set
        End Property
    End Class

    Public Class Fields
        Private moRS As Recordset
        Private moList As New List(Of Field)
        Friend Sub New(ByVal poRS As Recordset)
            moRS = poRS
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return moList.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal pvIndex As Object) As Field
            Get
                If TypeOf pvIndex Is String Then Return moList.Find(Function(f) String.Compare(f.Name, CStr(pvIndex), True) = 0)
                Return moList(CInt(pvIndex))
            End Get
        End Property
        Public Sub Append(ByVal psName As String, ByVal pType As DataTypeEnum)
            moList.Add(New Field With {.Name = psName, .Type = pType, .moRS = moRS, .miIndex = moList.Count})
        End Sub
    End Class

    Public Class Recordset
        Friend moRows As New List(Of Object())
        Friend miPos As Integer
        Public ReadOnly Property Fields As Fields

        Public Sub New()
            Fields = New Fields(Me)
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return miPos >= moRows.Count
            End Get
        End Property

        ''' <summary>Adds an empty row and makes it the current one.</summary>
        Public Sub AddNew()
            moRows.Add(New Object(Fields.Count - 1) {})
            miPos = moRows.Count - 1
        End Sub
        Public Sub MoveFirst()
            miPos = 0
        End Sub
        Public Sub MoveNext()
            If miPos < moRows.Count Then miPos += 1
        End Sub
    End Class
End Namespace
