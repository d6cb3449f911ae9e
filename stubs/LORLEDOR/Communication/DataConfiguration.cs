// Stands in for the DCON data configuration contracts of the absent LORLEDOR library, written from
// their callers (031 and the ICP DAS points of this stand-in). They sit in LORLEDOR.Communication,
// where 031's code finds them, so that this assembly and 031 reference each other one way only.
namespace LORLEDOR.Communication
{
    /// <summary>
    /// How a module reports analog readings (the data format bits of its configuration).
    /// </summary>
    public enum DataFormat
    {
        Engineering = 0,
        PercentOfFullScale = 1,
        Hex2sComplement = 2,
        Ohms = 3,
    }

    /// <summary>
    /// The input range of a type code in one data format.
    /// </summary>
    public interface IDataConfiguration
    {
        byte TypeCode { get; set; }
        string InputType { get; set; }
        DataFormat Format { get; set; }
        double InputMinimum { get; set; }
        double InputMaximum { get; set; }
        double RangeMinimum { get; set; }
        double RangeMaximum { get; set; }
    }
}
