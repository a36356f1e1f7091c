Option Compare Text
Imports System.IO
Imports System.Text

''' <summary>The program's open connection and the JSON helpers of the menu export.</summary>
Public Module FitsDB
    ''' <summary>
    ''' The connection that the shared helpers use when none is passed; InitGlobals sets it, so a
    ''' call made before then finds Nothing.
    ''' </summary>
    Public goFC As FitsConnection

    ''' <summary>psVal as a JSON string literal.</summary>
    Public Function QuotJSON(ByVal psVal As String) As String
        Dim sb As New StringBuilder("""")
        ' Appending an empty string turns Nothing into an empty string, so a Nothing value gives
        ' the empty JSON string.
        For Each c As Char In psVal & ""
            Select Case c
                Case """"c : sb.Append("\""")
                Case "\"c : sb.Append("\\")
                Case ChrW(8) : sb.Append("\b")
                Case ChrW(12) : sb.Append("\f")
                Case ChrW(10) : sb.Append("\n")
                Case ChrW(13) : sb.Append("\r")
                Case ChrW(9) : sb.Append("\t")
                Case Else
                    If AscW(c) < 32 Then sb.Append("\u" & AscW(c).ToString("x4")) Else sb.Append(c)
            End Select
        Next
        sb.Append("""")
        Return sb.ToString
    End Function

    ''' <summary>Writes the rows of pRST to psFileName as a JSON array of objects, one member a field.</summary>
    Public Function Rst2JSON(ByRef pRST As FitsRS, ByVal psFileName As String) As Boolean
        Try
            Using writer As New StreamWriter(psFileName, False, Encoding.UTF8)
                Dim liRec As Integer = 0
                writer.Write("[")
                Do Until pRST.EOF
                    ' The counter only decides whether a comma goes before the object; rows are
                    ' written from the current position on, so a set that has already moved gives
                    ' fewer objects.
                    writer.Write(IIf(liRec = 0, "{", ",{"))
                    For i As Integer = 0 To pRST.FieldCount - 1
                        If i > 0 Then writer.Write(",")
                        ' Every value is written as a trimmed JSON string, numbers and dates
                        ' included, in FitsRS's text form.
                        writer.Write(QuotJSON(pRST.FieldName(i)) & ":" & QuotJSON(Trim(pRST(i))))
                    Next
                    writer.Write("}")
                    liRec += 1
                    pRST.MoveNext()
                Loop
                writer.Write("]")
            End Using
            Return True
        Catch ex As Exception
            ' A file that can't be written is logged and gives False; what was written before the
            ' failure stays in the file.
            WriteErr(ex, "Rst2JSON", psFileName)
            Return False
        End Try
    End Function
End Module
