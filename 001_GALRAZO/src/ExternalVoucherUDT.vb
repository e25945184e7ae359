''' <summary>
''' Declares no members, so an instance carries no state or behavior.
''' </summary>
Public Class ExternalVoucherUDT

End Class
