/*
 * Builds a case-sensitive lookup of empty settings keyed by name; each Load replaces the whole
 * map.
 */
using System.Collections.Generic;

namespace LORLEDOR.Communication.Socket
{
    public class SocketSettingMap : ISocketSettingMap
    {
        public SocketSettingMap(string[] defaultSettings)
        {
            Load(defaultSettings);
        }

        public IDictionary<string, ISocketSetting> AvailableSettings { get; private set; }

        /// <summary>
        /// A name listed twice makes Dictionary.Add throw ArgumentException, and a null array
        /// throws when enumerated.
        /// </summary>
        public void Load(string[] defaultSettings)
        {
            AvailableSettings = new Dictionary<string, ISocketSetting>();
            foreach (var setting in defaultSettings)
            {
                AvailableSettings.Add(new KeyValuePair<string, ISocketSetting>(setting, new SocketSetting { Name = setting }));
            }
        }

        /// <summary>
        /// Returns null for an unknown name instead of throwing.
        /// </summary>
        public ISocketSetting GetSetting(string name)
        {
            if (!AvailableSettings.ContainsKey(name))
                return null;
            return AvailableSettings[name];
        }
    }
}
