' Stand-in for ComponentOne's C1.Win.C1FlexGrid.Classic (C1FlexGridClassic), which no registry
' serves: a control that holds its cells and paints them as a grid. Designer-only settings are kept.
Namespace C1.Win.C1FlexGrid
    Public Enum VisualStyle
        Custom = 0
        System = 1
        Office2007Blue = 2
        Office2010Blue = 5
    End Enum
End Namespace

Namespace C1.Win.C1FlexGrid.Classic
    Public Enum SelModeSettings
        flexSelectionFree = 0
        flexSelectionByRow = 1
        flexSelectionByColumn = 2
        ByRow = 1
    End Enum
    Public Enum ExplorerBarSettings
        None = 0
        Sort = 1
    End Enum
    Public Enum EditableSettings
        None = 0
        Editable = 1
    End Enum

    Public Class GridColumn
        Public Property Name As String = ""
        Public Property Width As Integer = 80
        Public Property Caption As String = ""
    End Class

    Public Class C1FlexGridClassic
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Private mCells As New List(Of List(Of Object))
        Private mCols As New List(Of GridColumn)
        Private miFixedRows As Integer = 1

        Public Sub New()
            DoubleBuffered = True
            Cols = 2
            Rows = 1
        End Sub

        Public Property Rows As Integer
            Get
                Return mCells.Count
            End Get
            Set(ByVal value As Integer)
                Do While mCells.Count > value
                    mCells.RemoveAt(mCells.Count - 1)
                Loop
                Do While mCells.Count < value
                    Dim lRow As New List(Of Object)
                    For j As Integer = 1 To mCols.Count
                        lRow.Add("")
                    Next
                    mCells.Add(lRow)
                Loop
                Invalidate()
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return mCols.Count
            End Get
            Set(ByVal value As Integer)
                Do While mCols.Count > value
                    mCols.RemoveAt(mCols.Count - 1)
                    For Each lRow In mCells
                        lRow.RemoveAt(lRow.Count - 1)
                    Next
                Loop
                Do While mCols.Count < value
                    mCols.Add(New GridColumn)
                    For Each lRow In mCells
                        lRow.Add("")
                    Next
                Loop
                Invalidate()
            End Set
        End Property

        Public Property FixedRows As Integer
            Get
                Return miFixedRows
            End Get
            Set(ByVal value As Integer)
                miFixedRows = value
                If Rows < value Then Rows = value
            End Set
        End Property

        Public Property FixedCols As Integer

        Default Public Property Item(ByVal piRow As Integer, ByVal piCol As Integer) As Object
            Get
                Return mCells(piRow)(piCol)
            End Get
            Set(ByVal value As Object)
                mCells(piRow)(piCol) = value
                Invalidate()
            End Set
        End Property

        Public ReadOnly Property ColumnCollection As List(Of GridColumn)
            Get
                Return mCols
            End Get
        End Property

        ''' <summary>Adds a row at the end, its cells taken from the tab-separated text.</summary>
        Public Sub AddItem(ByVal psItem As String)
            Rows = Rows + 1
            Dim la() As String = Split(psItem, vbTab)
            For j As Integer = 0 To Math.Min(la.Length, Cols) - 1
                mCells(Rows - 1)(j) = la(j)
            Next
        End Sub

        ''' <summary>Column headers from "a|b|c": the first fixed row gets them, the grid the columns.</summary>
        Public Property FormatString As String
            Get
                Return String.Join("|", mCols.ConvertAll(Function(c) c.Caption))
            End Get
            Set(ByVal value As String)
                ' ComponentOne's FormatString reads a leading <, ^ or > in each part as that
                ' column's alignment, but here every part, marks included, becomes the caption and
                ' first-row text as it stands.
                Dim la() As String = Split(value, "|")
                Cols = la.Length
                If Rows < 1 Then Rows = 1
                For j As Integer = 0 To la.Length - 1
                    mCols(j).Caption = la(j)
                    mCells(0)(j) = la(j)
                Next
            End Set
        End Property

        ''' <summary>Widens the columns piCol1 to piCol2 (to the last when negative) to their longest text.</summary>
        Public Shadows Sub AutoSize(ByVal piCol1 As Integer, Optional ByVal piCol2 As Integer = -1)
            If piCol2 < 0 OrElse piCol2 >= Cols Then piCol2 = Cols - 1
            For j As Integer = piCol1 To piCol2
                Dim liWidth As Integer = 20
                For Each lRow In mCells
                    liWidth = Math.Max(liWidth, TextRenderer.MeasureText(lRow(j) & "", Font).Width + 8)
                Next
                mCols(j).Width = liWidth
            Next
            Invalidate()
        End Sub

        ''' <summary>Designer layout: the first number is the count of columns, the second of fixed columns.</summary>
        Public Property ColumnInfo As String
            Get
                Return Cols & "," & FixedCols
            End Get
            Set(ByVal value As String)
                Dim la() As String = Split(value, ",")
                If la.Length > 1 AndAlso IsNumeric(la(0)) Then
                    Cols = CInt(la(0))
                    FixedCols = CInt(la(1))
                End If
            End Set
        End Property

        ''' <summary>
        ''' These settings are only stored: this stub draws no outline tree, stretches no last
        ''' column, and offers no editing, explorer-bar sorting, row selection or scroll bars, all
        ''' of which the ComponentOne grid provides through them.
        ''' </summary>
        Public Property StyleInfo As String = ""
        Public Property ExtendLastCol As Boolean
        Public Property GridColorFixed As Color = SystemColors.ControlDark
        Public Property NodeClosedPicture As Image
        Public Property NodeOpenPicture As Image
        Public Property OutlineCol As Integer = -1
        Public Property RowHeightMin As Integer = 20
        Public Property SelectionMode As SelModeSettings
        Public Property TreeColor As Color = Color.DarkGray
        Public Property VisualStyle As C1.Win.C1FlexGrid.VisualStyle
        Public Property ScrollBars As ScrollBars = ScrollBars.Both
        Public Property ExplorerBar As ExplorerBarSettings
        Public Property Editable As EditableSettings

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.Clear(BackColor)
            Dim liH As Integer = Math.Max(RowHeightMin, Font.Height + 4)
            Dim y As Integer = 0
            For i As Integer = 0 To Rows - 1
                Dim x As Integer = 0
                For j As Integer = 0 To Cols - 1
                    Dim r As New Rectangle(x, y, mCols(j).Width, liH)
                    ' Only fixed rows get the shaded header look here, and fixed columns are
                    ' painted as body cells, unlike in ComponentOne's grid; rows below the
                    ' control's height are never shown, since nothing scrolls.
                    If i < FixedRows Then e.Graphics.FillRectangle(SystemBrushes.Control, r)
                    e.Graphics.DrawRectangle(SystemPens.ControlDark, r)
                    TextRenderer.DrawText(e.Graphics, mCells(i)(j) & "", Font, r, ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
                    x += mCols(j).Width
                Next
                y += liH
                If y > Height Then Exit For
            Next
        End Sub
    End Class
End Namespace
