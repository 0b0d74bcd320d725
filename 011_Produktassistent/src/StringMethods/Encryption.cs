using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace StringMethods
{
    /// <summary>
    /// Symmetric encryption of short texts such as stored passwords: AES with a key derived from the
    /// program's pass phrase and a random salt. The result is Base64 of salt, IV and cipher text.
    /// </summary>
    public class Encryption : ViewModels.Services.IEncryptionService
    {
        private const string PassPhrase = "Produktassistent.Settings";
        private const int SaltSize = 16;

        /// <summary>Null or empty text is returned as it is.</summary>
        public static string Encrypt(string text)
        {
            if (string.IsNullOrEmpty(text))
                return text;

            var salt = new byte[SaltSize];
            using (var random = RandomNumberGenerator.Create())
                random.GetBytes(salt);

            using (var aes = CreateAes(salt))
            using (var result = new MemoryStream())
            {
                aes.GenerateIV();
                result.Write(salt, 0, salt.Length);
                result.Write(aes.IV, 0, aes.IV.Length);
                using (var crypto = new CryptoStream(result, aes.CreateEncryptor(), CryptoStreamMode.Write))
                {
                    var plain = Encoding.UTF8.GetBytes(text);
                    crypto.Write(plain, 0, plain.Length);
                }
                return Convert.ToBase64String(result.ToArray());
            }
        }

        /// <summary>Null or empty text is returned as it is; text that was not encrypted here throws.</summary>
        public static string Decrypt(string text)
        {
            if (string.IsNullOrEmpty(text))
                return text;

            var data = Convert.FromBase64String(text);
            var salt = new byte[SaltSize];
            Array.Copy(data, salt, SaltSize);

            using (var aes = CreateAes(salt))
            {
                var iv = new byte[aes.BlockSize / 8];
                Array.Copy(data, SaltSize, iv, 0, iv.Length);
                aes.IV = iv;
                int start = SaltSize + iv.Length;
                using (var decryptor = aes.CreateDecryptor())
                {
                    var plain = decryptor.TransformFinalBlock(data, start, data.Length - start);
                    return Encoding.UTF8.GetString(plain);
                }
            }
        }

        private static Aes CreateAes(byte[] salt)
        {
            var aes = Aes.Create();
            using (var key = new Rfc2898DeriveBytes(PassPhrase, salt, 10000))
                aes.Key = key.GetBytes(32);
            return aes;
        }

        string ViewModels.Services.IEncryptionService.Encrypt(string text) => Encrypt(text);

        string ViewModels.Services.IEncryptionService.Decrypt(string text) => Decrypt(text);
    }

    public static class StringExtensions
    {
        /// <summary>Decrypts a text made by Encryption.Encrypt.</summary>
        public static string Decrypt(this string text) => Encryption.Decrypt(text);
    }
}
