Public Class MasterConfig
    Public Structure udtMasterAcc
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterAccGrp
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterBOM
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterBillSundry
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterGeneral
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterItem
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterItemGrp
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterMC
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterMCGrp
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterOptionalFld
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterPaymentReminder
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterSalePurchaseType
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterSalesMan
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterTaxCategory
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMasterUnit
        Dim Placeholder As Integer
    End Structure
    Public Structure udtParConfigType
        Dim Placeholder As Integer
    End Structure
    Public Structure udtParameterConfigType
        Dim Placeholder As Integer
    End Structure
End Class
