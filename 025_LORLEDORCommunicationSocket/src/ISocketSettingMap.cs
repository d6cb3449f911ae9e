/*
 * Contract for a lookup of socket settings, filled by Load and queried by name.
 */
using System.Collections.Generic;

namespace LORLEDOR.Communication.Socket
{
    public interface ISocketSettingMap
    {
        IDictionary<string, ISocketSetting> AvailableSettings { get; }

        void Load(string[] settings);

        ISocketSetting GetSetting(string name);
    }
}
