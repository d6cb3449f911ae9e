// Stands in for IDataUtility of the absent LORLEDOR.Core library and IAsciiConverter of the absent
// LORLEDOR.DataStructures library, written from their callers (031, which implements them, and the
// ICP DAS points of this stand-in, which use 031's implementations).
using System.Collections.Generic;
using LORLEDOR.Communication;

namespace LORLEDOR.Core
{
    public interface IDataUtility
    {
        IDataConfiguration GetDataConfigurationType(string typeCode, DataFormat format);
        IEnumerable<string> SplitAnalogData(IDataConfiguration dataConfig, string value);
        double? ParseAnalogData(IDataConfiguration dataConfig, string value);
        double CalculateInputValue(double value, IDataConfiguration dataConfig);
        double ConvertValueToNewUnit(double value, IDataConfiguration startingConfig, IDataConfiguration targetConfig);
    }
}

namespace LORLEDOR.DataStructures
{
    using LORLEDOR.Core;

    public interface IAsciiConverter
    {
        object ConvertAscii(IDataConfiguration configuration, ISetting setting, string data);
        string ConvertToAscii(IDataConfiguration configuration, ISetting setting, object value);
    }
}
