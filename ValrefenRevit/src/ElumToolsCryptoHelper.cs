/*
 * Derives an AES key and IV from a passphrase with PBKDF2 (Rfc2898DeriveBytes, fixed salt, 100,000
 * iterations) and uses them to encrypt and decrypt byte arrays with the defaults of Aes.Create.
 * Call DeriveKeyAndIV first and pass the same key and IV to both Encrypt and Decrypt; because the
 * salt is fixed, one passphrase always yields the same pair.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using System.IO;

namespace Valrefen.Revit
{
    public class ElumToolsCryptoHelper
    {
        // It's good practice to generate this once globally, but for simplicity we make it fixed here
        private static readonly byte[] Salt = Encoding.UTF8.GetBytes("SALT_PLACEHOLDER");

        // Replace this with your own strong passphrase always in practice!
        private const string DefaultPassphrase = "PASSPHRASE_PLACEHOLDER";

        private const int Iterations = 100000;

        /// <summary>
        /// A null passphrase falls back to the built-in one; the incoming key and iv are replaced,
        /// not read.
        /// </summary>
        public static void DeriveKeyAndIV(ref byte[] key, ref byte[] iv, string passphrase = null)
        {
            if (passphrase == null)
                passphrase = DefaultPassphrase;

            using (var keyDerivationFunction = new Rfc2898DeriveBytes(passphrase, Salt, Iterations))
            {
                // Successive GetBytes calls continue one derived stream, so the 32-byte key
                // (AES-256) comes first and the IV is the next 16 bytes; swapping the calls
                // changes both.
                key = keyDerivationFunction.GetBytes(32);
                iv = keyDerivationFunction.GetBytes(16);
            }
        }

        public static byte[] Encrypt(byte[] data, byte[] key, byte[] iv)
        {
            using (var aes = Aes.Create())
            {
                aes.Key = key;
                aes.IV = iv;

                using (var ms = new MemoryStream())
                using (var cs = new CryptoStream(ms, aes.CreateEncryptor(), CryptoStreamMode.Write))
                {
                    cs.Write(data, 0, data.Length);
                    // FlushFinalBlock writes the last padded block; reading ms before it would
                    // lose the tail.
                    cs.FlushFinalBlock();
                    return ms.ToArray();
                }
            }
        }

        public static byte[] Decrypt(byte[] data, byte[] key, byte[] iv)
        {
            using (var aes = Aes.Create())
            {
                aes.Key = key;
                aes.IV = iv;

                using (var ms = new MemoryStream())
                using (var cs = new CryptoStream(new MemoryStream(data), aes.CreateDecryptor(), CryptoStreamMode.Read))
                {
                    cs.CopyTo(ms);
                    return ms.ToArray();
                }
            }
        }

        public static string GetDefaultPassphrase()
        {
            return DefaultPassphrase;
        }
    }
}
