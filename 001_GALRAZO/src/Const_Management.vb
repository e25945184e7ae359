''' <summary>
''' The rec type a voucher is saved under (Tran1, Tran2 and VchItemRef RecType) and the rec type of
''' what it is adjusted against (AdjRecType), by voucher type and the name of its kind.
''' </summary>
Public Module Const_Management

    Public Structure udtRectypeID
        Dim newRectypeID As Long
        Dim AdjRectypeID As Long
    End Structure

    ''' <summary>
    ''' The rec type ids are those the Clear Open JobCard report reads back for each
    ''' "voucher type_kind" (MixReport.LoadClearOpenJobCard). A kind it does not list (a sale, a
    ''' purchase or a note in Fixed Mode, an NRGP challan) has none and keeps 0, the columns'
    ''' default; the NRGP registers find those by MatIssRecType. A "Direct" voucher is adjusted
    ''' against no order or challan, so its AdjRectypeID stays 0 too: the reports that leave out
    ''' vouchers adjusted against a challan (AdjRecType 25, 8, 10) count it.
    ''' </summary>
    Public Function GetVchRectypeID(ByVal VchType As Integer, ByVal RecTypeName As String, ByVal Partment As String) As udtRectypeID
        Dim RecInfo As udtRectypeID
        Select Case VchType & "_" & RecTypeName
            Case "26_Fixed Mode" : RecInfo.newRectypeID = 1
            Case "26_Open Mode" : RecInfo.newRectypeID = 2
            Case "12_Fixed Mode" : RecInfo.newRectypeID = 3
            Case "12_Job Order" : RecInfo.newRectypeID = 4
            Case "12_Open Mode" : RecInfo.newRectypeID = 5
            Case "11_RGP - Returnable Goods" : RecInfo.newRectypeID = 6
            Case "11_Sales Challan" : RecInfo.newRectypeID = 8
            Case "11_Purchase Return Challan" : RecInfo.newRectypeID = 10
            Case "11_Issued for Job Work" : RecInfo.newRectypeID = 801
            Case "27_Fixed Mode" : RecInfo.newRectypeID = 16
            Case "27_Open Mode" : RecInfo.newRectypeID = 17
            Case "13_Fixed Mode" : RecInfo.newRectypeID = 18
            Case "13_Job Order" : RecInfo.newRectypeID = 20
            Case "13_Open Mode" : RecInfo.newRectypeID = 21
            Case "4_RGP - Returnable Goods" : RecInfo.newRectypeID = 23
            Case "4_Purchase Challan" : RecInfo.newRectypeID = 25
            Case "4_Sales Return Challan" : RecInfo.newRectypeID = 27
            Case "4_Received for Job Work" : RecInfo.newRectypeID = 803
        End Select
        Return RecInfo
    End Function

End Module
