''' <summary>
''' Holds loyalty-point values as plain fields with no behaviour; code outside the class can reach
''' only the public flags, the opening and redeemed point amounts and the Long master code.
''' </summary>
Public Class CustomerLoyalityUDT
    Public CalculatPoints As Boolean
    Public Points_Opening As Double
    Public Points_Redeemed As Double
    Public Points_MasterCode As Long
    Private SerialNo As Long
    Private LastUpdatingDate As Date
    Private CustomerCode As Long
    Private BillNumber As Long
    Private BillAmount As Double
    Private PointsRedeemed As Double
    Private PointsGranted As Double
    Private AmountOfBillRedeem As Double
    Private AmountOfBillGenerated As Double
    Private LineNum As String = ""
    Public SkipRedemption As Boolean = False

End Class
