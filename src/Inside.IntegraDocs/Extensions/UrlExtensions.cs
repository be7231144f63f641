/*
 * Adds a trailing slash to a URL unless its last character already is one.
 */
namespace Inside.IntegraDocs.Extensions
{
    internal static class UrlExtensions
    {
        public static string ComBarraFinal(this string url)
        {
            // Empty input is returned unchanged, since both sides are -1.
            if (url.LastIndexOf("/").Equals(url.Length - 1))
                return url;

            return url + "/";
        }
    }
}
