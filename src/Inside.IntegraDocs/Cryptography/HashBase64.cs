using System;
using System.Security.Cryptography;
using System.Text;

namespace Inside.Cryptography
{
    /// <summary>
    /// One-way code for a link: the SHA-256 hash of the text's UTF-8 bytes, written as Base64.
    /// The same text always gives the same code; the code may hold '+', '/' and '=', which the
    /// callers URL-encode.
    /// </summary>
    public static class HashBase64
    {
        public static string Encrypt(string texto)
        {
            using (var sha = SHA256.Create())
                return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(texto ?? string.Empty)));
        }
    }
}
