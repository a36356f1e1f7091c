' Stand-in for the VSPrinter 8 ActiveX control (AxVSPrinter8Lib.AxVSPrinter and the VSPrinter8Lib
' enums), which can't run here. It keeps every paragraph, table row, text and line it is given,
' page by page, in twips, and paints the current page. The printer is a device: PrintDoc stands in
' for it by appending the pages' text to PrintDoc.txt beside the program.
Imports System.IO
Imports System.Text

Namespace VSPrinter8Lib
    ' The reports also set TextAlign by number: 0 and 6 for the left, 7 centred, 8 at the right.
    Public Enum TextAlignSettings
        taLeftTop = 0
        taCenterTop = 1
        taRightTop = 2
        taLeftBottom = 3
        taCenterBottom = 4
        taRightBottom = 5
        taLeftMiddle = 6
        taCenterMiddle = 7
        taRightMiddle = 8
        taJustTop = 9
        taJustBottom = 10
        taJustMiddle = 11
        taLeftBaseline = 12
        taRightBaseline = 13
        taCenterBaseline = 14
    End Enum
    Public Enum TableBorderSettings
        tbNone = 0
        tbBottom = 1
        tbTop = 2
        tbTopBottom = 3
        tbBox = 4
        tbBoxRows = 6
    End Enum
    Public Enum OrientationSettings
        orPortrait = 0
        orLandscape = 1
    End Enum
End Namespace

Namespace AxVSPrinter8Lib
    ''' <summary>One thing put on a page: a text, a table row or a line.</summary>
    Public Class VspItem
        Public X As Double, Y As Double, X2 As Double, Y2 As Double
        Public Text As String = ""
        Public Cells As String()
        Public Widths As Double()
        Public Aligns As String()
        Public FontSize As Single
        Public Bold As Boolean
        Public Align As VSPrinter8Lib.TextAlignSettings
        Public IsLine As Boolean
        Public Border As VSPrinter8Lib.TableBorderSettings
    End Class

    Public Class AxVSPrinter
        Inherits System.Windows.Forms.Control

        Private mPages As New List(Of List(Of VspItem))
        Private mdColumnTop As Double
        Private miColumn As Integer = 1
        Private mOrientation As VSPrinter8Lib.OrientationSettings
        Private msLastTable As String = ""

        Public Event EndDocEvent As EventHandler

        Public Property CurrentX As Double
        Public Property CurrentY As Double
        Public Property FontSize As Single = 10
        Public Property FontBold As Boolean
        Public Property FontName As String = "Arial"
        Public Property TextAlign As VSPrinter8Lib.TextAlignSettings
        Public Property TableBorder As VSPrinter8Lib.TableBorderSettings
        Public Property LineSpacing As Double = 100
        Public Property SpaceBefore As Double
        Public Property MarginLeft As Double = 1440
        Public Property MarginRight As Double = 1440
        Public Property MarginTop As Double = 1440
        Public Property MarginBottom As Double = 1440
        Public Property PageWidth As Double = 11906
        Public Property PageHeight As Double = 16838
        Public Property TableSep As String = "|;"
        Public Property ColumnSpacing As Double = 180
        Public Property PhysicalPage As Boolean
        Public Property Device As String = ""
        ''' <summary>The page the preview paints, from 1.</summary>
        Public Property PreviewPage As Integer = 1

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.Gray
        End Sub

        Public Property Orientation As VSPrinter8Lib.OrientationSettings
            Get
                Return mOrientation
            End Get
            Set(ByVal value As VSPrinter8Lib.OrientationSettings)
                If value <> mOrientation Then
                    Dim ld As Double = PageWidth
                    PageWidth = PageHeight
                    PageHeight = ld
                End If
                mOrientation = value
            End Set
        End Property

        Public ReadOnly Property PageCount As Integer
            Get
                Return mPages.Count
            End Get
        End Property

        Private miColumns As Integer = 1

        ''' <summary>The count of columns the text flows in; they start, from the first, at the height where it is set.</summary>
        Public Property Columns As Integer
            Get
                Return miColumns
            End Get
            Set(ByVal value As Integer)
                miColumns = value
                miColumn = 1
                mdColumnTop = CurrentY
            End Set
        End Property

        ''' <summary>The column that text goes into; choosing one starts again at the columns' top.</summary>
        Public Property CurrentColumn As Integer
            Get
                Return miColumn
            End Get
            Set(ByVal value As Integer)
                miColumn = value
                CurrentY = mdColumnTop
            End Set
        End Property

        Public Sub StartDoc()
            mPages.Clear()
            StartPage()
            PreviewPage = 1
            Invalidate()
        End Sub

        Public Sub NewPage()
            If mPages.Count = 0 Then StartDoc() Else StartPage()
        End Sub

        Private Sub StartPage()
            mPages.Add(New List(Of VspItem))
            CurrentY = MarginTop
            CurrentX = MarginLeft
            mdColumnTop = MarginTop
            miColumn = 1
            msLastTable = ""
        End Sub

        Public Sub EndDoc()
            Invalidate()
            RaiseEvent EndDocEvent(Me, EventArgs.Empty)
        End Sub

        Private ReadOnly Property LineHeight As Double
            Get
                Return FontSize * 20 * 1.2 * LineSpacing / 100
            End Get
        End Property

        Private ReadOnly Property ColumnWidth As Double
            Get
                Return (PageWidth - MarginLeft - MarginRight - ColumnSpacing * (Math.Max(1, Columns) - 1)) / Math.Max(1, Columns)
            End Get
        End Property

        Private ReadOnly Property ColumnLeft As Double
            Get
                Return MarginLeft + (miColumn - 1) * (ColumnWidth + ColumnSpacing)
            End Get
        End Property

        ''' <summary>Where across its room a text or table stands: 0 at the left, 0.5 centred, 1 at the right.</summary>
        Private Shared Function AlignShare(ByVal pAlign As VSPrinter8Lib.TextAlignSettings) As Double
            Select Case pAlign
                Case VSPrinter8Lib.TextAlignSettings.taCenterTop, VSPrinter8Lib.TextAlignSettings.taCenterMiddle, VSPrinter8Lib.TextAlignSettings.taCenterBottom, VSPrinter8Lib.TextAlignSettings.taCenterBaseline
                    Return 0.5
                Case VSPrinter8Lib.TextAlignSettings.taRightTop, VSPrinter8Lib.TextAlignSettings.taRightMiddle, VSPrinter8Lib.TextAlignSettings.taRightBottom, VSPrinter8Lib.TextAlignSettings.taRightBaseline
                    Return 1
            End Select
            Return 0
        End Function

        ''' <summary>Puts the item at CurrentY; when it does not fit, in the next column or on a new page.</summary>
        Private Function Place(ByVal pItem As VspItem, ByVal pdHeight As Double) As VspItem
            If mPages.Count = 0 Then StartDoc()
            If CurrentY + pdHeight > PageHeight - MarginBottom AndAlso CurrentY > MarginTop Then
                Dim ldLeft As Double = ColumnLeft
                If miColumn < Columns Then
                    miColumn += 1
                    CurrentY = mdColumnTop
                Else
                    NewPage()
                End If
                pItem.X += ColumnLeft - ldLeft
                pItem.X2 += ColumnLeft - ldLeft
            End If
            pItem.Y = CurrentY
            pItem.FontSize = FontSize
            pItem.Bold = FontBold
            pItem.Align = TextAlign
            pItem.Border = TableBorder
            mPages(mPages.Count - 1).Add(pItem)
            Return pItem
        End Function

        ''' <summary>Setting it prints the text as a paragraph at CurrentY and moves below it.</summary>
        Public Property Paragraph As String
            Get
                Return ""
            End Get
            Set(ByVal value As String)
                Dim la() As String = Split(value & "", vbCrLf)
                Dim ldHeight As Double = SpaceBefore + la.Length * LineHeight
                CurrentY += SpaceBefore
                Place(New VspItem With {.X = ColumnLeft, .X2 = ColumnLeft + ColumnWidth, .Text = value & ""}, ldHeight - SpaceBefore)
                CurrentY += ldHeight - SpaceBefore
                CurrentX = ColumnLeft
                msLastTable = ""
            End Set
        End Property

        ''' <summary>Setting it prints the text at CurrentX, CurrentY; only a line break in it ends the line.</summary>
        Public Property CtlText As String
            Get
                Return ""
            End Get
            Set(ByVal value As String)
                Dim ls As String = value & ""
                Place(New VspItem With {.X = CurrentX, .X2 = ColumnLeft + ColumnWidth, .Text = ls.TrimEnd(vbCr(0), vbLf(0))}, LineHeight)
                If ls.EndsWith(vbLf) Then
                    CurrentY += LineHeight
                    CurrentX = ColumnLeft
                End If
            End Set
        End Property

        Public Sub DrawLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
            If mPages.Count = 0 Then StartDoc()
            mPages(mPages.Count - 1).Add(New VspItem With {.IsLine = True, .X = x1, .Y = y1, .X2 = x2, .Y2 = y2})
        End Sub

        ''' <summary>
        ''' Prints a table: psFormat gives each column's alignment (&lt; &gt; ^) and width, the
        ''' header's and body's rows end with TableSep's second character, their cells are split by
        ''' its first. It stands in its column by TextAlign: at the left, centred or at the right.
        ''' A header that heads the table just before on the page (or was its body) is not printed
        ''' again, so rows added one call each read as one table.
        ''' </summary>
        Public Sub AddTable(ByVal psFormat As String, ByVal psHeader As String, ByVal psBody As String, Optional ByVal pHdrColor As Object = Nothing, Optional ByVal pBodyColor As Object = Nothing, Optional ByVal pAutoFit As Object = Nothing)
            Dim lcCol As String = Strings.Left(TableSep & "|", 1)
            Dim lcRow As String = Mid(TableSep & "|;", 2, 1)
            Dim laFmt() As String = Split(psFormat.TrimEnd(lcRow.Chars(0)), lcCol)
            Dim ldWidths(laFmt.Length - 1) As Double
            Dim lsAligns(laFmt.Length - 1) As String
            Dim ldTableWidth As Double = 0
            For j As Integer = 0 To laFmt.Length - 1
                Dim lsDigits As String = ""
                lsAligns(j) = "<"
                For Each c As Char In laFmt(j)
                    If Char.IsDigit(c) Then
                        lsDigits &= c
                    ElseIf c = ">"c OrElse c = "^"c Then
                        lsAligns(j) = c
                    End If
                Next
                ldWidths(j) = IIf(lsDigits = "", 1000, Val(lsDigits))
                ldTableWidth += ldWidths(j)
            Next
            Dim ldOffset As Double = (ColumnWidth - ldTableWidth) * AlignShare(TextAlign)
            Dim lsHeader As String = psHeader & ""
            If lsHeader = msLastTable Then lsHeader = ""
            For Each lsPart As String In New String() {lsHeader, psBody & ""}
                For Each lsRow As String In Split(lsPart, lcRow)
                    If lsRow = "" Then Continue For
                    Place(New VspItem With {.X = ColumnLeft + ldOffset, .Cells = Split(lsRow, lcCol), .Widths = ldWidths, .Aligns = lsAligns}, LineHeight)
                    CurrentY += LineHeight
                Next
            Next
            msLastTable = If(psHeader & "" <> "", psHeader & "", psBody & "")
            CurrentX = ColumnLeft
        End Sub

        ''' <summary>The text of page piPage (from 1), a line for each height that holds text.</summary>
        Public Function PageText(ByVal piPage As Integer) As String
            Dim lItems As New List(Of VspItem)(mPages(piPage - 1).FindAll(Function(p) Not p.IsLine))
            lItems.Sort(Function(a, b) If(a.Y = b.Y, a.X.CompareTo(b.X), a.Y.CompareTo(b.Y)))
            Dim sb As New StringBuilder
            Dim ldY As Double = Double.MinValue
            For Each lItem In lItems
                If lItem.Y <> ldY AndAlso ldY <> Double.MinValue Then sb.AppendLine()
                If lItem.Y = ldY Then sb.Append(" ")
                ldY = lItem.Y
                If lItem.Cells Is Nothing Then
                    sb.Append(lItem.Text)
                Else
                    For j As Integer = 0 To lItem.Cells.Length - 1
                        Dim liChars As Integer = CInt(If(j < lItem.Widths.Length, lItem.Widths(j), 1000) / 100)
                        Dim lsAlign As String = If(j < lItem.Aligns.Length, lItem.Aligns(j), "<")
                        Dim lsCell As String = lItem.Cells(j)
                        sb.Append(If(lsAlign = "<", lsCell.PadRight(liChars), lsCell.PadLeft(liChars)) & " ")
                    Next
                End If
            Next
            Return sb.ToString
        End Function

        ''' <summary>The text of every page, each after a page mark.</summary>
        Public Function DocText() As String
            Dim sb As New StringBuilder
            For i As Integer = 1 To PageCount
                sb.AppendLine("--- " & i & " ---")
                sb.AppendLine(PageText(i))
            Next
            Return sb.ToString
        End Function

        ''' <summary>Sends the document to the printer: its text is appended to PrintDoc.txt beside the program.</summary>
        Public Sub PrintDoc(Optional ByVal pbShowDialog As Object = Nothing, Optional ByVal pFrom As Object = Nothing, Optional ByVal pTo As Object = Nothing)
            Dim lsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PrintDoc.txt")
            File.AppendAllText(lsFile, "=== " & Device & " " & Now.ToString("yyyy/MM/dd HH:mm:ss") & vbCrLf & DocText(), Encoding.UTF8)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If PreviewPage < 1 OrElse PreviewPage > mPages.Count Then Return
            Dim g As Graphics = e.Graphics
            Dim ldScale As Double = Math.Min(Math.Min(1 / 15, (Width - 20) / PageWidth), (Height - 20) / PageHeight)
            Dim P = Function(v As Double) CSng(10 + v * ldScale)
            g.FillRectangle(Brushes.White, 10, 10, CSng(PageWidth * ldScale), CSng(PageHeight * ldScale))
            For Each lItem In mPages(PreviewPage - 1)
                If lItem.IsLine Then
                    g.DrawLine(Pens.Black, P(lItem.X), P(lItem.Y), P(lItem.X2), P(lItem.Y2))
                    Continue For
                End If
                Using lFont As New Font(FontName, CSng(Math.Max(1, lItem.FontSize * ldScale * 15 * 0.75)), If(lItem.Bold, FontStyle.Bold, FontStyle.Regular))
                    If lItem.Cells Is Nothing Then
                        Dim lsf As New StringFormat With {.Alignment = CType(AlignShare(lItem.Align) * 2, StringAlignment)}
                        g.DrawString(lItem.Text, lFont, Brushes.Black, New RectangleF(P(lItem.X), P(lItem.Y), P(lItem.X2) - P(lItem.X), 1000), lsf)
                    Else
                        Dim ldX As Double = lItem.X
                        For j As Integer = 0 To lItem.Cells.Length - 1
                            Dim ldW As Double = If(j < lItem.Widths.Length, lItem.Widths(j), 1000)
                            Dim lsf As New StringFormat With {.Alignment = If(j < lItem.Aligns.Length AndAlso lItem.Aligns(j) = ">", StringAlignment.Far, If(j < lItem.Aligns.Length AndAlso lItem.Aligns(j) = "^", StringAlignment.Center, StringAlignment.Near))}
                            Dim r As New RectangleF(P(ldX), P(lItem.Y), CSng(ldW * ldScale), CSng(lItem.FontSize * 24 * ldScale))
                            If lItem.Border <> VSPrinter8Lib.TableBorderSettings.tbNone Then g.DrawRectangle(Pens.Gray, r.X, r.Y, r.Width, r.Height)
                            g.DrawString(lItem.Cells(j), lFont, Brushes.Black, r, lsf)
                            ldX += ldW
                        Next
                    End If
                End Using
            Next
        End Sub
    End Class
End Namespace
