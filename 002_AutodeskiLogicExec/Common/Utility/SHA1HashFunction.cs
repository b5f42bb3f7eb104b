/*
 * Gives a string a fixed 40-character fingerprint: SHA-1 yields 20 bytes, each printed as two hex
 * digits, so equal text always gives the same value.
 */
using System.Security.Cryptography;
using System.Text;

namespace Autodesk.iLogic.Common.Utility
{
    public static class SHA1HashFunction
    {
        /// <summary>
        /// SHA-1 of the text's UTF-8 bytes, as lower-case hexadecimal.
        /// </summary>
        public static string CalculateHash(string text)
        {
            using (SHA1 sha1 = SHA1.Create())
            {
                byte[] hash = sha1.ComputeHash(Encoding.UTF8.GetBytes(text));
                StringBuilder sb = new StringBuilder(hash.Length * 2);
                // The "x2" format pads every byte to two digits, so 0x0A becomes "0a" and the
                // length stays fixed.
                foreach (byte b in hash)
                    sb.Append(b.ToString("x2"));
                return sb.ToString();
            }
        }
    }
}
