/*
 * The client-side Zendaren security helpers are checked against System.Security.Cryptography.
 * RijndaelEncryption output must decrypt with the same key and its first 16 bytes as vector.
 * RSAEncryption output must decrypt with the private key, from a bare public key blob or one with
 * a 12-byte header. PasswordHashing output must equal the SHA-1 of data plus salt. A server
 * signature over that hash must verify through a key rebuilt by RSAUtilities.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using Xunit;
using Zendaren.Components.Security;

namespace Zendaren.Components.Tests {
    /// <summary>
    /// What the client side of the token exchange produces must be readable by a server that holds
    /// the key, with .NET's own cryptography.
    /// </summary>
    public class SecurityTests {
        /// <summary>
        /// One static 1024-bit key pair serves all tests, so it is generated only once.
        /// </summary>
        private static readonly RSACryptoServiceProvider ServerKey = new RSACryptoServiceProvider(1024);

        [Fact]
        public void RijndaelEncryptionIsReadBackWithTheKeyAndItsFirstSixteenBytesAsVector() {
            byte[] key = Utilities.GetCryptoRandomBytes(32);
            RijndaelEncryption rije = new RijndaelEncryption();
            rije.SetKeyAndInitVector(key);
            // The string overload returns Base64 text, while the byte overload returns raw cipher
            // bytes.
            string cipherText = rije.Encrypt("salt12345Admin");
            byte[] cipherBytes = rije.Encrypt(new byte[] { 1, 2, 3 });

            using (RijndaelManaged aes = new RijndaelManaged()) {
                ICryptoTransform decryptor = aes.CreateDecryptor(key, Utilities.GetBytes(key, 16));
                byte[] data = Convert.FromBase64String(cipherText);
                Assert.Equal("salt12345Admin", Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 0, data.Length)));
                // Each check gets its own decryptor, both built from the same key and vector.
                decryptor = aes.CreateDecryptor(key, Utilities.GetBytes(key, 16));
                Assert.Equal(new byte[] { 1, 2, 3 }, decryptor.TransformFinalBlock(cipherBytes, 0, cipherBytes.Length));
            }
        }

        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void RSAEncryptionIsDecryptedWithThePrivateKeyOfAPublicKeyBlob(bool withStrongNameHeader) {
            byte[] blob = ServerKey.ExportCspBlob(false);
            if (withStrongNameHeader) {
                byte[] withHeader = new byte[blob.Length + 12];
                Array.Copy(blob, 0, withHeader, 12, blob.Length);
                // The header is 12 bytes, mostly zero with three bytes set, and the blob follows
                // it. RSAEncryption.Encrypt must accept the blob with or without it.
                withHeader[0] = 0; withHeader[4] = 4; withHeader[8] = (byte)blob.Length;
                blob = withHeader;
            }
            byte[] secret = Utilities.GetCryptoRandomBytes(32);
            // Passing false to Decrypt selects PKCS#1 v1.5 padding, so Encrypt must use that
            // padding.
            Assert.Equal(secret, ServerKey.Decrypt(RSAEncryption.Encrypt(secret, blob), false));
        }

        [Fact]
        public void HashedPasswordIsTheSha1OfDataAndSaltAndVerifiesAServerSignature() {
            byte[] data = Encoding.UTF8.GetBytes("token" + "2026-12-15T12:00:00");
            byte[] hash = PasswordHashing.CreateHashedPassword(data, new byte[] { 9 });
            using (SHA1 sha = SHA1.Create()) {
                // Salt byte 9 is the tab character in UTF-8, so the hash is the SHA-1 of the data
                // followed by "\t".
                Assert.Equal(sha.ComputeHash(Encoding.UTF8.GetBytes("token" + "2026-12-15T12:00:00\t")), hash);
            }
            byte[] signature = ServerKey.SignHash(hash, CryptoConfig.MapNameToOID("SHA1"));
            // The client rebuilds the key from the public blob only, and the cast relies on it
            // being an RSACryptoServiceProvider.
            RSACryptoServiceProvider client = (RSACryptoServiceProvider)RSAUtilities.GetRSAFromSnkBytes(ServerKey.ExportCspBlob(false));
            Assert.True(client.VerifyHash(hash, CryptoConfig.MapNameToOID("SHA1"), signature));
            // A hash made with an empty salt fails against the same signature, which shows the
            // salt is part of the hashed bytes.
            Assert.False(client.VerifyHash(PasswordHashing.CreateHashedPassword(data, new byte[0]), CryptoConfig.MapNameToOID("SHA1"), signature));
        }
    }
}
