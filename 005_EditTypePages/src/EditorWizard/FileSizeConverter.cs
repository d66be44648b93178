/*
 * Formats a byte count with a unit from the sizes table, scaling by 1024 and trimming the number
 * to a few characters.
 */
using System;
using RyuotSOMQAy10fXdM7;

namespace EditorWizard
{
    public static class FileSizeConverter
    {
        public static string ToShortFileSize(decimal sizeInBytes)
        {
            var remainder = sizeInBytes;
            string[] sizes = { StringResources.C6dW5FPjYf(378), StringResources.C6dW5FPjYf(392), StringResources.C6dW5FPjYf(400), StringResources.C6dW5FPjYf(408),
                StringResources.C6dW5FPjYf(416), StringResources.C6dW5FPjYf(424), StringResources.C6dW5FPjYf(432), StringResources.C6dW5FPjYf(440), StringResources.C6dW5FPjYf(448)};
            var counter = 0;

            if (remainder < 1024)
                return string.Format(StringResources.C6dW5FPjYf(456), remainder, sizes[counter]);

            // Example: 1,500,000 bytes becomes 1464.84 and then 1.43 after two divisions, so
            // counter 2 picks the third unit.
            while (remainder > 999)
            {
                remainder /= 1024;
                counter++;
            }

            return string.Format(StringResources.C6dW5FPjYf(456), ToShortNumber(remainder), sizes[counter]);
        }

        private static string ToShortNumber(decimal remainder)
        {
            // Truncates rather than rounds to two decimals, then keeps four characters below 100
            // and three from 100 to 999.
            remainder = Math.Truncate(remainder * 100) / 100;
            var formatted = remainder.ToString(StringResources.C6dW5FPjYf(474));
            return formatted.Substring(0, remainder < 100 ? 4 : 3);
        }
    }
}
