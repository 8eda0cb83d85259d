// Stand-in for the maker's NorthernApex.Utility library, which no registry serves: only the members
// this project calls, written from their callers.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace NorthernApex.Utility
{
    public static class ArrayEx
    {
        public static T[] GetSubset<T>(this T[] Array, int Start, int Count)
        {
            T[] subset = new T[Count];
            System.Array.Copy(Array, Start, subset, 0, Count);
            return subset;
        }

        /// <summary>Each element in the given format, joined by the separator.</summary>
        public static string AsString<T>(this T[] Array, string Format, string Separator) where T : IFormattable
            => string.Join(Separator, Array.Select(v => v.ToString(Format, CultureInfo.InvariantCulture)));

        public static T[] Clone<T>(this T[] Array) => (T[])Array?.Clone();
    }

    /// <summary>Collects bytes; words are written high byte first.</summary>
    public class ByteWriter
    {
        private readonly List<byte> mData = new List<byte>();

        public byte[] Data => mData.ToArray();

        public void Write(ushort[] Words)
        {
            foreach (ushort w in Words)
            {
                mData.Add((byte)(w >> 8));
                mData.Add((byte)w);
            }
        }
    }

    public static class Security
    {
        /// <summary>Base64 of the SHA-256 of the string's UTF-8 bytes.</summary>
        public static string EncryptStringSHA256(string Text)
        {
            using (SHA256 sha = SHA256.Create())
                return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(Text ?? "")));
        }
    }
}
