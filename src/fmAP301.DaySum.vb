Partial Class fmAP301
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' As a Structure, assigning a udt_DaySum copies every field, so edits to a copy leave the
    ''' source unchanged; a new instance starts with amounts and counts at zero and strings Nothing.
    ''' </summary>
    Public Structure udt_DaySum
        ''' <summary>
        ''' Kept as a String, not a Date, so no date checking or ordering applies here.
        ''' </summary>
        Dim OPDate As String

        Dim OrderAmt As Decimal
        Dim Service As Decimal
        Dim ItemFreeAmt As Decimal
        Dim DOAmt As Decimal
        Dim Discount As Decimal
        Dim SalesNet As Decimal
        Dim Tax As Decimal
        Dim DeductAmt As Decimal
        Dim PrePayAmt As Decimal

        Dim NIAmt As Decimal
        Dim NIAmt1 As Decimal
        Dim NIAmt2 As Decimal
        Dim NIAmt3 As Decimal

        Dim CashOut As Decimal
        Dim CheckAmt As Decimal
        Dim CashAmt As Decimal
        Dim PayAmt1 As Decimal
        Dim PayAmt2 As Decimal
        Dim PayAmt3 As Decimal
        Dim PayAmt4 As Decimal
        Dim PayAmtOther As Decimal

        ''' <summary>
        ''' Counts are Integer, while the amounts above are Decimal.
        ''' </summary>
        Dim CustTotal As Integer
        Dim CheckCount As Integer
        Dim TblCount As Integer

        Dim UserID As String
        Dim POSID As String
        Dim StoreID As String
        Dim Remark As String
    End Structure

End Class
