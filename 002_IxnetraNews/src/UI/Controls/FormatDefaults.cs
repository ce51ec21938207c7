/*
 * Parses a default-settings text, given as an array of lines, into Format objects and keeps them
 * in a static array that the Generate methods hand out. Lines between an opening tag containing
 * "Format" and a closing tag containing "Format" are "name=value" assignments, set by reflection
 * on the new Format or on one of its sub-objects. Each value is converted according to the type of
 * the property it targets. Finished formats are stored in the order their blocks close, so the
 * first three become the header, cell and graph defaults. GetDefaultValuesFromServer must run
 * before any Generate method.
 */
namespace Ixnetra.News.UI.Controls
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Drawing.Drawing2D;
    
    using Ixnetra.Remoter;


    public class FormatDefaults
    {
        /// <summary>
        /// True between a Format opening tag and its closing tag; value lines read while it is
        /// false are skipped.
        /// </summary>
        private static bool _isFormat = false;
        /// <summary>
        /// Formats in the order their blocks closed; the Generate methods read indexes 0, 1 and 2.
        /// </summary>
        private static object[] DefaultValues;
        /// <summary>
        /// Running count of lines read, used only to say which line failed in GetLineType's error.
        /// </summary>
        private static int _lineNumber = 0;

        public FormatDefaults()
        {
        }

        //این متد مشخصات فرمت مورد نظر را از سرور می خواند
        public static void GetDefaultValuesFromServer(string[] defaultFile)
        {
            Ixnetra.UI.Controls.Format f = null;
            ArrayList formats = new ArrayList();

            foreach (string line in defaultFile)
            {
                _lineNumber++;

                // Empty lines (comments and blanks) match no case and fall through with no effect.
                switch (GetLineType(line))
                {
                    case LineTypes.NewObject:
                        // Opening tags whose text lacks "Format" start nothing.
                        if (line.IndexOf("Format") == -1)
                            continue;
                        
                        f = new Ixnetra.UI.Controls.Format();
                        _isFormat = true;
                        break;
                    case LineTypes.NewValue:
                        if (!_isFormat)
                            continue;

                        SetPropertyToObject(f, line);
                        break;
                    case LineTypes.CloseObject:
                        // Only a closing tag naming Format stores the object being built; other
                        // closing tags are ignored.
                        if (line.IndexOf("Format") != -1)
                        {
                            formats.Add(f);
                            _isFormat = false;
                        }
                        break;
                }
            }
            // Replaces any earlier array with one sized exactly to the formats found.
            DefaultValues = new object[formats.Count];

            for (int i = 0; i < formats.Count; i++)
                DefaultValues[i] = formats[i];
        }

        private static string GetPropertyName(string line)
        {
            // Callers only pass lines containing "=", which GetLineType guarantees. Example:
            // "Border.Size = 2" gives "Border.Size ", then "Size " after the dot, then "Size"
            // after trimming.
            string propName = line.Substring(0, line.IndexOf("="));
            
            if(propName.IndexOf(".") != -1)
                propName = propName.Substring(propName.IndexOf(".") + 1, propName.Length - (propName.IndexOf(".") + 1));

            return propName.Trim();
        }

        private static string GetObjectName(string line)
        {
            string propName = line.Substring(0, line.IndexOf("="));
            string objName = string.Empty;

            // With no dot the result stays empty; for example, "Size = 2" gives "", which
            // SetPropertyToObject treats as a property of the Format itself.
            if (propName.IndexOf(".") != -1)
                objName = propName.Substring(0, propName.IndexOf("."));

            return objName.Trim();
        }

        //این متد متغیر ورودی را در فرمت مشخص شده قرار می دهد
        private static void SetPropertyToObject(Ixnetra.UI.Controls.Format f, string line)
        {
            Ixnetra.UI.Controls.PropertyBasedObject pObject = null;

            // Only the prefixes Border, Negatives, Zeros and Traffic select a sub-object.
            switch (GetObjectName(line))
            {
                case "":
                    f.GetType().GetProperty(GetPropertyName(line)).SetValue(f, GetValueFromLine(f, line), null);
                    return;

                case "Border":
                    pObject = f.Border;
                    break;

                case "Negatives":
                    pObject = f.Negatives;
                    break;

                case "Zeros":
                    pObject = f.Zeros;
                    break;

                case "Traffic":
                    pObject = f.Traffic;
                    break;
            }

            pObject.GetType().GetProperty(GetPropertyName(line)).SetValue(pObject, GetValueFromLine(pObject, line), null);
        }

        //این متد نوع پراپرتی را تشخیص می دهد و برگردانده مناسب این نوع را بر می گرداند
        private static object GetValueFromLine(object ObjectToBeSet, string line)
        {
            // The type comes from the same property that will be set, so the converted value
            // matches its target.
            Type propertyType = ObjectToBeSet.GetType().GetProperty(GetPropertyName(line)).PropertyType;

            // The value is everything after the first "=", trimmed, so it may itself contain "=".
            string value = line.Substring(line.IndexOf("=") + 1, line.Length - (line.IndexOf("=") + 1)).Trim();

            if (propertyType == typeof(Color))
            {
                // Example: "#1A2B3C" becomes "1A2B3C", giving red 26, green 43 and blue 60.
                value = value.Replace("#", "");

                return Color.FromArgb(GetIntColorCodeFromHexa(value, Color.Red),
                                                     GetIntColorCodeFromHexa(value, Color.Green),
                                                     GetIntColorCodeFromHexa(value, Color.Blue));
            }

            if (propertyType == typeof(int))
                return Convert.ToInt32(value);

            if (propertyType == typeof(string))
                return value;

            // Booleans are written as integers: "1" gives true and "0" gives false, while "true"
            // fails in Convert.ToInt32.
            if (propertyType == typeof(bool))
                return Convert.ToBoolean(Convert.ToInt32(value));

            // Enum properties are written as their integer values and cast directly.
            if (propertyType == typeof(Ixnetra.UI.Controls.TriState))
                return (Ixnetra.UI.Controls.TriState)Convert.ToInt32(value);

            if (propertyType == typeof(ContentAlignment))
                return (ContentAlignment)Convert.ToInt32(value);

            if (propertyType == typeof(DashStyle))
                return (DashStyle)Convert.ToInt32(value);

            if (propertyType == typeof(Double))
                return Convert.ToDouble(value);

            if (propertyType == typeof(decimal))
                return Convert.ToDecimal(value);

            if (propertyType == typeof(Ixnetra.UI.Controls.ChartType))
                return (Ixnetra.UI.Controls.ChartType)Convert.ToInt32(value);

            if (propertyType == typeof(Ixnetra.UI.Controls.Axe))
                return (Ixnetra.UI.Controls.Axe)Convert.ToInt32(value);

            // Any property type not listed above stops parsing with an exception.
            throw new Exception("Type not implemented");
        }

       

        //این متد مؤلفه رنگ مشخص شده را از رشته هگز به عدد تبدیل می کند
        private static int GetIntColorCodeFromHexa(string hexa, Color c)
        {
            string codeToConvert = string.Empty;
            // Each channel takes a fixed two-character slice, so blue needs at least six hex
            // digits; any other Color argument returns 0.
            if (c == Color.Red)
            {
                codeToConvert = hexa.Substring(0, 2);
            }
            else
                if (c == Color.Green)
                {
                    codeToConvert = hexa.Substring(2, 2);
                }
                else
                    if (c == Color.Blue)
                    {
                        codeToConvert = hexa.Substring(4, 2);
                    }
                    else
                        return 0;

            return Convert.ToInt32(codeToConvert, 16);
        }


        //این متد نوع خطی که باید پردازش شود را تشخیص می دهد
        private static LineTypes GetLineType(string line)
        {
            // The comment test runs first, so a commented line containing "<" or "=" is never
            // parsed.
            if (line.StartsWith("//") || line == string.Empty)
                return LineTypes.Empty;

            // Lines starting with "</" are excluded here so they reach the CloseObject check
            // below.
            if (line.StartsWith("<") && !line.StartsWith("</"))
                return LineTypes.NewObject;

            if (line.StartsWith("</"))
                return LineTypes.CloseObject;

            if (line.IndexOf("=") != -1)
                return LineTypes.NewValue;

            // Any other line without "=" aborts the whole parse and reports the running line
            // count.
            throw new Exception("Line #" + _lineNumber.ToString() + " from the default file has some invalid data.");
        }

        //تولید فرمت پیش فرض برای هدر
        public static Ixnetra.UI.Controls.Grid.CellVisualProperties GenerateHeaderDefault()
        {
            Ixnetra.UI.Controls.Grid.CellVisualProperties cvp = new Ixnetra.UI.Controls.Grid.CellVisualProperties();
            
            // Every call hands out the same Format instance, so a change made through one result
            // shows up in later defaults too.
            cvp.Format = (Ixnetra.UI.Controls.Format)FormatDefaults.DefaultValues[0];
            
            return cvp;
        }

        //تولید فرمت پیش فرض برای سلول
        public static Ixnetra.UI.Controls.Grid.CellVisualProperties GenerateCellDefault()
        {
            Ixnetra.UI.Controls.Grid.CellVisualProperties cvp = new Ixnetra.UI.Controls.Grid.CellVisualProperties();

            // The second stored format; at least two Format blocks must have been parsed.
            cvp.Format = (Ixnetra.UI.Controls.Format)FormatDefaults.DefaultValues[1];

            return cvp;
        }

        //تولید فرمت پیش فرض برای نمودار
        public static Ixnetra.UI.Controls.Format GenerateGraphDefault()
        {
            // The third stored format, returned directly rather than wrapped in cell properties.
            return (Ixnetra.UI.Controls.Format)FormatDefaults.DefaultValues[2];
        }
    }
}
