' Wraps a TripleDES provider with a caller-supplied key and IV to encrypt and decrypt byte arrays
' and strings. Strings are UTF-8 encoded and the ciphertext is carried as Base64, so
' Decrypt(String) expects text from Encrypt(String) with the same key and IV. All four public
' methods funnel through Transform, which pushes input through a CryptoStream into a MemoryStream
' and copies out the result. The string Decrypt reports failure through its ByRef flag plus a
' PARAMTP.INI dialog, and then returns Nothing.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Public Class clsEinstellungen

    Dim m_des As New TripleDESCryptoServiceProvider()
    Dim m_utf8 As New UTF8Encoding
    Dim m_key As Byte()
    Dim m_iv As Byte()

    ''' <summary>
    ''' No length check here; TripleDES needs a 16- or 24-byte key and an 8-byte IV, and a wrong
    ''' size throws when Encrypt or Decrypt builds its transform.
    ''' </summary>
    Public Sub New(ByVal key() As Byte, ByVal iv() As Byte)

        m_key = key
        m_iv = iv

    End Sub
    Public Function Encrypt(ByVal input() As Byte) As Byte()

        ' A fresh transform is created on every call, and errors in the byte-array methods are not
        ' caught.
        Return Transform(input, m_des.CreateEncryptor(m_key, m_iv))

    End Function
    Public Function Decrypt(ByVal input() As Byte) As Byte()

        Return Transform(input, m_des.CreateDecryptor(m_key, m_iv))

    End Function
    Public Function Encrypt(ByVal text As String) As String

        Dim input() As Byte = m_utf8.GetBytes(text)
        Dim output() As Byte = Transform(input, m_des.CreateEncryptor(m_key, m_iv))

        Return Convert.ToBase64String(output)

    End Function
    ''' <summary>
    ''' The flag is only ever set to True, never reset, so callers must pass False or a successful
    ''' decryption will still show the error dialog and return Nothing.
    ''' </summary>
    Public Function Decrypt(ByVal text As String, ByRef falscheParam As Boolean) As String

        Try

            ' Text that is not valid Base64 throws a FormatException, handled by the catch below.
            Dim input() As Byte = Convert.FromBase64String(text)
            Dim output() As Byte = Transform(input, m_des.CreateDecryptor(m_key, m_iv), falscheParam)
            If falscheParam Then

                Dim frmMessagebox11 As New frmMessagebox("Servername bzw. Username und Passwort sind falsch in der PARAMTP.INI eingetragen!", "Tischplananmeldung", 2, 1)
                frmMessagebox11.ShowDialog()
                Exit Function

            Else
                Return m_utf8.GetString(output)
            End If


        Catch ex As Exception

            Dim frmMessagebox9 As New frmMessagebox("Servername bzw. Username und Passwort sind falsch in der PARAMTP.INI eingetragen!", "Tischplananmeldung", 2, 1)
            frmMessagebox9.ShowDialog()
            falscheParam = True

        End Try

    End Function
    Private Function Transform(ByVal input() As Byte, ByVal CryptoTransform As ICryptoTransform) As Byte()

        ' create the necessary streams
        Dim memStream As MemoryStream = New MemoryStream()
        Dim cryptStream As CryptoStream = New CryptoStream(memStream, CryptoTransform, CryptoStreamMode.Write)

        ' transform the bytes as requested
        cryptStream.Write(input, 0, input.Length)
        ' Writes the final padded block; with the default PKCS7 padding, 10 input bytes encrypt to
        ' 16, and without this call those last bytes would be missing.
        cryptStream.FlushFinalBlock()

        ' Read the memory stream and convert it back into byte array
        memStream.Position = 0
        ' VB array bounds are upper indexes, so Length - 1 gives exactly Length elements, and a
        ' zero-length stream gives an empty array.
        Dim result(memStream.Length - 1) As Byte
        memStream.Read(result, 0, result.Length)

        ' close and release the streams
        memStream.Close()
        cryptStream.Close()

        ' hand back the encrypted buffer
        Return result

    End Function
    ''' <summary>
    ''' Same steps as the other Transform, but any exception, such as a padding error from a wrong
    ''' key, sets fParam and returns Nothing.
    ''' </summary>
    Private Function Transform(ByVal input() As Byte, ByVal CryptoTransform As ICryptoTransform, ByRef fParam As Boolean) As Byte()

        Try
            ' create the necessary streams
            Dim memStream As MemoryStream = New MemoryStream()
            Dim cryptStream As CryptoStream = New CryptoStream(memStream, CryptoTransform, CryptoStreamMode.Write)

            ' transform the bytes as requested
            cryptStream.Write(input, 0, input.Length)
            cryptStream.FlushFinalBlock()

            ' Read the memory stream and convert it back into byte array
            memStream.Position = 0
            Dim result(memStream.Length - 1) As Byte
            memStream.Read(result, 0, result.Length)

            ' close and release the streams
            memStream.Close()
            cryptStream.Close()

            ' hand back the encrypted buffer
            Return result

        Catch ex As Exception

            fParam = True

        End Try

    End Function

End Class
