Partial Public Class InventryVchRegenrate


    ''' <summary>
    ''' Defaults to False until set.
    ''' </summary>
    Public StopRegenarateProcess As Boolean
    Dim _summaryText As String
    ''' <summary>
    ''' Defaults to 0 until assigned.
    ''' </summary>
    Public tmpCurrencyConRate As Double

    Dim _companyInfo As CompanyInfo.udtCompanyInfo
    ' The running application, whose folder LogStep writes its log into.
    Dim f As ApplicationServices.ApplicationBase = My.Application


    '---- vch salesman    -----
    Public udtVchSalemanDetail As InventryVchRegenrate.udtVchSaleman

    ''' <summary>
    ''' Loads a sale or purchase type from Master1, in the columns MasterConfig saves it to (V1
    ''' account info, V2/V3 goods and service account, V4 tax type, V5 kind of transaction, V6
    ''' region, V7 to V12 the rates, V16 to V20 the tax accounts, B4 prices inclusive of tax). An
    ''' unknown code gives an empty type.
    ''' </summary>
    Public Function LoadSaleTypeMaster(ByVal Master_Code As Long, Optional ByVal tmppVchcode As Long = 0) As NewMasterService.udtMasterSalePurchaseType
        Dim rs As ADODB.Recordset
        Dim STPT As New NewMasterService.udtMasterSalePurchaseType
        STPT.MasterCode = Master_Code
        STPT.Name = ""
        rs = AccountingVoucherUDT.RunParamQuery("SELECT * FROM Master1 WHERE Code = ?", New Object() {Master_Code})
        While Not rs.EOF
            STPT.Name = rs.Fields("Name").Value
            STPT.AccInfo = rs.Fields("V1").Value
            STPT.GoodsAcc = rs.Fields("V2").Value
            STPT.ServiceAcc = rs.Fields("V3").Value
            STPT.TaxType = rs.Fields("V4").Value
            STPT.TypeTrans = rs.Fields("V5").Value
            STPT.Region = rs.Fields("V6").Value
            STPT.TaxRate = rs.Fields("V7").Value
            STPT.CGST = rs.Fields("V8").Value
            STPT.SGST = rs.Fields("V9").Value
            STPT.IGST = rs.Fields("V10").Value
            STPT.Cess = rs.Fields("V11").Value
            STPT.AdCess = rs.Fields("V12").Value
            STPT.TaxAccCGST = rs.Fields("V16").Value
            STPT.TaxAccSGST = rs.Fields("V17").Value
            STPT.TaxAccIGST = rs.Fields("V18").Value
            STPT.TaxAccCess = rs.Fields("V19").Value
            STPT.TaxAccAddcess = rs.Fields("V20").Value
            STPT.TaxInclu = rs.Fields("B4").Value <> 0
            rs.MoveNext()
        End While
        Return STPT
    End Function

End Class
