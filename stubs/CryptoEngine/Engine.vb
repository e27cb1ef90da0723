' Stand-in for the licence library CryptoEngine, which is not part of this source.
' EncryptData and DecryptData really encrypt (AES with a key kept in this stand-in);
' ValidateKey is the serial-number check and refuses every key.
Imports System.Security.Cryptography
Imports System.Text

Namespace CryptoEngine

    Public Class Engine

        Private Shared ReadOnly Salt As Byte() = Encoding.UTF8.GetBytes("CryptoEngine stand-in")

        Private Shared Function CreateAlgorithm() As SymmetricAlgorithm
            Dim algorithm As SymmetricAlgorithm = Aes.Create()
            Using derive As New Rfc2898DeriveBytes("CryptoEngine stand-in key", Salt, 1000)
                algorithm.Key = derive.GetBytes(32)
                algorithm.IV = derive.GetBytes(16)
            End Using
            Return algorithm
        End Function

        Public Function EncryptData(ByVal data As String) As String
            Using algorithm As SymmetricAlgorithm = CreateAlgorithm(), transform As ICryptoTransform = algorithm.CreateEncryptor()
                Dim plain As Byte() = Encoding.UTF8.GetBytes(data)
                Return Convert.ToBase64String(transform.TransformFinalBlock(plain, 0, plain.Length))
            End Using
        End Function

        Public Function DecryptData(ByVal data As String) As String
            Using algorithm As SymmetricAlgorithm = CreateAlgorithm(), transform As ICryptoTransform = algorithm.CreateDecryptor()
                Dim cipher As Byte() = Convert.FromBase64String(data)
                Return Encoding.UTF8.GetString(transform.TransformFinalBlock(cipher, 0, cipher.Length))
            End Using
        End Function

        ' The licence server is not part of this source: no serial number is accepted.
        Public Function ValidateKey(ByVal key As String) As Boolean
            Return False
        End Function

    End Class

End Namespace
