/*
 * Converts strings to and from Base64 Triple DES ciphertext, using the Encryption library's
 * Encryptor and Decryptor. Both methods share one static key and initialization vector.
 * EncryptData encodes the text as UTF-8, encrypts it and Base64-encodes the result; DecryptData
 * undoes those steps in reverse order. On any exception, either method writes the message and
 * stack trace to a new Log and returns an empty string instead of throwing.
 */
using System;
using System.Text;
using Encryption;
using System.Data;

namespace Dorveno.Common
{
    public class Crypto : Dorveno.Common.RSBase
    {
        /// <summary>
        /// Both directions read these two fields, so changing either one leaves earlier ciphertext
        /// unreadable by DecryptData.
        /// </summary>
        private static string _encryptionKey = "YOUR-3DES-KEY-16";
        private static string _encryptionInitVector = "YOUR-IV8";

        public static string EncryptData(string DataToEncrypt)
        {
            try
            {
                byte[] bytDataToEncrypt = Encoding.UTF8.GetBytes(DataToEncrypt);
                byte[] bytKey = Encoding.ASCII.GetBytes(_encryptionKey);
                byte[] bytIV = Encoding.ASCII.GetBytes(_encryptionInitVector);
                Encryption.Encryptor e = new Encryption.Encryptor(Encryption.EncryptionAlgorithm.TripleDES);
                // Base64 lets the binary ciphertext be stored or passed as plain text.
                return Convert.ToBase64String(e.Encrypt(bytDataToEncrypt, bytKey, bytIV));
            }
            catch (Exception MyErr)
            {
                Log oLog = new Log();
                oLog.WriteEntry("RSCommon.EncryptData", "Exception", MyErr.Message);
                oLog.WriteEntry("RSCommon.EncryptData", "StackTrace", MyErr.StackTrace);
                oLog.Close();
                return "";
            }
        }

        public static string DecryptData(string DataToDecrypt)
        {
            try
            {
                Encryption.Decryptor d = new Encryption.Decryptor(Encryption.EncryptionAlgorithm.TripleDES);
                byte[] bytKey = Encoding.ASCII.GetBytes(_encryptionKey);
                byte[] bytIV = Encoding.ASCII.GetBytes(_encryptionInitVector);
                // Malformed Base64 throws here before decryption starts and ends up in the catch
                // below.
                byte[] bytDataToDecrypt = d.Decrypt(Convert.FromBase64String(DataToDecrypt), bytKey, bytIV);

                // This must stay UTF-8 to match the encoding EncryptData used.
                return Encoding.UTF8.GetString(bytDataToDecrypt);
            }
            catch (Exception MyErr)
            {
                Log oLog = new Log();
                oLog.WriteEntry("RSCommon.DecryptData", "Exception", MyErr.Message);
                oLog.WriteEntry("RSCommon.DecryptData", "StackTrace", MyErr.StackTrace);
                oLog.Close();
                return "";
            }
        }
    }
}
