/*
 * Hashes a string's UTF-8 bytes with SHA-256 and returns 64 lowercase hex digits.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace Valrefen.Revit
{
    public class ElumToolsHashHelper
    {  
        public static string ComputeSha256Hash(string rawData)
        {
            using (SHA256 sha256Hash = SHA256.Create())
            {
                byte[] hashBytes = sha256Hash.ComputeHash(Encoding.UTF8.GetBytes(rawData));
                // BitConverter gives "AB-CD-..."; removing dashes and lowercasing yields
                // "abcd...".
                return BitConverter.ToString(hashBytes).Replace("-", string.Empty).ToLowerInvariant();
            }
        }
    }
}
