using System;

namespace MitaTia.Tap7.Common.Utility.Extensions
{
    /// <summary>
    /// Argument and equality helpers for any type.
    /// </summary>
    public static class GenericTypeExtensions
    {
        /// <summary>Throws <see cref="ArgumentNullException"/> when <paramref name="obj"/> is null.</summary>
        /// <param name="obj">Value to check.</param>
        /// <param name="name">Parameter name reported in the exception.</param>
        public static void ThrowIfNull<T>(this T obj, string name = null)
        {
            if (obj == null) { throw new ArgumentNullException(name ?? typeof(T).Name); }
        }

        /// <summary>True when both are null, or both are set and <paramref name="areEqual"/> says they are equal.</summary>
        public static bool AreEqualOrBothNull<T>(this T lhs, T rhs, Func<T, T, bool> areEqual) where T : class
        {
            if (lhs == null || rhs == null) { return lhs == null && rhs == null; }
            return areEqual(lhs, rhs);
        }

        /// <summary>True when <paramref name="toCheck"/> or one of its base types is built from the open generic type <paramref name="generic"/>, e.g. List&lt;int&gt; and List&lt;&gt;.</summary>
        public static bool IsSubclassOfRawGeneric(this Type toCheck, Type generic)
        {
            for (var t = toCheck; t != null && t != typeof(object); t = t.BaseType)
            {
                var raw = t.IsGenericType ? t.GetGenericTypeDefinition() : t;
                if (raw == generic) { return true; }
            }
            return false;
        }
    }
}
