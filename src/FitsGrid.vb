Imports C1.Win.C1FlexGrid.Classic

''' <summary>Sets up a C1FlexGridClassic and loads it from a statement.</summary>
Public Class FitsGrid
    ''' <summary>
    ''' The wrapped grid; each property reads and writes it directly, so the wrapper holds no state
    ''' of its own.
    ''' </summary>
    Private mGrid As C1FlexGridClassic

    ''' <summary>
    ''' The grid must not be Nothing, because every member uses it without a check.
    ''' </summary>
    Public Sub New(ByVal pGrid As C1FlexGridClassic)
        mGrid = pGrid
    End Sub

    Public Property FormatString As String
        Get
            Return mGrid.FormatString
        End Get
        Set(ByVal value As String)
            mGrid.FormatString = value
        End Set
    End Property

    Public Property ExplorerBar As ExplorerBarSettings
        Get
            Return mGrid.ExplorerBar
        End Get
        Set(ByVal value As ExplorerBarSettings)
            mGrid.ExplorerBar = value
        End Set
    End Property

    Public Property SelectionMode As SelModeSettings
        Get
            Return mGrid.SelectionMode
        End Get
        Set(ByVal value As SelModeSettings)
            mGrid.SelectionMode = value
        End Set
    End Property

    Public Property Editable As EditableSettings
        Get
            Return mGrid.Editable
        End Get
        Set(ByVal value As EditableSettings)
            mGrid.Editable = value
        End Set
    End Property

    Public Sub LoadFG(ByVal psSQL As String)
        ' Goes through the shared FGLoad, which runs the statement on goFC, drops the rows below
        ' the fixed rows and fills only as many columns as both the grid and the result have.
        FGLoad(mGrid, psSQL)
    End Sub

    Public Sub AutoSize(ByVal piCol1 As Integer, Optional ByVal piCol2 As Integer = -1)
        mGrid.AutoSize(piCol1, piCol2)
    End Sub
End Class
