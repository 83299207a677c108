/*
 * Encrypts and decrypts text, byte arrays and files with Triple DES, storing ciphertext as Base64
 * text and plain text as UTF-16. A string key is hashed with MD5 to get the 16-byte key; the IV
 * either comes from hashing that hash again or is passed in. The file methods read the whole file
 * as text, transform it and write it back, going through a temporary file when input and output
 * are the same path. Most operations log failures and return null or false, but Decrypt and
 * DecryptFromFile let Base64 and file errors reach the caller.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Valrefen.Core
{
    public class ValrefenEncryption : IDisposable
    {
        #region  CONSTRUCTION

        /// <summary>
        /// Initializes a new instance of the ValrefenEncryption class.
        /// </summary>
        public ValrefenEncryption()
        {
            // The provider creates a random key and IV, so only this instance can decrypt what it
            // encrypts.
            Provider = new TripleDESCryptoServiceProvider();
        }

        /// <summary>
        /// Initializes a new instance of the ValrefenEncryption class. The IV is taken from the key
        /// too, so a new instance built from the same key decrypts what this one encrypted.
        /// </summary>
        /// <param name="key">Encryption key.</param>
        public ValrefenEncryption(string key)
        {
            var md5 = new MD5CryptoServiceProvider();
            // MD5 gives 16 bytes, which Triple DES accepts as a two-part key.
            var keyHash = md5.ComputeHash(Encoding.ASCII.GetBytes(key));
            // The IV is the first 8 bytes of the MD5 hash of the key hash, matching the 8-byte
            // Triple DES block, so equal keys always give equal IVs.
            Provider = new TripleDESCryptoServiceProvider { Key = keyHash, IV = md5.ComputeHash(keyHash).Take(8).ToArray() };
        }
        /// <summary>
        /// Initializes a new instance of the ValrefenEncryption class.
        /// </summary>
        /// <param name="key">Encryption key.</param>
        /// <param name="iv">Initialization vector.</param>
        public ValrefenEncryption(string key, byte[] iv)
        {
            var md5 = new MD5CryptoServiceProvider();
            Provider = new TripleDESCryptoServiceProvider { Key = md5.ComputeHash(Encoding.ASCII.GetBytes(key)), IV = iv };
        }

        #endregion

        #region  FIELDS

        private TripleDESCryptoServiceProvider Provider;

        /// <summary>
        /// "Unicode" is UTF-16 little-endian, the same encoding as the decoding step in
        /// DecryptData.
        /// </summary>
        private readonly Encoding Encoding = Encoding.GetEncoding("Unicode");

        #endregion

        #region  METHODS

        public string Encrypt(string text)
        {
            return EncryptData(Encoding.GetBytes(text));
        }

        public string EncryptData(byte[] data)
        {
            try
            {
                using (var msEncrypt = new MemoryStream())
                {
                    using (var encrypt = new CryptoStream(msEncrypt, Provider.CreateEncryptor(Provider.Key, Provider.IV), CryptoStreamMode.Write))
                    {
                        encrypt.Write(data, 0, data.Length);
                        // FlushFinalBlock writes the padded last block; without it the Base64
                        // output would lack the final block.
                        encrypt.FlushFinalBlock();
                        return Convert.ToBase64String(msEncrypt.ToArray());
                    }
                }
            }
            catch (Exception e)
            {
                e.Log("Could not encrypt text.");
                return null;
            }
        }

        public bool EncryptToFile(string filepath, string text)
        {
            try
            {
                // Encrypt returns null on failure, and that value is written as is.
                File.WriteAllText(filepath, Encrypt(text));
                return true;
            }
            catch (Exception e)
            {
                e.Log("Could not write file.");
                return false;
            }
        }

        public string Decrypt(string text)
        {
            // Base64 parsing runs outside DecryptData's try, so malformed text throws a
            // FormatException to the caller.
            return DecryptData(Convert.FromBase64String(text));
        }


        public string DecryptData(byte[] data)
        {
            try
            {
                using (var msDecrypt = new MemoryStream(data))
                {
                    using (var cdDecrypt = new CryptoStream(msDecrypt, Provider.CreateDecryptor(Provider.Key, Provider.IV), CryptoStreamMode.Read))
                    {
                        // With padding, plain text is never longer than the cipher text, so a
                        // buffer of data.Length bytes can hold all of it.
                        var toEncrypt = new byte[data.Length];
                        var totalRead = 0;
                        int read;
                        // Read may return fewer bytes than asked, so reading repeats until 0 is
                        // returned or the buffer is full.
                        while (totalRead < data.Length && (read = cdDecrypt.Read(toEncrypt, totalRead, data.Length - totalRead)) > 0)
                        {
                            totalRead += read;
                        }
                        return Encoding.GetString(toEncrypt, 0, totalRead);
                    }
                }
            }
            catch (Exception e)
            {
                e.Log("Could not decrypt text.");
                return null;
            }
        }

        public string DecryptFromFile(string filepath)
        {
            // Unlike EncryptToFile, reading the file and Base64 parsing are not caught here.
            return DecryptData(Convert.FromBase64String(File.ReadAllText(filepath)));
        }

        public void EncryptFile(string fileName)
        {
            EncryptOrDecryptFile(fileName, fileName, true);
        }

        public void EncryptFile(string inputFileName, string outputFileName)
        {
            EncryptOrDecryptFile(inputFileName, outputFileName, true);
        }

        public void DecryptFile(string fileName)
        {
            EncryptOrDecryptFile(fileName, fileName, false);
        }

        public void DecryptFile(string inputFileName, string outputFileName)
        {
            EncryptOrDecryptFile(inputFileName, outputFileName, false);
        }

        private void EncryptOrDecryptFile(string inputFileName, string outputFileName, bool encrypt)
        {
            try
            {
                // An exact ordinal string comparison: only identical path strings take the
                // temporary-file route.
                var sameFileForOutput = inputFileName == outputFileName;

                if (sameFileForOutput)
                {
                    // Writing to a temporary file first keeps the original file intact if the
                    // transformation fails.
                    outputFileName = Path.GetTempFileName();
                }

                var text = File.ReadAllText(inputFileName);

                if (encrypt)
                {
                    if (!EncryptToFile(outputFileName, text))
                    {
                        // On failure the temporary file is deleted and the original is left
                        // unchanged.
                        if (sameFileForOutput) File.Delete(outputFileName);
                        return;
                    }
                }
                else
                {
                    var decrypted = Decrypt(text);
                    if (decrypted is null)
                    {
                        if (sameFileForOutput) File.Delete(outputFileName);
                        return;
                    }
                    File.WriteAllText(outputFileName, decrypted);
                }

                if (sameFileForOutput)
                {
                    // The result overwrites the original only after it was written out completely.
                    File.Copy(outputFileName, inputFileName, true);
                    File.Delete(outputFileName);
                }
            }
            catch (Exception e)
            {
                // Failures of any step, including Base64 parsing during decryption, are logged
                // with the input file name and not rethrown.
                if (encrypt)
                {
                    e.Log("Could not encrypt file:  " + Environment.NewLine + inputFileName);
                }
                else
                {
                    e.Log("Could not decrypt file:  " + Environment.NewLine + inputFileName);
                }
            }
        }

        #region  IDisposable Support
        #region  FIELDS

        private bool DisposedValue = false; // To detect redundant calls

        #endregion

        protected virtual void Dispose(bool disposing)
        {
            // The provider is disposed only on the first call, and only when called through
            // Dispose.
            if (!DisposedValue)
            {
                if (disposing && Provider != null)
                {
                    Provider.Dispose();
                    Provider = null;
                }
            }
            DisposedValue = true;
        }

        public void Dispose()
        {
            Dispose(true);
        }
        #endregion
        #endregion
    }

}
