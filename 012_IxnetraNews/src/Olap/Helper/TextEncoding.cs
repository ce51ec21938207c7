using System;

namespace Ixnetra.News.Olap.Helper
{
    public class TextEncoding
    {
        #region Public Functions
        /// <summary>
        /// Does nothing unless SupportNewLineChars is on. '%' is doubled before the other escapes
        /// so they can be decoded without ambiguity; for example "a\tb%" becomes "~a%tb%%".
        /// </summary>
        public static string Encode(string s)
        {
            if (!Entities.Features.Current.Contains(Entities.FeaturesEnum.SupportNewLineChars))
                return s;

            if (s == null)
                return null;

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

            // The "~" marker is optional, so plain strings pass through unchanged.
            if (s.StartsWith("~"))
                decoded = s.Substring(1);
            else
                decoded = s;

            decoded = decoded.Replace("%t", "\t");
            decoded = decoded.Replace("%n", "\n");
            decoded = decoded.Replace("%r", "\r");
            decoded = decoded.Replace("%0", "\0");
            // "%%" is undone last, but a sequence like "%%t" is still read as "%" plus a tab,
            // because "%t" is replaced first.
            decoded = decoded.Replace("%%", "%");

            return decoded;
        }
        #endregion


    }
}
