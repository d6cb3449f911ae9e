// Stands in for CompatibilityMatch of the absent LORLEDOR library (callers 017, 026), written from
// its callers: how well a driver fits an instrument, lowest first, so that a higher value is a
// better match.
namespace LORLEDOR.DataStructures
{
    public enum CompatibilityMatch
    {
        NONE = 0,
        No = NONE,
        MANUFACTURER = 1,
        YesPreferred = 2,
    }
}
