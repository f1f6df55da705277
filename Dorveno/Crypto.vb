Imports Microsoft.VisualBasic
Imports System
Imports Encryption
Imports System.Text
Imports System.Web

''' <summary>
''' Turns strings into Base64 TripleDES ciphertext and back with one shared key and initialization
''' vector, so only text from EncryptData decrypts correctly.
''' </summary>
Public Class Crypto

    Private Shared _encryptionKey As String
    Private Shared _encryptionInitVector As String

    ''' <summary>
    ''' The shared constructor sets both values once before either method first runs; both are
    ''' turned into bytes as ASCII.
    ''' </summary>
    Shared Sub New()
        _encryptionKey = "<ENCRYPTION-KEY>"
        _encryptionInitVector = "<IVPHLD>"
    End Sub

    Public Shared Function EncryptData(ByVal DataToEncrypt As String) As String

        Try
            Dim encryptor As New Encryptor(EncryptionAlgorithm.TripleDes)
            Dim plainTextBytes, keyBytes, initVectorBytes, encryptedBytes As Byte()

            ' Text is encoded as UTF-8 and the result as Base64, so any Unicode input round-trips
            ' through a plain string.
            plainTextBytes = Encoding.UTF8.GetBytes(DataToEncrypt)
            keyBytes = Encoding.ASCII.GetBytes(_encryptionKey)
            initVectorBytes = Encoding.ASCII.GetBytes(_encryptionInitVector)
            encryptedBytes = encryptor.Encrypt(plainTextBytes, keyBytes, initVectorBytes)

            Return Convert.ToBase64String(encryptedBytes)
        Catch Ex As Exception
            Dim evsatoLog As New EVSATOLog
            evsatoLog.WriteEntry("RSCommon.EncryptData", "Exception", Ex.Message)
            evsatoLog.WriteEntry("RSCommon.EncryptData", "StackTrace", Ex.StackTrace)
            evsatoLog.Close()
            ' Failures are logged and give an empty string instead of an exception, so callers
            ' must treat an empty result as a possible error.
            Return ""
        End Try

    End Function

    Public Shared Function DecryptData(ByVal DataToDecrypt As String) As String

        Try
            Dim decryptor As New Decryptor(EncryptionAlgorithm.TripleDes)
            Dim decryptedBytes, keyBytes, initVectorBytes As Byte()

            keyBytes = Encoding.ASCII.GetBytes(_encryptionKey)
            initVectorBytes = Encoding.ASCII.GetBytes(_encryptionInitVector)
            ' FromBase64String throws on text that is not Base64; that lands in the catch below
            ' and yields an empty string.
            decryptedBytes = decryptor.Decrypt(Convert.FromBase64String(DataToDecrypt), keyBytes, _
                                               initVectorBytes)

            Return Encoding.UTF8.GetString(decryptedBytes)
        Catch Ex As Exception
            Dim evsatoLog As New EVSATOLog
            evsatoLog.WriteEntry("RSCommon.DecryptData", "Exception", Ex.Message)
            evsatoLog.WriteEntry("RSCommon.DecryptData", "StackTrace", Ex.StackTrace)
            evsatoLog.Close()
            Return ""
        End Try

    End Function
End Class
