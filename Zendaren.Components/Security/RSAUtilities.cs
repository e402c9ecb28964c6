using System.Security.Cryptography;

namespace Zendaren.Components.Security {
    public static class RSAUtilities {
        /// <summary>
        /// Reads a CryptoAPI key blob as a strong-name key file holds it: a key pair (.snk) or a
        /// public key.
        /// </summary>
        public static RSA GetRSAFromSnkBytes(byte[] snkBytes) {
            RSACryptoServiceProvider rsa = new RSACryptoServiceProvider();
            rsa.ImportCspBlob(snkBytes);
            return rsa;
        }
    }
}
