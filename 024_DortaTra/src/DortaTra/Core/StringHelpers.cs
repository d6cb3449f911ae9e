/*
 * Maps null, empty or whitespace-only strings to string.Empty; other strings pass through.
 */
using System.Security.Cryptography;

namespace DortaTra.Core
{
    public static class StringHelpers
    {
        public static string CleanString(this string source)
        {
            if (!string.IsNullOrWhiteSpace(source))
            {
                // Surrounding whitespace is kept, since nothing is trimmed.
                return source;
            }

            return string.Empty;
        }
    }
}
