/*
 * Escapes tab, newline, carriage return and NUL as percent sequences behind a leading "~", and
 * reverses that. This happens only while the SupportNewLineChars feature is on; otherwise both
 * methods return their input unchanged.
 */
using System;

namespace Ixnetra.News.Olap.Helper
{
    public class TextEncoding
    {
        #region Public Functions
        public static string Encode(string s)
        {
            if (!Entities.Features.Current.Contains(Entities.FeaturesEnum.SupportNewLineChars))
                return s;

            if (s == null)
                return null;

            // Percent signs are doubled first, so the escapes added below are not escaped again.
            // For example, "a%" followed by a tab and "b" becomes "~a%%%tb", and Decode turns it
            // back.
            string encoded = s.Replace("%", "%%");

            encoded = encoded.Replace("\t", "%t");
            encoded = encoded.Replace("\n", "%n");
            encoded = encoded.Replace("\r", "%r");
            encoded = encoded.Replace("\0", "%0");

            return "~" + encoded;


        }

        public static string Decode(string s)
        {

            if (!Entities.Features.Current.Contains(Entities.FeaturesEnum.SupportNewLineChars))
                return s;

            if (s == null)
                return null;

            string decoded;

            // The "~" marker is optional when decoding, so a string without it still has its
            // percent sequences decoded.
            if (s.StartsWith("~"))
                decoded = s.Substring(1);
            else
                decoded = s;

            // Escapes are read left to right, so "%%t" is read as "%" followed by "t".
            var sb = new System.Text.StringBuilder(decoded.Length);
            for (int i = 0; i < decoded.Length; i++)
            {
                char c = decoded[i];
                // A lone "%" at the end of the string is kept as it is.
                if (c != '%' || i + 1 >= decoded.Length)
                {
                    sb.Append(c);
                    continue;
                }
                char next = decoded[++i];
                switch (next)
                {
                    case 't': sb.Append('\t'); break;
                    case 'n': sb.Append('\n'); break;
                    case 'r': sb.Append('\r'); break;
                    case '0': sb.Append('\0'); break;
                    case '%': sb.Append('%'); break;
                    // An unknown escape keeps both characters, so "%x" stays "%x".
                    default: sb.Append('%').Append(next); break;
                }
            }
            decoded = sb.ToString();

            return decoded;
        }
        #endregion


    }
}
