Imports System.Data.SQLite
Imports System.Net.Mail

Partial Public Class BatchRepModule

    ''' <summary>
    ''' Empty body, so construction runs nothing beyond any field initializers.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>A quantity as NumberToWords.FormatAmount shows it, under the name the batch reports use.</summary>
    Private Function Ar(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function

End Class

''' <summary>
''' The vouchers the batch reports leave out of a balance: those adjusted (adjrectype) against an
''' invoice (25) or a challan out (8) by a sale (9) or a purchase (2), as the other stock reports
''' write the same condition with the numbers.
''' </summary>
Public Enum EnumAdjAgainst
    Invoice = 25
    ChallanOut = 8
End Enum
Public Enum EnumTranType2
    CreditNote = 9
    DebitNote = 2
End Enum
