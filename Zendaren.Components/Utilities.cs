/*
 * Helpers for random bytes and strings, taken from the system cryptographic generator, plus
 * byte-array truncation and XML date parsing.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using System.Xml;

namespace Zendaren.Components {
    public static class Utilities {
        private const string SaltCharacters = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789";

        public static byte[] GetCryptoRandomBytes(int count) {
            byte[] bytes = new byte[count];
            using (RNGCryptoServiceProvider rng = new RNGCryptoServiceProvider()) {
                rng.GetBytes(bytes);
            }
            return bytes;
        }

        /// <summary>A random string of letters and digits, minLength to maxLength characters long.</summary>
        public static string GetCryptoRandomBytesAsString(int minLength, int maxLength) {
            // One random byte picks the length: for minLength 8 and maxLength 12, byte 203 gives 8
            // + 203 % 5 = 11; each later byte picks a character, so byte 200 gives index 200 % 62
            // = 14, 'O'.
            int length = minLength + GetCryptoRandomBytes(1)[0] % (maxLength - minLength + 1);
            StringBuilder text = new StringBuilder(length);
            foreach (byte b in GetCryptoRandomBytes(length)) {
                text.Append(SaltCharacters[b % SaltCharacters.Length]);
            }
            return text.ToString();
        }

        /// <summary>The first count bytes of the array.</summary>
        public static byte[] GetBytes(byte[] bytes, int count) {
            byte[] result = new byte[count];
            // A count larger than the source array makes Array.Copy throw, and a count of zero
            // gives an empty array.
            Array.Copy(bytes, result, count);
            return result;
        }

        /// <summary>Reads an XML date and time as local time.</summary>
        public static DateTime ReadDateTimeLocal(string text) {
            return XmlConvert.ToDateTime(text, XmlDateTimeSerializationMode.Local);
        }
    }
}
