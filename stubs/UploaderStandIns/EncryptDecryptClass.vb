' Stand-in for the COM library ENCDECLib, which is not to be had here. It decodes nothing:
' Decrypt only says so.
Namespace ENCDECLib
    Public Class EncryptDecryptClass
        Public Sub Decrypt(ByVal sIn As String, ByRef sOut As String)
            Throw New System.NotSupportedException("ENCDECLib stand-in: Decrypt decodes nothing")
        End Sub
    End Class
End Namespace
