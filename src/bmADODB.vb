Option Compare Text

''' <summary>The shared statement buffer and the code-table look-up.</summary>
Public Module bmADODB
    Public vSQL As String = ""

    ''' <summary>
    ''' Looks up the description (and remark) of a code of xxCode; False when the code is not there.
    ''' </summary>
    Public Function GetCodeDscp(ByVal psCodeType As String, ByVal psCode As String, ByRef psDscp As String, Optional ByRef psRemark As String = "", Optional ByVal poFC As FitsConnection = Nothing) As Boolean
        If poFC Is Nothing Then poFC = goFC
        Dim rs As FitsRS = poFC.Query("select Dscp, Remark from xxCode where lower(CodeType) = lower(@p0) and Code = @p1", psCodeType, psCode & "")
        If rs.EOF Then Return False
        psDscp = rs("Dscp")
        psRemark = rs("Remark")
        Return True
    End Function
End Module
