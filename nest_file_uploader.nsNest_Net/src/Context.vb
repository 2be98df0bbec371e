''' <summary>
''' The context of a request, the type of a local in modRequest.PS03CDInteroperability that is declared and not used.
''' </summary>
Public Class Context
End Class
