/*
 * Stand-in for TestEngine's hidden-string lookup class StringResources.ResourceStrings, which is
 * not in the repository. Every method returns the id it is given as decimal text; it decodes
 * nothing.
 */
using System.Globalization;

namespace StringResources
{
    public static class ResourceStrings
    {
        public static string GetString(int id) => id.ToString(CultureInfo.InvariantCulture);
        public static string ibDlAA8CF5(int id) => id.ToString(CultureInfo.InvariantCulture);
    }
}
