/*
 * Makes a password hash by joining the data and salt bytes and hashing them with SHA-1, which
 * gives 20 bytes for any input length.
 */
using System;
using System.Security.Cryptography;

namespace Zendaren.Components.Security {
    public static class PasswordHashing {
        /// <summary>The SHA-1 hash of the data followed by the salt.</summary>
        public static byte[] CreateHashedPassword(byte[] data, byte[] salt) {
            // For example, 5 data bytes and 4 salt bytes fill a 9-byte buffer, with the salt
            // starting at offset 5.
            byte[] salted = new byte[data.Length + salt.Length];
            Buffer.BlockCopy(data, 0, salted, 0, data.Length);
            Buffer.BlockCopy(salt, 0, salted, data.Length, salt.Length);
            using (SHA1 sha = SHA1.Create()) {
                return sha.ComputeHash(salted);
            }
        }
    }
}
