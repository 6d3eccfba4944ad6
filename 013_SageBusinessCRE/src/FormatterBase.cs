/*
 * Defines formatters that first decide whether a value needs formatting and then format it;
 * StringFormatter routes object calls to its string overloads.
 */
namespace Sage.Business.CRE
{
    /// <summary>
    /// Summary description for StringFormatter.
    /// </summary>
    internal abstract class FormatterBase
    {
        internal abstract bool ShouldFormat(object o);
        internal abstract object Format(object o);
    }

    internal abstract class StringFormatter : FormatterBase
    {
        internal abstract bool ShouldFormat(string s);
        internal abstract string Format(string s);
        /// <summary>
        /// Non-string input becomes null through the as cast, so the string overloads receive null
        /// for it.
        /// </summary>
        internal override bool ShouldFormat(object o)
        {
            return ShouldFormat(o as string);
        }

        internal override object Format(object o)
        {
            return Format(o as string);
        }
    }
}
