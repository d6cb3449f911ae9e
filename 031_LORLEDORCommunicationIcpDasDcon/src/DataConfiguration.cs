namespace LORLEDOR.Communication.IcpDas.Dcon
{
    /// <summary>
    /// A class for containing data configuration information for a Dcon endpoint.
    /// </summary>
    public class DataConfiguration : IDataConfiguration
    {
        #region Public Properties

        /// <summary>
        /// Gets/sets the type code of this configuration.
        /// </summary>
        public byte TypeCode { get; set; }

        /// <summary>
        /// Gets/sets the human-readable input type of this configuration.
        /// </summary>
        public string InputType { get; set; }

        /// <summary>
        /// Gets/sets the format of this configuration.
        /// </summary>
        public DataFormat Format { get; set; }

        /// <summary>
        /// Gets/sets the input minumum of this configuration.
        /// </summary>
        public double InputMinimum { get; set; }

        /// <summary>
        /// Gets/sets the input maximum of this configuration.
        /// </summary>
        public double InputMaximum { get; set; }

        /// <summary>
        /// Gets/sets the specific range minimum of this configuration.
        /// </summary>
        public double RangeMinimum { get; set; }

        /// <summary>
        /// Gets/sets the specific range maximum of this configuration.
        /// </summary>
        public double RangeMaximum { get; set; }

        #endregion
    }
}
