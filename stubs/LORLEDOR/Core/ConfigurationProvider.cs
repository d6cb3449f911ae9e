// Stands in for IConfigurationProvider and ConfigurationProvider of the absent LORLEDOR.Core
// library, written from their callers (005, 009, 014, 015, 017): a key/value view of the
// application settings that code can add to at run time.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Core
{
    public interface IConfigurationProvider : IEnumerable<KeyValuePair<string, string>>
    {
        /// <summary>
        /// The value of a key, or null when the key is not set.
        /// </summary>
        string this[string key] { get; set; }

        /// <summary>
        /// Sets a key, replacing any value it had.
        /// </summary>
        void Add(string key, string value);

        /// <summary>
        /// The lowest driver compatibility accepted, from "LORLEDOR.Instrument.Driver.CompatibilityLevel"
        /// (a CompatibilityMatch name); MANUFACTURER when unset or unknown.
        /// </summary>
        CompatibilityMatch GetRuntimeCompatibilityLevel();
    }

    public class ConfigurationProvider : IConfigurationProvider
    {
        public const string CompatibilityLevelKey = "LORLEDOR.Instrument.Driver.CompatibilityLevel";

        private readonly Dictionary<string, string> settings = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly object settingsLock = new object();

        public ConfigurationProvider()
        {
        }

        public ConfigurationProvider(NameValueCollection collection)
        {
            if (collection == null)
            {
                return;
            }

            foreach (string key in collection.AllKeys)
            {
                if (key != null)
                {
                    settings[key] = collection[key];
                }
            }
        }

        public string this[string key]
        {
            get
            {
                lock (settingsLock)
                {
                    string value;
                    return key != null && settings.TryGetValue(key, out value) ? value : null;
                }
            }
            set
            {
                Add(key, value);
            }
        }

        public void Add(string key, string value)
        {
            lock (settingsLock)
            {
                settings[key] = value;
            }
        }

        public CompatibilityMatch GetRuntimeCompatibilityLevel()
        {
            CompatibilityMatch level;
            string text = this[CompatibilityLevelKey];
            if (!string.IsNullOrEmpty(text) && Enum.TryParse(text, true, out level))
            {
                return level;
            }
            return CompatibilityMatch.MANUFACTURER;
        }

        public IEnumerator<KeyValuePair<string, string>> GetEnumerator()
        {
            lock (settingsLock)
            {
                return new List<KeyValuePair<string, string>>(settings).GetEnumerator();
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
