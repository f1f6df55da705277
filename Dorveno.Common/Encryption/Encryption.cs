/*
 * Encrypts or decrypts a whole byte array in one call with AES or TripleDES, using the key and IV
 * the caller passes. Encryptor and Decryptor only keep the chosen algorithm and pass the work to
 * Transformer.Run. Run creates the algorithm with its .NET defaults (CBC mode, PKCS7 padding),
 * writes the data through a CryptoStream into memory and returns the result.
 */
using System;
using System.IO;
using System.Security.Cryptography;

// Symmetric encryption used by Dorveno.Common.Crypto (007), Crypto (011) and the scheduler's Crypto (012).
namespace Encryption
{
    public enum EncryptionAlgorithm
    {
        TripleDES,
        AES
    }

    internal static class Transformer
    {
        internal static byte[] Run(EncryptionAlgorithm algorithm, bool encrypt, byte[] data, byte[] key, byte[] iv)
        {
            using (SymmetricAlgorithm alg = algorithm == EncryptionAlgorithm.AES ? (SymmetricAlgorithm)Aes.Create() : TripleDES.Create())
            using (ICryptoTransform transform = encrypt ? alg.CreateEncryptor(key, iv) : alg.CreateDecryptor(key, iv))
            using (MemoryStream ms = new MemoryStream())
            {
                // The CryptoStream is disposed before ms.ToArray so that its final padded block is
                // written, or checked and stripped when decrypting. Reading ms before that would
                // miss the last block. ToArray still works after the stream has closed ms.
                using (CryptoStream cs = new CryptoStream(ms, transform, CryptoStreamMode.Write))
                {
                    cs.Write(data, 0, data.Length);
                }
                return ms.ToArray();
            }
        }
    }

    public class Encryptor
    {
        private readonly EncryptionAlgorithm _algorithm;

        public Encryptor(EncryptionAlgorithm algorithm)
        {
            _algorithm = algorithm;
        }

        public byte[] Encrypt(byte[] data, byte[] key, byte[] iv)
        {
            return Transformer.Run(_algorithm, true, data, key, iv);
        }
    }

    public class Decryptor
    {
        private readonly EncryptionAlgorithm _algorithm;

        public Decryptor(EncryptionAlgorithm algorithm)
        {
            _algorithm = algorithm;
        }

        public byte[] Decrypt(byte[] data, byte[] key, byte[] iv)
        {
            return Transformer.Run(_algorithm, false, data, key, iv);
        }
    }
}
