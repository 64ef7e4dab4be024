/*
 * Converts raw DBF field values to double, int or string and writes them into a named property of
 * an object by reflection. A null field value reads as 0 for the numeric setters. A non-null value
 * that does not implement IConvertible makes the cast throw InvalidCastException.
 */
using System;
using System.Reflection;

namespace MitaTia.Tap7.Tap6Compatibility
{
    public static class DotNetDbfHelper
    {
        public static double DoubleFromField(object o, IFormatProvider fp)
        {
            double d = 0;
            if (o != null)
            {
                IConvertible ic = (IConvertible)o;
                // The format provider matters when the field holds text: "12.5" parses as 12.5
                // only under a provider that uses '.' as the decimal separator.
                d = ic.ToDouble(fp);
            }
            return d;
        }

        public static int IntFromField(object o, IFormatProvider fp)
        {
            var d = 0;
            if (o != null)
            {
                IConvertible ic = (IConvertible)o;
                d = ic.ToInt32(fp);
            }
            return d;
        }

        public static void SetStringField(object obj, object objFieldValue, string propertyName)
        {
            // A null value passes through this cast as null, and any non-string value throws.
            string fieldValue = (string)objFieldValue;
            // GetProperty without binding flags finds only public properties. The flags given to
            // SetValue affect the setter call, not this lookup.
            PropertyInfo fieldProperty = obj.GetType().GetProperty(propertyName);
            fieldProperty.SetValue(obj, fieldValue, BindingFlags.NonPublic | BindingFlags.Instance, null, null, null);
        }

        public static void SetDoubleField(object obj, object objFieldValue, string propertyName, IFormatProvider fp)
        {
            double fieldValue = DoubleFromField(objFieldValue, fp);
            PropertyInfo fieldProperty = obj.GetType().GetProperty(propertyName);
            fieldProperty.SetValue(obj, fieldValue, BindingFlags.NonPublic | BindingFlags.Instance, null, null, null);
        }

        public static void SetIntField(object obj, object objFieldValue, string propertyName, IFormatProvider fp)
        {
            var fieldValue = IntFromField(objFieldValue, fp);
            PropertyInfo fieldProperty = obj.GetType().GetProperty(propertyName);
            fieldProperty.SetValue(obj, fieldValue, BindingFlags.NonPublic | BindingFlags.Instance, null, null, null);
        }

    }
}
