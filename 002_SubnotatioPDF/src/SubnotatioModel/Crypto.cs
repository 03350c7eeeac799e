namespace SubnotatioModel
{
using System;
using System.Security.Cryptography;
using System.Text;

#region Crypto

public static class Crypto
{
    /// <summary>
    /// cipherText is Base64 of a 16-byte IV followed by the AES-CBC (PKCS7) cipher text; the key is
    /// the SHA-256 hash of sharedSecret's UTF-8 bytes. Gives back the UTF-8 text.
    /// </summary>
    public static string DecryptStringAES(string cipherText, string sharedSecret)
    {
        byte[] data = Convert.FromBase64String(cipherText);
        using (Aes aes = Aes.Create())
        using (SHA256 sha = SHA256.Create())
        {
            aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(sharedSecret));
            byte[] iv = new byte[16];
            Array.Copy(data, iv, 16);
            aes.IV = iv;
            using (ICryptoTransform decryptor = aes.CreateDecryptor())
                return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 16, data.Length - 16));
        }
    }
}

#endregion
}
