Imports System.Text

Imports Encryption

''' <summary>
''' Encrypts and decrypts strings with AES through the Encryption library's Encryptor and Decryptor,
''' using one shared key and initialisation vector stored as ASCII text. EncryptData turns UTF-8
''' text into Base64 ciphertext, and DecryptData reverses those steps in the opposite order. Both
''' methods write any exception and its stack trace to RSLog and return an empty string instead of
''' throwing.
''' </summary>
Public Class Crypto

    ''' <summary>
    ''' Both methods read this pair, so a value encrypted here decrypts only with the same key and
    ''' vector.
    ''' </summary>
    Private Shared _encryptionKey As String = "<ENCRYPTION_KEY>"
    Private Shared _encryptionInitVector As String = "<INIT_VECTOR>"

    Public Shared Function EncryptData(DataToEncrypt As String) As String

        Try
            Dim theEncryptor As New Encryption.Encryptor(Encryption.EncryptionAlgorithm.AES) ' Encrypt using AES
            Dim theDataToEncrypt As Byte() = Encoding.UTF8.GetBytes(DataToEncrypt)

            Dim theKey As Byte() = ASCIIEncoding.ASCII.GetBytes(_encryptionKey)

            Dim theIV As Byte() = ASCIIEncoding.ASCII.GetBytes(_encryptionInitVector)

            Dim theEncryptedData As Byte() = theEncryptor.Encrypt(theDataToEncrypt, theKey, theIV)
            ' Base64 keeps the ciphertext as text, and DecryptData expects exactly this form.
            Return Convert.ToBase64String(theEncryptedData)
        Catch ex As Exception
            Dim log As New RSLog
            log.WriteEntry("RSCommon.EncryptData", "Exception", ex.Message)
            log.WriteEntry("RSCommon.EncryptData", "StackTrace", ex.StackTrace)
            log.Close()
            Return ""
        End Try

    End Function

    Public Shared Function DecryptData(DataToDecrypt As String) As String

        Try
            Dim theDecryptor As New Encryption.Decryptor(Encryption.EncryptionAlgorithm.AES) ' Decrypt using AES

            Dim theKey As Byte() = ASCIIEncoding.ASCII.GetBytes(_encryptionKey)

            Dim theIV As Byte() = ASCIIEncoding.ASCII.GetBytes(_encryptionInitVector)

            ' Input that is not valid Base64 throws here and ends in the catch below, returning an
            ' empty string.
            Dim theEncryptedData As Byte() = Convert.FromBase64String(DataToDecrypt)
            Dim theDecryptedData As Byte() = theDecryptor.Decrypt(theEncryptedData, theKey, theIV)
            Return Encoding.UTF8.GetString(theDecryptedData)
        Catch ex As Exception
            Dim log As New RSLog
            log.WriteEntry("RSCommon.DecryptData", "Exception", ex.Message)
            log.WriteEntry("RSCommon.DecryptData", "StackTrace", ex.StackTrace)
            log.Close()
            Return ""
        End Try

    End Function

End Class
