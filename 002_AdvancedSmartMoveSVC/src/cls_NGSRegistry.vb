''' <summary>
''' The service's registry access. The service only creates it (clsReg); it uses no member yet.
''' </summary>
Public Class cls_NGSRegistry
End Class
