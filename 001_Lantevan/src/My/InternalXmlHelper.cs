/*
 * Reads and writes the text value or an attribute of the first element of an element sequence. An
 * empty sequence gives null when read and changes nothing when written.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Lantevan.My
{
    // The helpers that Visual Basic's XML axis properties (.Value and .@attribute) compile to.
    internal static class InternalXmlHelper
    {
        public static string get_Value(IEnumerable<XElement> source)
        {
            XElement first = source.FirstOrDefault();
            return first == null ? null : first.Value;
        }

        public static void set_Value(IEnumerable<XElement> source, string value)
        {
            XElement first = source.FirstOrDefault();
            if (first != null)
            {
                first.Value = value;
            }
        }

        public static string get_AttributeValue(IEnumerable<XElement> source, XName name)
        {
            XElement first = source.FirstOrDefault();
            return first == null ? null : get_AttributeValue(first, name);
        }

        public static string get_AttributeValue(XElement source, XName name)
        {
            // The string conversion of XAttribute gives null when the element has no such
            // attribute.
            return (string)source.Attribute(name);
        }

        public static void set_AttributeValue(XElement source, XName name, string value)
        {
            // A null value removes the attribute instead of setting it.
            source.SetAttributeValue(name, value);
        }
    }
}
