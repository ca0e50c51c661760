using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace JALRAREN.Common.Encryption
{
    /// <summary>
    /// AES-256 (CBC, PKCS7) text encryption with a key derived from a pass phrase and a salt
    /// (PBKDF2). The result is Base64 text. Without a given init vector a random one is made and
    /// stored in front of the cipher text.
    /// </summary>
    public static class AES2
    {
        private const string DefaultSalt = "JALRAREN.Common.Encryption.AES2";
        private const int Iterations = 1000;

        public static string Encrypt(string plainText, string passPhrase)
        {
            using (Aes aes = CreateAes(passPhrase, null))
            {
                aes.GenerateIV();
                using (var output = new MemoryStream())
                {
                    output.Write(aes.IV, 0, aes.IV.Length);
                    using (var crypto = new CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write))
                    {
                        byte[] data = Encoding.UTF8.GetBytes(plainText);
                        crypto.Write(data, 0, data.Length);
                    }
                    return Convert.ToBase64String(output.ToArray());
                }
            }
        }

        /// <summary>
        /// Throws (FormatException or CryptographicException) when the text was not made with this
        /// pass phrase and salt.
        /// </summary>
        public static string Decrypt(string cipherText, string passPhrase, string saltValue = null, string initVector = null)
        {
            byte[] data = Convert.FromBase64String(cipherText);
            using (Aes aes = CreateAes(passPhrase, saltValue))
            {
                int offset = 0;
                if (initVector == null)
                {
                    byte[] iv = new byte[16];
                    if (data.Length < iv.Length) throw new CryptographicException("Cipher text is too short.");
                    Array.Copy(data, iv, iv.Length);
                    aes.IV = iv;
                    offset = iv.Length;
                }
                else
                {
                    byte[] iv = new byte[16];
                    byte[] given = Encoding.UTF8.GetBytes(initVector);
                    Array.Copy(given, iv, Math.Min(given.Length, iv.Length));
                    aes.IV = iv;
                }

                using (ICryptoTransform decryptor = aes.CreateDecryptor())
                {
                    byte[] plain = decryptor.TransformFinalBlock(data, offset, data.Length - offset);
                    return Encoding.UTF8.GetString(plain);
                }
            }
        }

        private static Aes CreateAes(string passPhrase, string saltValue)
        {
            byte[] salt;
            using (SHA256 sha = SHA256.Create())
                salt = sha.ComputeHash(Encoding.UTF8.GetBytes(saltValue ?? DefaultSalt));

            Aes aes = Aes.Create();
            aes.Mode = CipherMode.CBC;
            aes.Padding = PaddingMode.PKCS7;
            using (var keyBytes = new Rfc2898DeriveBytes(Encoding.UTF8.GetBytes(passPhrase ?? ""), salt, Iterations))
                aes.Key = keyBytes.GetBytes(32);
            return aes;
        }
    }
}
