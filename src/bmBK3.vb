Option Compare Text

''' <summary>Look-ups of the back-office's code tables.</summary>
Public Module bmBK3
    ''' <summary>
    ''' The names of the main pay types 1 to 4 (OCHECK's PayAmt1..4): xxCode PayType codes 1 to 4.
    ''' False when none of them is there.
    ''' </summary>
    Public Function getMainPayType(ByRef psMainPayType1 As Object, ByRef psMainPayType2 As Object, ByRef psMainPayType3 As Object, ByRef psMainPayType4 As Object) As Boolean
        Dim la(4) As String
        Dim rs As FitsRS = goFC.Query("select Code, Dscp from xxCode where lower(CodeType) = 'paytype' and Code in ('1','2','3','4')")
        Do Until rs.EOF
            la(CInt(rs("Code"))) = rs("Dscp")
            rs.MoveNext()
        Loop
        psMainPayType1 = la(1) & "" : psMainPayType2 = la(2) & "" : psMainPayType3 = la(3) & "" : psMainPayType4 = la(4) & ""
        Return (psMainPayType1 & psMainPayType2 & psMainPayType3 & psMainPayType4) <> ""
    End Function

    ''' <summary>The name of a menu type; "" when there is none.</summary>
    Public Function getTypeName(ByVal pvTypeNo As Object) As String
        Dim rs As FitsRS = goFC.Query("select TypeName from MenuType where TypeNo = @p0", CInt(ValFS(pvTypeNo)))
        If rs.EOF Then Return ""
        Return rs("TypeName")
    End Function
End Module
