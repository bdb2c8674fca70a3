''' <summary>
''' The filing page holds one per request; nothing calls a member of it.
''' </summary>
Public Class ProxyLayer
End Class
