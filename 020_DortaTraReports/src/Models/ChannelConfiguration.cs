/*
 * Plain data holders for a channel's configuration: a location number, a data type string and a
 * nested ChannelAlarm with integer alarm and warning limits, both high and low.
 */
namespace DortaTra.Reports.Models
{
    public class ChannelConfiguration
    {
        #region Members

        #region Constructor

        public ChannelConfiguration()
        {
        }

        #endregion

        #region Instance

        #region Public

        public int LocationNUmber { get; set; }

        /// <summary>
        /// The constructor does not set this, so it stays null until a caller assigns one.
        /// </summary>
        public ChannelAlarm AlarmSettings { get; set; }

        public string DataType { get; set; }

        #endregion

        #endregion

        #endregion
    }

    public class ChannelAlarm
    {
        #region Members

        #region Constructor

        public ChannelAlarm()
        {
        }

        #endregion

        #region Instance

        public int AlarmHigh { get; set; }

        public int AlarmLow { get; set; }

        public int WarnHigh { get; set; }

        public int WarnLow { get; set; }

        #endregion

        #endregion
    }
}
