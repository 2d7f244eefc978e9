Imports System.Text

Namespace Passwordstate

    Public NotInheritable Class Crypto

        ''' <summary>
        ''' XORs the UTF-8 bytes of the text with those of the key, repeated, and returns the
        ''' result in hexadecimal, which is safe in a query string.
        ''' </summary>
        Public Shared Function XOREncryption(key As String, text As String) As String
            Dim keyBytes As Byte() = Encoding.UTF8.GetBytes(key)
            Dim textBytes As Byte() = Encoding.UTF8.GetBytes(text)
            Dim result As New StringBuilder()
            For i As Integer = 0 To textBytes.Length - 1
                result.Append((textBytes(i) Xor keyBytes(i Mod keyBytes.Length)).ToString("X2"))
            Next
            Return result.ToString()
        End Function

    End Class

End Namespace
