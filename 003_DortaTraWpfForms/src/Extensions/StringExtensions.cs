namespace DortaTra.WpfForms.Extensions
{
    using System.Text.RegularExpressions;

    public static class StringExtensions
    {
        /// <summary>
        /// True for one address of the form name@domain.tld with no spaces, e.g. "ann@example.com".
        /// A display name ("Ann &lt;ann@example.com&gt;"), a second "@" or a domain without a dot
        /// fail, as do null and empty text.
        /// </summary>
        public static bool IsValidEmail(this string email)
        {
            return !string.IsNullOrEmpty(email) && Regex.IsMatch(email, @"^[^@\s<>]+@[^@\s<>]+\.[^@\s<>.]+$");
        }
    }
}
