Imports System
Imports System.Text
Imports System.Security.Cryptography

Public Class Cryptografia

    ''' <summary>
    ''' The TripleDES key is the 16-byte MD5 hash of this string's ASCII bytes, recomputed on each
    ''' call. Changing the string makes earlier ciphertexts undecryptable.
    ''' </summary>
    Private myKey As String = "CHAVE_CRIPTOGRAFIA"
    Private des As New TripleDESCryptoServiceProvider
    Private hashmd5 As New MD5CryptoServiceProvider

    ''' <summary>
    ''' Any exception yields an empty string, so an empty result may mean failure.
    ''' </summary>
    Public Function clsCrypto(texto As String, Operacao As Boolean) As String
        'Se Operacao = True Criptografa
        'Se Operacao = False Descriptografa

        Try

            If Operacao = True Then
                clsCrypto = Cifra(texto)
            Else
                clsCrypto = DeCifra(texto)
            End If

        Catch
            clsCrypto = ""
        End Try

    End Function

    Private Function DeCifra(texto As String) As String


        Try
            frm_Principal.st_Status.Text = "Aguarde... Descriptografando Texto."
            Windows.Forms.Application.DoEvents()

            des.Key = hashmd5.ComputeHash(ASCIIEncoding.ASCII.GetBytes(myKey))
            ' ECB with the provider's default PKCS7 padding; encryption and decryption must use
            ' the same key and mode to round-trip.
            des.Mode = CipherMode.ECB
            Dim desdencrypt As ICryptoTransform = des.CreateDecryptor()
            Dim buff() As Byte = Convert.FromBase64String(texto)
            ' Invalid Base64 or padding raises and returns "". ASCII decoding turns bytes above
            ' 127 into '?'.
            DeCifra = ASCIIEncoding.ASCII.GetString(desdencrypt.TransformFinalBlock(buff, 0, buff.Length))

            frm_Principal.st_Status.Text = "Pronto."

        Catch
            DeCifra = ""
        End Try

    End Function

    Private Function Cifra(texto As String) As String

        Try

            frm_Principal.st_Status.Text = "Aguarde... Criptografando Texto."
            Windows.Forms.Application.DoEvents()

            des.Key = hashmd5.ComputeHash(ASCIIEncoding.ASCII.GetBytes(myKey))
            des.Mode = CipherMode.ECB
            Dim desdencrypt As ICryptoTransform = des.CreateEncryptor()
            ' ASCII encoding replaces non-ASCII characters, such as accented letters, with '?', so
            ' they do not survive a round trip.
            Dim buff() As Byte = ASCIIEncoding.ASCII.GetBytes(texto)
            Cifra = Convert.ToBase64String(desdencrypt.TransformFinalBlock(buff, 0, buff.Length))


            frm_Principal.st_Status.Text = "Pronto."

        Catch
            Cifra = ""
        End Try
    End Function

End Class
