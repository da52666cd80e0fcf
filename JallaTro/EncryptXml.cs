// Symmetric encryption of settings text: AES-256 with a key derived from the passphrase, authenticated by HMAC-SHA256, as Base64.
using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace JallaTro
{
    /// <summary>
    /// The Base64 output holds the salt (16 bytes), the IV (16 bytes), the AES ciphertext and then
    /// a 32-byte HMAC-SHA256 over everything before it. A fresh random salt and IV on each call
    /// make two encryptions of the same text differ.
    /// </summary>
    public static class EncryptXml
    {
        private const int SaltSize = 16, IvSize = 16, MacSize = 32, Iterations = 10000;

        public static string EncryptText(string text, string passphrase)
        {
            byte[] salt = RandomBytes(SaltSize), iv = RandomBytes(IvSize);
            // Both keys come from one PBKDF2 run over the salt. DecryptText reads that salt back
            // and so gets the same pair for the same passphrase.
            DeriveKeys(passphrase, salt, out byte[] aesKey, out byte[] macKey);
            byte[] cipher;
            using (var aes = Aes.Create())
            using (var enc = aes.CreateEncryptor(aesKey, iv))
            {
                byte[] plain = Encoding.UTF8.GetBytes(text);
                // Aes.Create defaults to CBC with PKCS7 padding, so the ciphertext is rounded up
                // to whole 16-byte blocks: 5 bytes of text give 16, and 16 bytes give 32.
                cipher = enc.TransformFinalBlock(plain, 0, plain.Length);
            }
            byte[] body = salt.Concat(iv).Concat(cipher).ToArray();
            using (var hmac = new HMACSHA256(macKey))
            {
                return Convert.ToBase64String(body.Concat(hmac.ComputeHash(body)).ToArray());
            }
        }

        public static string DecryptText(string cipherText, string passphrase)
        {
            byte[] all = Convert.FromBase64String(cipherText);
            // The minimum of 80 bytes is the salt, IV and MAC plus one padded block. Shorter input
            // would make the slices below meaningless. Text that is not valid Base64 throws
            // FormatException one line earlier.
            if (all.Length < SaltSize + IvSize + MacSize + 16) throw new CryptographicException("The encrypted text is too short.");
            byte[] body = all.Take(all.Length - MacSize).ToArray();
            byte[] salt = body.Take(SaltSize).ToArray(), iv = body.Skip(SaltSize).Take(IvSize).ToArray();
            DeriveKeys(passphrase, salt, out byte[] aesKey, out byte[] macKey);
            using (var hmac = new HMACSHA256(macKey))
            {
                byte[] mac = hmac.ComputeHash(body);
                int diff = 0;
                // Every byte is compared without an early exit, so the time taken does not depend
                // on where the first difference lies. The MAC is checked before anything is
                // decrypted.
                for (int i = 0; i < MacSize; i++) diff |= mac[i] ^ all[body.Length + i];
                if (diff != 0) throw new CryptographicException("Wrong passphrase or damaged encrypted text.");
            }
            using (var aes = Aes.Create())
            using (var dec = aes.CreateDecryptor(aesKey, iv))
            {
                int start = SaltSize + IvSize;
                return Encoding.UTF8.GetString(dec.TransformFinalBlock(body, start, body.Length - start));
            }
        }

        private static byte[] RandomBytes(int count)
        {
            var bytes = new byte[count];
            using (var rng = RandomNumberGenerator.Create()) rng.GetBytes(bytes);
            return bytes;
        }

        private static void DeriveKeys(string passphrase, byte[] salt, out byte[] aesKey, out byte[] macKey)
        {
            using (var kdf = new Rfc2898DeriveBytes(passphrase, salt, Iterations, HashAlgorithmName.SHA256))
            {
                aesKey = kdf.GetBytes(32);
                // Successive GetBytes calls on one instance continue the same output stream, so
                // the AES key is bytes 0 to 31 and the HMAC key bytes 32 to 63.
                macKey = kdf.GetBytes(32);
            }
        }
    }
}
