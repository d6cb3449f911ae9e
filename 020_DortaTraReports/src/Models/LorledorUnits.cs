/*
 * Pairs a long and a short display name for a unit.
 */
namespace DortaTra.Reports.Models
{
    public class LorledorUnits
    {
        #region Properties

        public string LongName { get; set; }

        public string ShortName { get; set; }

        #endregion
    }
}
