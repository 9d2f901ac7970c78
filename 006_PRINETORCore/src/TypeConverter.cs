/*
 * Converts arbitrary objects to numbers, booleans, dates, enums and strings, with JSON, stream and
 * size helpers. Most parsers work on the value's ToString() text and return null on null or
 * unparsable input, and a paired overload replaces that null with a default. Date parsing without
 * a culture uses the shared en-US culture. ChangeType and GetCoreType serve reflection-based
 * mapping, converting with invariant culture and unwrapping Nullable types.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Globalization;
using System.IO;
using System.Reflection;

namespace PRINETOR.Core
{
    public static class TypeConverter
    {
        public static readonly CultureInfo ENGLISH_CULTURE_INFO = new CultureInfo("en-US");
        public static readonly CultureInfo THAI_CULTURE_INFO = new CultureInfo("th-TH");
        public static readonly DateTimeFormatInfo ThaiFormatInfo = THAI_CULTURE_INFO.DateTimeFormat;
        public static readonly DateTimeFormatInfo EnglishFormatInfo = ENGLISH_CULTURE_INFO.DateTimeFormat;

        #region Type converter

        public static short? ToShort(this object number)
        {
            if (number == null)
                return null;

            short result;
            // The text is parsed with the current culture, so "12.5" or an out-of-range "40000"
            // give null.
            return short.TryParse(number.ToString(), out result) ? (short?)result : null;
        }

        /// <summary>
        /// A one-argument call binds to the nullable overload, since C# prefers the candidate
        /// needing no default arguments; this form is reached only with an explicit defaultValue,
        /// as with each paired overload below.
        /// </summary>
        public static short ToShort(this object number, short defaultValue = 0)
        {
            return ToShort(number).GetValueOrDefault(defaultValue);
        }

        public static int? ToInteger(this object number)
        {
            if (number == null)
                return null;

            // Commas are stripped first, so "1,234" gives 1234, whereas ToShort and ToLong reject
            // that text.
            number = number.ToString().Replace(",", "");
            int result;
            return int.TryParse(number.ToString(), out result) ? (int?)result : null;
        }

        public static int ToInteger(this object number, int defaultValue = 0)
        {
            return ToInteger(number).GetValueOrDefault(defaultValue);
        }

        public static long? ToLong(this object number)
        {
            if (number == null)
                return null;

            long result;
            return long.TryParse(number.ToString(), out result) ? (long?)result : null;
        }

        public static long ToLong(this object number, long defaultValue = 0)
        {
            return ToLong(number).GetValueOrDefault(defaultValue);
        }

        public static decimal? ToDecimal(this object number)
        {
            if (number == null)
                return null;

            decimal result;
            return decimal.TryParse(number.ToString(), out result) ? (decimal?)result : null;
        }

        public static decimal ToDecimal(this object number, decimal defaultValue = 0)
        {
            return ToDecimal(number).GetValueOrDefault(defaultValue);
        }

        public static float? ToFloat(this object number)
        {
            if (number == null)
                return null;

            float result;
            return float.TryParse(number.ToString(), out result) ? (float?)result : null;
        }

        public static float ToFloat(this object number, float defaultValue = 0)
        {
            return ToFloat(number).GetValueOrDefault(defaultValue);
        }

        public static double? ToDouble(this object number)
        {
            if (number == null)
                return null;

            double result;
            return double.TryParse(number.ToString(), out result) ? (double?)result : null;
        }

        public static double ToDouble(this object number, double defaultValue = 0)
        {
            return ToDouble(number).GetValueOrDefault(defaultValue);
        }

        public static bool? ToBoolean(this object boolean)
        {
            if (boolean == null)
                return null;

            bool result = false;
            // bool.TryParse accepts only "true" or "false" in any case, ignoring surrounding
            // whitespace, so "1" or "yes" give null.
            return bool.TryParse(boolean.ToString(), out result) ? (bool?)result : null;
        }

        public static bool ToBoolean(this object boolean, bool defaultValue = false)
        {
            return ToBoolean(boolean).GetValueOrDefault(defaultValue);
        }

        public static string ToNumberString(this object number, string format)
        {
            if (number == null)
                return null;

            // format is a composite format string such as "{0:N2}"; text ToDecimal cannot parse
            // becomes a null argument, which String.Format renders as an empty string.
            return String.Format(format, number.ToDecimal());
        }

        public static DateTime? ToDate(this object date, string format)
        {
            if (date == null)
                return null;

            DateTime result = DateTime.MinValue;
            // The text must match format exactly under en-US conventions, and DateTimeStyles.None
            // makes leading or trailing spaces fail.
            return DateTime.TryParseExact(date.ToString(), format, TypeConverter.ENGLISH_CULTURE_INFO, DateTimeStyles.None, out result) ? (DateTime?)result : null;
        }

        public static DateTime? ToDate(this object date, string format, CultureInfo culture)
        {
            if (date == null)
                return null;

            DateTime result = DateTime.MinValue;
            // For th-TH the default calendar is the Thai Buddhist one, so years in the text are
            // read in that calendar.
            return DateTime.TryParseExact(date.ToString(), format, culture, DateTimeStyles.None, out result) ? (DateTime?)result : null;
        }

        public static DateTime ToDate(this object date, string format, DateTime defaultValue = default(DateTime))
        {
            // The two-argument call binds to the en-US overload, so this form always parses with
            // en-US.
            return ToDate(date, format).GetValueOrDefault(defaultValue);
        }

        public static string ToDateString(this object date, string format)
        {
            string result = null;
            // A boxed DateTime passes this test; null and any other type give null.
            if (date is DateTime?)
            {
                DateTime? dt = (DateTime?)date;
                if (dt.HasValue)
                {
                    // If no default thread UI culture was set this provider is null, and ToString
                    // then uses the current culture.
                    result = dt.Value.ToString(format, CultureInfo.DefaultThreadCurrentUICulture);
                }
            }

            return result;
        }

        #endregion

        #region String

        public static string GetValueOrDefault(this string value)
        {
            if (String.IsNullOrEmpty(value))
                return null;

            return value;
        }

        public static string GetValueOrDefault(this string value, string defaultValue)
        {
            if (String.IsNullOrEmpty(value))
                return defaultValue;

            return value;
        }

        public static bool IsNumeric(this string s)
        {
            // Uses the current culture, so under en-US "1,000.5" counts as numeric; null gives
            // false.
            double result; return double.TryParse(s, out result);
        }

        #endregion

        #region Enum

        public static T ToEnum<T>(this object enumValue) where T : struct, IConvertible
        {
            // Null is checked before the enum test, so a null input returns default(T) even for a
            // non-enum T.
            if (enumValue == null)
                return default(T);

            if (!typeof(T).IsEnum)
                throw new ArgumentException("T must be an enumerated type");

            if (String.IsNullOrEmpty(enumValue.ToString()))
                throw new InvalidCastException(String.Format("Invalid enum value: '{0}'", enumValue));

            T result;
            // Names match in any case and numeric strings are accepted; on failure result is left
            // as default(T), which is returned.
            Enum.TryParse(enumValue.ToString(), true, out result);

            return result;
        }

        #endregion

        #region Object

        public static string ToJSON(this object obj, int recursionDepth = 100)
        {
            return JsonConvert.SerializeObject(obj);
        }

        /// <summary>
        /// Always returns a new T; if obj is not a JObject no property is set. Each property is
        /// looked up by exact name and the token's text is converted to the property type,
        /// unwrapped if Nullable.
        /// </summary>
        public static T CastFromJObject<T>(this object obj)
        {
            T result = (T)Activator.CreateInstance(typeof(T));

            JObject jo = obj as JObject;
            foreach (PropertyInfo p in typeof(T).GetProperties())
            {
                JToken j = jo != null ? jo.GetValue(p.Name) : null;
                if (j != null)
                    p.SetValue(result, Convert.ChangeType(j.ToString(), Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType));
            }

            return result;
        }

        #endregion

        #region Stream

        /// <summary>
        /// The stream must support seeking: it is read from the start, and its position is restored
        /// in the finally block even on failure.
        /// </summary>
        public static byte[] ToByteArray(this Stream stream)
        {
            long originalPosition = stream.Position;
            stream.Position = 0;

            try
            {
                byte[] readBuffer = new byte[4096];

                int totalBytesRead = 0;
                int bytesRead;

                while ((bytesRead = stream.Read(readBuffer, totalBytesRead, readBuffer.Length - totalBytesRead)) > 0)
                {
                    totalBytesRead += bytesRead;

                    // When the buffer fills, one byte is probed to tell the end from more data.
                    // For 5000 bytes, reads fill 4096, the probe finds byte 4097 and doubles the
                    // buffer to 8192, the loop reads the last 903, and the result is trimmed to
                    // 5000.
                    if (totalBytesRead == readBuffer.Length)
                    {
                        int nextByte = stream.ReadByte();

                        if (nextByte != -1)
                        {
                            byte[] temp = new byte[readBuffer.Length * 2];
                            Buffer.BlockCopy(readBuffer, 0, temp, 0, readBuffer.Length);
                            Buffer.SetByte(temp, totalBytesRead, (byte)nextByte);
                            readBuffer = temp;
                            totalBytesRead++;
                        }
                    }
                }

                byte[] buffer = readBuffer;

                // A stream of exactly 4096 bytes skips both growth and this copy, returning the
                // read buffer itself.
                if (readBuffer.Length != totalBytesRead)
                {
                    buffer = new byte[totalBytesRead];
                    Buffer.BlockCopy(readBuffer, 0, buffer, 0, totalBytesRead);
                }

                return buffer;
            }
            finally
            {
                stream.Position = originalPosition;
            }
        }

        public static decimal ToMBFromBytes(this long bytes)
        {
            // Divides by 1024 twice in decimal, so 1572864 bytes gives 1.5.
            return (decimal)bytes / 1024 / 1024;
        }

        public static decimal ToMBFromKB(this long kilobytes)
        {
            return (decimal)kilobytes / 1024;
        }

        #endregion

        public static object ChangeType(this object value, Type conversionType)
        {
            // Nullable targets are unwrapped, so null and values already of the target type come
            // back unchanged.
            var type = conversionType.GetCoreType();
            if (value == null || type.IsInstanceOfType(value))
                return value;
            // Enum targets are built from the integral value with Enum.ToObject; everything else
            // goes through Convert with invariant culture, so "1.5" becomes 1.5 whatever the
            // current culture.
            if (type.IsEnum)
                return Enum.ToObject(type, value);
            return Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
        }

        public static Type GetCoreType(this Type type)
        {
            return Nullable.GetUnderlyingType(type) ?? type;
        }
    }
}
