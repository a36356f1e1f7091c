Imports System.IO
Imports System.Text
Imports System.Drawing.Printing

''' <summary>
''' The report preview: the reports draw on vsp and give their lines to AddFGLine as well; with an
''' HTML file named in ResetPage those lines are written to it when the document ends.
''' </summary>
Public Class frmVSPBlank
    Inherits Form

    Friend WithEvents vsp As New AxVSPrinter8Lib.AxVSPrinter With {.Dock = DockStyle.Fill}
    Friend WithEvents pnlTool As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 40}
    Friend WithEvents cmdPrev As New Button With {.Text = "<", .Width = 50}
    Friend WithEvents cmdNext As New Button With {.Text = ">", .Width = 50}
    Friend WithEvents cmdPrintDoc As New Button With {.Text = "列印", .Width = 80}
    Friend WithEvents cmdClose As New Button With {.Text = "關閉", .Width = 80}
    Friend lblPage As New Label With {.AutoSize = True, .Padding = New Padding(0, 10, 0, 0)}

    Private msFGLines As New List(Of String)
    Private miCols As Integer
    Private msHTMLFile As String = ""
    Private msHeader As String = ""

    Public Property fvProgID As String = ""

    Public Sub New()
        Width = 900 : Height = 760
        StartPosition = FormStartPosition.CenterScreen
        pnlTool.Controls.AddRange(New Control() {cmdPrev, cmdNext, lblPage, cmdPrintDoc, cmdClose})
        Controls.Add(vsp)
        Controls.Add(pnlTool)
    End Sub

    ''' <summary>The report's title, shown as the window's caption.</summary>
    Public Property fvHeader As String
        Get
            Return msHeader
        End Get
        Set(ByVal value As String)
            msHeader = value
            Text = value
        End Set
    End Property

    ''' <summary>The lines given to AddFGLine since ResetPage.</summary>
    Public ReadOnly Property FGLines As List(Of String)
        Get
            Return msFGLines
        End Get
    End Property

    ''' <summary>Starts the line list again for a report of piCols columns; psHTMLFile names its HTML copy.</summary>
    Public Sub ResetPage(ByVal piCols As Integer, Optional ByVal psHTMLFile As String = "")
        miCols = piCols
        msHTMLFile = psHTMLFile
        msFGLines.Clear()
    End Sub

    Public Sub AddFGLine(ByVal psLine As String)
        msFGLines.Add(psLine & "")
    End Sub

    Public Function IsPrinterInstalled(ByVal psPrinter As Object) As Boolean
        If psPrinter & "" = "" Then Return False
        Try
            For Each ls As String In PrinterSettings.InstalledPrinters
                If String.Compare(ls, psPrinter & "", True) = 0 Then Return True
            Next
        Catch ex As Exception
            WriteLog("IsPrinterInstalled: " & ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>The lines as an HTML table: cells split at "#", a row's end ";" left off; a line of one cell spans the piCols columns.</summary>
    Private Sub WriteHTML()
        Dim sb As New StringBuilder
        sb.AppendLine("<html><head><meta charset=""utf-8""><title>" & HtmlText(msHeader) & "</title></head><body><table>")
        For Each lsLine As String In msFGLines
            Dim la() As String = lsLine.TrimEnd(";"c, " "c).Split("#"c)
            sb.Append("<tr>")
            For j As Integer = 0 To la.Length - 1
                Dim lsSpan As String = IIf(la.Length = 1, " colspan=""" & miCols & """", "")
                sb.Append("<td" & lsSpan & ">" & HtmlText(la(j)) & "</td>")
            Next
            sb.AppendLine("</tr>")
        Next
        sb.AppendLine("</table></body></html>")
        File.WriteAllText(msHTMLFile, sb.ToString, New UTF8Encoding(False))
    End Sub

    Private Function HtmlText(ByVal psText As String) As String
        Return psText.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
    End Function

    Private Sub vsp_EndDocEvent(ByVal sender As Object, ByVal e As EventArgs) Handles vsp.EndDocEvent
        If msHTMLFile <> "" Then WriteHTML()
        ShowPage(1)
    End Sub

    Private Sub ShowPage(ByVal piPage As Integer)
        vsp.PreviewPage = Math.Max(1, Math.Min(piPage, vsp.PageCount))
        lblPage.Text = vsp.PreviewPage & " / " & vsp.PageCount
        vsp.Invalidate()
    End Sub

    Private Sub cmdPrev_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrev.Click
        ShowPage(vsp.PreviewPage - 1)
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        ShowPage(vsp.PreviewPage + 1)
    End Sub

    Private Sub cmdPrintDoc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrintDoc.Click
        vsp.PrintDoc()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub
End Class
