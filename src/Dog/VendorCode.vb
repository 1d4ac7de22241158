' Exposes one public string constant, readable without creating an instance.
Namespace PLCAP.Dog
Public Class VendorCode

    ''' <summary>
    ''' As a Const, its value is compiled into each caller.
    ''' </summary>
    Public Const strVendorCode As String = "YOUR_VENDOR_CODE"
End Class
End Namespace
