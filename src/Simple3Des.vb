Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Forms

''' <summary>
''' ##### CLASSE PARA CIFRAR/DECIFRAR STRINGS ########
''' ReadMe:
''' Crie um objeto da classe 3DES Simples da seguinte forma :
''' dim x as new Simple3Des("SENHA SECRETA")
''' Cifre:
''' cifredText = x.Cifrar("Digitei minhha senha agora")
''' Decifre:
''' plainText = x.Decifrar(cifredText)
''' </summary>
''' <remarks></remarks>
Public Class Simple3Des
    Implements ISimple3Des

    Private TripleDes As New TripleDESCryptoServiceProvider

    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()

        Dim sha1 As New SHA1CryptoServiceProvider

        ' Hash the key 
        Dim keyBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)

        ' Truncate or pad the hash 
        ReDim Preserve hash(length - 1)
        Return hash
    End Function
    Sub New(ByVal key As String)
        ' Initialize the crypto provider.
        TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
    End Sub

    Public Function Cifrar(ByVal plaintext As String) As String _
     Implements ISimple3Des.Cifrar

        ' Convert the plaintext string to a byte array. 
        Dim plaintextBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(plaintext)

        ' Create the stream. 
        Dim ms As New System.IO.MemoryStream
        ' Create the encoder to write to the stream. 
        Dim encStream As New CryptoStream(ms, _
            TripleDes.CreateEncryptor(), _
            System.Security.Cryptography.CryptoStreamMode.Write)

        ' Use the crypto stream to write the byte array to the stream.
        encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
        encStream.FlushFinalBlock()

        ' Convert the encrypted stream to a printable string. 
        Return Convert.ToBase64String(ms.ToArray)
    End Function

    Public Function Decifrar(ByVal encryptedtext As String) As String _
     Implements ISimple3Des.Decifrar
        Try
            ' Convert the encrypted text string to a byte array. 
            Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedtext)

            ' Create the stream. 
            Dim ms As New System.IO.MemoryStream
            ' Create the decoder to write to the stream. 
            Dim decStream As New CryptoStream(ms, TripleDes.CreateDecryptor(), _
                System.Security.Cryptography.CryptoStreamMode.Write)

            ' Use the crypto stream to write the byte array to the stream.
            decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
            decStream.FlushFinalBlock()

            ' Convert the plaintext stream to a string. 
            Return System.Text.Encoding.Unicode.GetString(ms.ToArray)

        Catch
            ' Return an empty string if the key is not valid.
            Return ("")
        End Try

    End Function

    '' <summary>
    '' Funções basicas para Cifrar e Decifrar uma chave
    '' </summary>
    '' <param name="texto">Chave secreta para cifrar (senha que irá cifrar)</param>
    '' <param name="chave">Texto a ser Cifrado</param>
    Public Function Cifrar(ByVal texto As String, ByVal chave As String) As String

        Dim crypt As New Simple3Des(texto)
        Dim chaveCriptografada As String = crypt.Cifrar(chave)

        Return (chaveCriptografada)

    End Function

    '' <summary>
    '' Funções basicas para Cifrar e Decifrar uma chave
    '' </summary>
    '' <param name="texto">Chave secreta para cifrar (senha que irá cifrar)</param>
    '' <param name="chave">Texto a ser Decifrado</param>
    Public Function Decifrar(ByVal texto As String, ByVal chave As String) As String

        Dim s As String
        Dim crypt As New Simple3Des(texto)
        Try
            s = crypt.Decifrar(chave)
            If s = "" AndAlso chave <> crypt.Cifrar("") Then
                Throw New CryptographicException()
            End If
                Return s
        Catch e As CryptographicException
            Forms.MessageBox.Show("A senha informada não pode ser decifrada.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ("")
        End Try


    End Function

End Class
