using System.Security.Cryptography;

namespace Zendaren.Components.Security {
    public static class RSAEncryption {
        /// <summary>Encrypts data (PKCS#1 v1.5 padding) with the public key of a key blob.</summary>
        public static byte[] Encrypt(byte[] data, byte[] publicKeySnkBytes) {
            using (RSACryptoServiceProvider rsa = (RSACryptoServiceProvider)RSAUtilities.GetRSAFromSnkBytes(publicKeySnkBytes)) {
                return rsa.Encrypt(data, false);
            }
        }
    }
}
