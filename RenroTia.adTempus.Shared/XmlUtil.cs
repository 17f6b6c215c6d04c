using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;

namespace RenroTia.adTempus.Shared
{
    /// <summary>
    /// Reads and writes single values as child elements of a DTO's XML. A null value is an element
    /// carrying xsi:nil="true"; every other value is the element's text in an invariant form that
    /// reads back to the same value. Each read consumes the whole element it starts on.
    /// </summary>
    public static class XmlUtil
    {
        /// <summary>
        /// Namespace of the nil attribute.
        /// </summary>
        public const string XsiNamespace = "http://www.w3.org/2001/XMLSchema-instance";

        /// <summary>
        /// Reads the current element as a <typeparamref name="T"/>. A nil element gives null (or
        /// <paramref name="defaultValue"/> for a value type); an empty element gives "" for a
        /// string and <paramref name="defaultValue"/> otherwise.
        /// </summary>
        public static T ReadValue<T>(XmlReader reader, T defaultValue)
        {
            bool isNil;
            string text = ReadText(reader, out isNil);
            Type type = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);
            if (isNil)
            {
                return typeof(T).IsValueType && type == typeof(T) ? defaultValue : default(T);
            }
            if (text.Length == 0 && type != typeof(string) && type != typeof(int[]))
            {
                return defaultValue;
            }
            return (T)FromText(text, type);
        }

        /// <summary>
        /// Reads the current element as a nullable value; a nil element gives null.
        /// </summary>
        public static T? ReadValue<T>(XmlReader reader, T? defaultValue) where T : struct
        {
            bool isNil;
            string text = ReadText(reader, out isNil);
            if (isNil)
            {
                return null;
            }
            if (text.Length == 0)
            {
                return defaultValue;
            }
            return (T)FromText(text, typeof(T));
        }

        /// <summary>
        /// Writes <paramref name="value"/> as the element <paramref name="elementName"/>; null is
        /// written as a nil element. The DTOs choose version-specific names themselves, so the
        /// output does not depend on <paramref name="targetVersion"/>.
        /// </summary>
        public static void WriteValue<T>(XmlWriter writer, int targetVersion, string elementName, T value)
        {
            writer.WriteStartElement(elementName);
            if (value == null)
            {
                WriteNilAttribute(writer);
            }
            else
            {
                writer.WriteString(ToText(value));
            }
            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes a nullable value as the element <paramref name="elementName"/>; null is written as
        /// a nil element.
        /// </summary>
        public static void WriteValue<T>(XmlWriter writer, int targetVersion, string elementName, T? value) where T : struct
        {
            writer.WriteStartElement(elementName);
            if (value.HasValue)
            {
                writer.WriteString(ToText(value.Value));
            }
            else
            {
                WriteNilAttribute(writer);
            }
            writer.WriteEndElement();
        }

        /// <summary>
        /// Reads a list written by <see cref="WriteList{T}"/>: one Item child element per entry.
        /// </summary>
        public static List<T> ReadList<T>(XmlReader reader)
        {
            var list = new List<T>();
            if (reader.IsEmptyElement)
            {
                reader.Read();
                return list;
            }
            reader.Read();
            while (reader.MoveToContent() == XmlNodeType.Element)
            {
                list.Add(ReadValue(reader, default(T)));
            }
            reader.ReadEndElement();
            return list;
        }

        /// <summary>
        /// Writes the element <paramref name="elementName"/> holding one Item element per entry.
        /// </summary>
        public static void WriteList<T>(XmlWriter writer, string elementName, List<T> list)
        {
            writer.WriteStartElement(elementName);
            foreach (T item in list)
            {
                WriteValue(writer, 0, "Item", item);
            }
            writer.WriteEndElement();
        }

        /// <summary>
        /// True if the current element carries xsi:nil="true". The reader does not move.
        /// </summary>
        public static bool IsNil(XmlReader reader)
        {
            string nil = reader.GetAttribute("nil", XsiNamespace);
            return nil != null && XmlConvert.ToBoolean(nil.Trim());
        }

        /// <summary>
        /// Writes xsi:nil="true" on the element just started.
        /// </summary>
        public static void WriteNilAttribute(XmlWriter writer)
        {
            writer.WriteAttributeString("xsi", "nil", XsiNamespace, "true");
        }

        /// <summary>
        /// Skips the current element with everything in it; on any other node moves to the next one.
        /// The reader always advances.
        /// </summary>
        public static void SkipCurrentElement(XmlReader reader)
        {
            reader.MoveToElement();
            if (reader.NodeType == XmlNodeType.Element)
            {
                reader.Skip();
            }
            else
            {
                reader.Read();
            }
        }

        private static string ReadText(XmlReader reader, out bool isNil)
        {
            reader.MoveToContent();
            isNil = IsNil(reader);
            if (reader.IsEmptyElement)
            {
                reader.Read();
                return "";
            }
            return reader.ReadElementContentAsString();
        }

        private static string ToText(object value)
        {
            switch (value)
            {
                case string s:
                    return s;
                case bool b:
                    return XmlConvert.ToString(b);
                case DateTime d:
                    return XmlConvert.ToString(d, XmlDateTimeSerializationMode.RoundtripKind);
                case Enum e:
                    return e.ToString();
                case int[] numbers:
                    return string.Join(" ", numbers.Select(XmlConvert.ToString));
                case OID oid:
                    return oid.ToLongString();
                case IFormattable f:
                    return f.ToString(null, CultureInfo.InvariantCulture);
                default:
                    return value.ToString();
            }
        }

        private static object FromText(string text, Type type)
        {
            if (type == typeof(string))
            {
                return text;
            }
            if (type.IsEnum)
            {
                return Enum.Parse(type, text.Trim());
            }
            if (type == typeof(bool))
            {
                return XmlConvert.ToBoolean(text.Trim());
            }
            if (type == typeof(DateTime))
            {
                return XmlConvert.ToDateTime(text.Trim(), XmlDateTimeSerializationMode.RoundtripKind);
            }
            if (type == typeof(Guid))
            {
                return new Guid(text.Trim());
            }
            if (type == typeof(int[]))
            {
                return text.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(XmlConvert.ToInt32).ToArray();
            }
            if (type == typeof(OID))
            {
                return OID.Parse(text.Trim());
            }
            return Convert.ChangeType(text.Trim(), type, CultureInfo.InvariantCulture);
        }
    }
}
