' Stand-in for the outside TorneRel.Libraries.EncryptCharacter.EncryptCharacter, which no registry
' serves: the symbol encoding between the data service and the control, Base64 of the UTF-8 bytes.

Namespace TorneRel.Libraries.EncryptCharacter
    Public Class EncryptCharacter
        Public Function Encode(ByVal Text As String) As String
            Return Convert.ToBase64String(Encoding.UTF8.GetBytes(Text))
        End Function

        Public Function Decode(ByVal Text As String) As String
            Return Encoding.UTF8.GetString(Convert.FromBase64String(Text))
        End Function
    End Class
End Namespace
