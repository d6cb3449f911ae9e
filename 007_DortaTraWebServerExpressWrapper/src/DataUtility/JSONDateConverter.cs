using Newtonsoft.Json.Converters;

namespace DataUtility
{
    /// <summary>
    /// Writes and reads dates of the web API as ISO 8601 text.
    /// </summary>
    public class JSONDateConverter : IsoDateTimeConverter
    {
    }
}
