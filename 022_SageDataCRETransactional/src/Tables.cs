using System;

namespace Sage.Data.CRE.Transactional
{
    /// <summary>
    /// Tables class contains static methods for converting Btrieve specific field types
    /// into their string values.
    /// </summary>
    /// <remarks>Corresponds to cptables.h</remarks>
    public sealed class Tables
    {
        /// <summary>
        /// Codes 0 to 10 map to names. Any other value, including a negative one, throws
        /// InvalidCastException instead of returning a default. For example, 3 gives "X_DATE".
        /// </summary>
        public static string FieldTypeToString(short type)
        {
            switch (type)
            {
                case 0: return "X_ALPHA";
                case 1: return "X_NUMERIC";
                case 2: return "X_CHECKBOX";
                case 3: return "X_DATE";
                case 4: return "X_TIME";
                case 5: return "X_PHONE";
                case 6: return "X_SOCSEC";
                case 7: return "X_RADIO";
                case 8: return "X_LIST";
                case 9: return "X_COMBO";
                case 10: return "X_BINARY";
                default:
                    throw new InvalidCastException(String.Format("Invalid field type: type={0}", type));
            }
        }
    }
}
