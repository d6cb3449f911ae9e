/*
 * Holds a count of records for one channel, keyed by data set id, location number and data type
 * string; the constructor sets nothing, so every field starts at its default.
 */
namespace DortaTra.Reports.Models
{
    public class ChannelRecordSummary
    {
        #region Members

        #region Constructor

        public ChannelRecordSummary()
        {
        }

        #endregion

        #region Instance

        #region Public

        public int DataSetId { get; set; }
        public int Location { get; set; }
        public string DataType { get; set; }

        public int TotalRecords { get; set; }

        #endregion

        #endregion

        #endregion
    }
}
