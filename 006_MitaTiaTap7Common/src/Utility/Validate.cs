using System;

namespace MitaTia.Tap7.Common.Utility
{
    /// <summary>
    /// Precondition checks that throw an exception of the caller's choosing.
    /// </summary>
    public static class Validate
    {
        /// <summary>Throws <typeparamref name="TException"/> with <paramref name="message"/> when <paramref name="condition"/> is false.</summary>
        /// <remarks>The (message, inner) constructor is preferred because for argument exceptions the single string is the parameter name, not the message.</remarks>
        public static void Require<TException>(bool condition, string message) where TException : Exception
        {
            if (condition) { return; }
            var ctor = typeof(TException).GetConstructor(new[] { typeof(string), typeof(Exception) });
            throw (ctor != null) ? (TException)ctor.Invoke(new object[] { message, null })
                                 : (TException)Activator.CreateInstance(typeof(TException), message);
        }

        /// <summary>Requires <paramref name="value"/> &gt; <paramref name="limit"/>.</summary>
        public static void IsGreater<T, TException>(T value, T limit, string message)
            where T : IComparable<T> where TException : Exception
        {
            Require<TException>(value.CompareTo(limit) > 0, message);
        }

        /// <summary>Requires <paramref name="value"/> &gt;= <paramref name="limit"/>.</summary>
        public static void IsGreaterOrEqual<T, TException>(T value, T limit, string message)
            where T : IComparable<T> where TException : Exception
        {
            Require<TException>(value.CompareTo(limit) >= 0, message);
        }
    }
}
