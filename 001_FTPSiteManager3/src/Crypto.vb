Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts the stored passwords. Each call passes its own key string: the algorithm's key and IV
''' are taken from the MD5 hash of that string, so a value reads back only with the string used to
''' write it. The result is Base64 text, fit for the registry. Empty text gives empty text.
''' </summary>
Public Class Crypto

    Public Enum Providers
        DES
    End Enum

    Private ReadOnly m_provider As Providers

    Public Sub New(ByVal provider As Providers)
        m_provider = provider
    End Sub

    Private Function CreateAlgorithm(ByVal key As String) As SymmetricAlgorithm
        Dim algorithm As SymmetricAlgorithm = Nothing
        Select Case m_provider
            Case Providers.DES
                algorithm = System.Security.Cryptography.DES.Create()
        End Select
        Dim hash As Byte()
        Using md5 As MD5 = System.Security.Cryptography.MD5.Create()
            hash = md5.ComputeHash(Encoding.UTF8.GetBytes(key))
        End Using
        Dim keyBytes(algorithm.KeySize \ 8 - 1) As Byte
        Dim iv(algorithm.BlockSize \ 8 - 1) As Byte
        Array.Copy(hash, 0, keyBytes, 0, keyBytes.Length)
        Array.Copy(hash, hash.Length - iv.Length, iv, 0, iv.Length)
        algorithm.Key = keyBytes
        algorithm.IV = iv
        Return algorithm
    End Function

    Public Function Encrypt(ByVal text As String, ByVal key As String) As String
        If String.IsNullOrEmpty(text) Then Return ""
        Using algorithm As SymmetricAlgorithm = CreateAlgorithm(key)
            Using encryptor As ICryptoTransform = algorithm.CreateEncryptor()
                Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
                Return Convert.ToBase64String(encryptor.TransformFinalBlock(plain, 0, plain.Length))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Text that was not written by Encrypt with this key (another key, or a value of the former
    ''' program's own format) cannot be read and gives "".
    ''' </summary>
    Public Function Decrypt(ByVal text As String, ByVal key As String) As String
        If String.IsNullOrEmpty(text) Then Return ""
        Try
            Using algorithm As SymmetricAlgorithm = CreateAlgorithm(key)
                Using decryptor As ICryptoTransform = algorithm.CreateDecryptor()
                    Dim cipher As Byte() = Convert.FromBase64String(text)
                    Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipher, 0, cipher.Length))
                End Using
            End Using
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is CryptographicException
            Return ""
        End Try
    End Function

End Class
