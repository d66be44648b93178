/*
 * Stand-in for the program's hidden-string lookup classes, which are not in the repository.
 * Every method returns the id it is given as decimal text (GDDczct0Cl(3290) gives "3290").
 * It decodes nothing: where a result depends on a hidden string, the id shows instead.
 * StringResources.ResourceStrings (TestEngine's) is in ResourceStrings/, its own assembly: a
 * namespace named StringResources would hide RyuotSOMQAy10fXdM7.StringResources from its callers.
 */
using System.Globalization;

namespace HiddenStrings
{
    internal static class Id
    {
        internal static string Text(int id) => id.ToString(CultureInfo.InvariantCulture);
    }
}

namespace j36cKVotx2DukOe8tUG
{
    public static class ResourceLookup
    {
        public static string GDDczct0Cl(int id) => HiddenStrings.Id.Text(id);
        public static string GetString(int id) => HiddenStrings.Id.Text(id);
    }
}

namespace CryptoUtilities
{
    public static class Protector
    {
        public static string DecryptLookupString(int id) => HiddenStrings.Id.Text(id);
    }
}

namespace RyuotSOMQAy10fXdM7
{
    public static class StringResources
    {
        public static string C6dW5FPjYf(int id) => HiddenStrings.Id.Text(id);
    }
}

namespace Lookup
{
    public static class ResourceKeys
    {
        public static string GetString(int id) => HiddenStrings.Id.Text(id);
        public static string TvbPVEy7nX(int id) => HiddenStrings.Id.Text(id);
    }
}

namespace KNQ2ERXoyHGP27NsNG
{
    public static class B6DCNuKWTyt3cS4Iaw
    {
        public static string C7Ouf2rDpp(int id) => HiddenStrings.Id.Text(id);
    }
}
