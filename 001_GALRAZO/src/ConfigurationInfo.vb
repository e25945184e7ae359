Public Class ConfigurationInfo
    Public Structure udtAccountConfiguration
        Dim Placeholder As Integer
    End Structure
    Public Structure udtAccountMasterOpFldConfig
        Dim Placeholder As Integer
    End Structure
    Public Structure udtConfigAccountSlab
        Dim Placeholder As Integer
    End Structure
    Public Structure udtConfigItemSlab
        Dim Placeholder As Integer
    End Structure
    Public Structure udtConfigReportFontSize
        Dim Placeholder As Integer
    End Structure
    Public Structure udtContactMasterOpFldConfig
        Dim Placeholder As Integer
    End Structure
    Public Structure udtDefaultInfoConfiguration
        Dim Placeholder As Integer
    End Structure
    Public Structure udtGSTInfoConfiguration
        Dim Placeholder As Integer
    End Structure
    Public Structure udtGeneralConfiguration
        Dim Placeholder As Integer
    End Structure
    Public Structure udtHardwareConfig
        Dim Placeholder As Integer
    End Structure
    Public Structure udtInvParameterSetting
        Dim Placeholder As Integer
    End Structure
    Public Structure udtInventoryConfiguration
        Dim Placeholder As Integer
    End Structure
    Public Structure udtItemMasterOpFldConfig
        Dim Placeholder As Integer
    End Structure
    Public Structure udtLoyalityPoints
        Dim Placeholder As Integer
    End Structure
    Public Structure udtMCMasterOpFldConfig
        Dim Placeholder As Integer
    End Structure
    Public Structure udtTDSTCSConfiguration
        Dim Placeholder As Integer
    End Structure
    Public Structure udtVoucherSeriesConfig
        Dim Placeholder As Integer
    End Structure
    Public Structure udtWarningAlarm
        Dim Placeholder As Integer
    End Structure
End Class
