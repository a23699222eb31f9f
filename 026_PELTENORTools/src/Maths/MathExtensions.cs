using System;

namespace PELTENOR.Tools.Maths
{
    public static class MathExtensions
    {
        /// <summary>
        /// Truncate a double-precision floating-point number to a specified number of decimal places.
        /// </summary>
        /// <param name="value">The input value.</param>
        /// <param name="decimals">Number of decimals to retain, must be non-negative.</param>
        /// <returns>Truncated result.</returns>
        /// <exception cref="ArgumentOutOfRangeException">If `decimals` is negative.</exception>
        /// <example>
        /// <code>
        /// double x = 0.1234;
        /// double truncated = MathExtensions.Truncate(x, 2);
        /// //truncated == 0.12
        /// </code>
        /// </example>
        public static double Truncate(this double value, int decimals)
        {
            if (decimals < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(decimals), "Decimals must be non-negative.");
            }

            double factor = Math.Pow(10, decimals);
            // Truncates toward zero, so negatives move up: -1.239 with 2 decimals gives -1.23.
            // Binary doubles can land just under the target, so a value that already has at most
            // the requested decimals (such as 0.29) is returned as is rather than truncated.
            double product = value * factor;
            double nearest = Math.Round(product) / factor;
            if (nearest == value)
            {
                return nearest;
            }
            return Math.Truncate(product) / factor;
        }
    }
}
