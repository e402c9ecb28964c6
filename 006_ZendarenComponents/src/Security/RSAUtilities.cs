using System;
using System.Security.Cryptography;

namespace Zendaren.Components.Security {
    public static class RSAUtilities {
        private const int SnkPublicKeyHeaderSize = 12;

        /// <summary>
        /// Reads a CryptoAPI key blob as a strong-name key file holds it: a key pair (.snk) or a
        /// public key, the latter with or without the 12-byte strong-name header.
        /// </summary>
        public static RSA GetRSAFromSnkBytes(byte[] snkBytes) {
            byte[] blob = snkBytes;
            if (blob.Length > SnkPublicKeyHeaderSize && blob[0] != 0x06 && blob[0] != 0x07) {
                blob = new byte[snkBytes.Length - SnkPublicKeyHeaderSize];
                Array.Copy(snkBytes, SnkPublicKeyHeaderSize, blob, 0, blob.Length);
            }
            RSACryptoServiceProvider rsa = new RSACryptoServiceProvider();
            rsa.ImportCspBlob(blob);
            return rsa;
        }
    }
}
