using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace GarroVik.Tools2.Utilities
{
    /// <summary>
    /// Hashing and the settings cipher used by the licence part (008) and the core (012).
    /// </summary>
    public static class clsCryptor
    {
        /// <summary>
        /// MD5 hash of the UTF-8 text as lower-case hex.
        /// </summary>
        public static string getMD5Hash(string strText)
        {
            using (MD5 oMD5 = MD5.Create())
            {
                return string.Concat(oMD5.ComputeHash(Encoding.UTF8.GetBytes(strText)).Select(b => b.ToString("x2")));
            }
        }

        /// <summary>
        /// The product's hidden settings (service address, action, field names) are encrypted with a
        /// cipher that is not part of this repository. No decoder is written for it: every call
        /// throws, and the callers report that the value could not be read.
        /// </summary>
        public static string Decrypt(string strCipherText, string strKey)
        {
            throw new NotSupportedException("The cipher of the encrypted settings is not available.");
        }
    }
}
