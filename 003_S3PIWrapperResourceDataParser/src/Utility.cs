using System.Text;

namespace System
{
    /// <summary>
    /// Helpers the parsers reach as Utility.HexEncoding from any namespace that imports System.
    /// </summary>
    public static class Utility
    {
        /// <summary>
        /// Converts between bytes and hex text, two digits a byte in array order, so that
        /// GetBytes(ToString(b)) gives b back.
        /// </summary>
        public static class HexEncoding
        {
            public static string ToString(byte[] bytes)
            {
                StringBuilder hex = new StringBuilder(bytes.Length * 2);
                foreach (byte b in bytes) hex.Append(b.ToString("X2"));
                return hex.ToString();
            }

            /// <summary>
            /// Reads pairs of hex digits into bytes; characters that are not hex digits are
            /// skipped and counted in discarded, and an odd last digit is dropped.
            /// </summary>
            public static byte[] GetBytes(string hex, out int discarded)
            {
                StringBuilder digits = new StringBuilder(hex.Length);
                discarded = 0;
                foreach (char c in hex)
                {
                    if (Uri.IsHexDigit(c)) digits.Append(c); else discarded++;
                }
                byte[] bytes = new byte[digits.Length / 2];
                for (int i = 0; i < bytes.Length; i++) bytes[i] = Convert.ToByte(digits.ToString(i * 2, 2), 16);
                return bytes;
            }
        }
    }

    /// <summary>Thrown when an argument has the wrong length.</summary>
    public class ArgumentLengthException : Exception
    {
        public ArgumentLengthException(string message) : base(message) { }
    }
}
