using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;
using System.Xml;

namespace RenroTia.adTempus.Shared
{
    /// <summary>
    /// Converts between a DateTimeOffset and the stored pair of a UTC time and an offset in minutes.
    /// </summary>
    public static class DateTimeHandling
    {
        /// <summary>
        /// The stored UTC instant shown at the stored offset; null if either part is missing.
        /// </summary>
        public static DateTimeOffset? ReadDateTimeOffset(DateTime? utcDateTime, int? offsetMinutes)
        {
            if (!utcDateTime.HasValue || !offsetMinutes.HasValue)
            {
                return null;
            }
            var utc = new DateTimeOffset(DateTime.SpecifyKind(utcDateTime.Value, DateTimeKind.Utc));
            return utc.ToOffset(TimeSpan.FromMinutes(offsetMinutes.Value));
        }

        /// <summary>
        /// The instant of <paramref name="value"/> as a UTC DateTime.
        /// </summary>
        public static DateTime ToUTCDateTime(DateTimeOffset value)
        {
            return value.UtcDateTime;
        }
    }

    /// <summary>
    /// String helpers.
    /// </summary>
    public static class StringUtil
    {
        /// <summary>
        /// True if both strings are equal ignoring case (two nulls are equal).
        /// </summary>
        public static bool CaseInsensitiveStringEquals(string a, string b)
        {
            return string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Appends <paramref name="value"/>, preceded by <paramref name="separator"/> when the builder
        /// already holds text that does not end in a space (a label such as "IDs: " takes no separator).
        /// </summary>
        public static StringBuilder AppendString(this StringBuilder sb, string value, string separator)
        {
            if (sb.Length > 0 && sb[sb.Length - 1] != ' ')
            {
                sb.Append(separator);
            }
            return sb.Append(value);
        }
    }

    /// <summary>
    /// Serializes objects to and from text, bytes and files.
    /// </summary>
    public static class SerializationUtility
    {
        /// <summary>
        /// The object as XML written by the data contract serializer.
        /// </summary>
        public static string DataContractSerialize(object value)
        {
            var text = new StringBuilder();
            using (var writer = XmlWriter.Create(text))
            {
                new DataContractSerializer(value.GetType()).WriteObject(writer, value);
            }
            return text.ToString();
        }

        /// <summary>
        /// Reads an object of type <typeparamref name="T"/> from XML written by <see cref="DataContractSerialize"/>.
        /// </summary>
        public static T DataContractDeserialize<T>(string value)
        {
            using (var reader = XmlReader.Create(new StringReader(value)))
            {
                return (T)new DataContractSerializer(typeof(T)).ReadObject(reader);
            }
        }

        /// <summary>
        /// Writes the object to <paramref name="fileName"/> with the data contract serializer.
        /// </summary>
        public static void DataContractSerializeToFile(object obj, string fileName)
        {
            using (var stream = File.Create(fileName))
            {
                new DataContractSerializer(obj.GetType()).WriteObject(stream, obj);
            }
        }

        /// <summary>
        /// Reads an object of type <typeparamref name="T"/> from a file written by <see cref="DataContractSerializeToFile"/>.
        /// </summary>
        public static T DataContractDeserializeFromFile<T>(string fileName)
        {
            using (var stream = File.OpenRead(fileName))
            {
                return (T)new DataContractSerializer(typeof(T)).ReadObject(stream);
            }
        }

        /// <summary>
        /// Reads an object from bytes written by the binary formatter.
        /// </summary>
        public static object DeserializeObject(byte[] data)
        {
            using (var stream = new MemoryStream(data))
            {
                return new BinaryFormatter().Deserialize(stream);
            }
        }
    }

    /// <summary>
    /// General helpers.
    /// </summary>
    public static class Utility
    {
        /// <summary>
        /// True if <paramref name="value"/> is not excluded and is included; an empty or null
        /// include list includes every value.
        /// </summary>
        public static bool CheckIncludeExcludeLists<T>(List<T> include, List<T> exclude, T value)
        {
            if (exclude != null && exclude.Contains(value))
            {
                return false;
            }
            return include == null || include.Count == 0 || include.Contains(value);
        }
    }
}
