using System;

namespace S3PIWrapper.EPCompatibilityTool
{
    /// <summary>
    /// Provides methods for converting between common language runtime types.
    /// </summary>
    public class EEPOverridableTypeConverter
    {
        /// <summary>
        /// Returns a T value equivalent to the specified object.
        /// </summary>
        /// <typeparam name="T">The return type</typeparam>
        /// <param name="sourceValue">The source value.</param>
        /// <returns>A value of type T that is equivalent to value.</returns>
        public static T Parse<T>(Object sourceValue)
        {
            return (T)Convert.ChangeType(sourceValue, typeof(T));
        }

        /// <summary>
        /// Returns a T value equivalent to the specified object, using the specified culture-specific formatting information.
        /// </summary>
        /// <typeparam name="T">The return type</typeparam>
        /// <param name="sourceValue">An object that implements the IConvertible interface.</param>
        /// <param name="provider">An IFormatProvider interface implementation that supplies culture-specific formatting information.</param>
        /// <returns>A value of type T that is equivalent to value.</returns>
        public static T Parse<T>(Object sourceValue, IFormatProvider provider)
        {
            return (T)Convert.ChangeType(sourceValue, typeof(T), provider);
        }
    }
}
