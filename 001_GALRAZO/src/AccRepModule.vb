Imports System.Threading.Thread
Imports System.Data.SqlClient
Partial Public Class AccRepModule
    ''' <summary>
    ''' Voucher numbering series settings for the reports; class-level Dim keeps this private.
    ''' </summary>
    Dim _voucherSeriesConfig As ConfigurationInfo.udtVoucherSeriesConfig

End Class
