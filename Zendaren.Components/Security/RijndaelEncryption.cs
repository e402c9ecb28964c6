using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Zendaren.Components.Security {
    /// <summary>
    /// Rijndael (AES, CBC, PKCS7) with a key set from one byte array: the whole array is the key,
    /// its first 16 bytes the initialisation vector.
    /// </summary>
    public class RijndaelEncryption {
        private byte[] key;
        private byte[] initVector;

        public void SetKeyAndInitVector(byte[] keyBytes) {
            key = (byte[])keyBytes.Clone();
            initVector = new byte[16];
            Array.Copy(keyBytes, initVector, Math.Min(16, keyBytes.Length));
        }

        /// <summary>Encrypts the UTF-8 bytes of the text and returns them as Base64.</summary>
        public string Encrypt(string text) {
            return Convert.ToBase64String(Encrypt(Encoding.UTF8.GetBytes(text)));
        }

        public byte[] Encrypt(byte[] data) {
            using (RijndaelManaged rijndael = new RijndaelManaged())
            using (ICryptoTransform encryptor = rijndael.CreateEncryptor(key, initVector))
            using (MemoryStream output = new MemoryStream()) {
                using (CryptoStream crypto = new CryptoStream(output, encryptor, CryptoStreamMode.Write)) {
                    crypto.Write(data, 0, data.Length);
                }
                return output.ToArray();
            }
        }
    }
}
