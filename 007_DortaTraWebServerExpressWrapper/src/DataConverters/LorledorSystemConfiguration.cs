namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// The LORLEDOR system configuration.
    /// </summary>
    public class LorledorSystemConfiguration
    {
        /// <summary>
        /// Gets or sets a value indicating whether an alarm acknowledgement must select a predefined message
        /// </summary>
        /// <value><c>true</c> if [alarm ack must select predefined]; otherwise, <c>false</c>.</value>
        public bool AlarmAckMustSelectPredefined { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [cumulative counts enable].
        /// </summary>
        /// <value><c>true</c> if [cumulative counts enable]; otherwise, <c>false</c>.</value>
        public bool CumulativeCountsEnable { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [differential counts enable].
        /// </summary>
        /// <value><c>true</c> if [differential counts enable]; otherwise, <c>false</c>.</value>
        public bool DifferentialCountsEnable { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [IAQ counts enable].
        /// </summary>
        /// <value><c>true</c> if [IAQ counts enable]; otherwise, <c>false</c>.</value>
        public bool IAQCountsEnable { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [login authenticate].
        /// </summary>
        /// <value><c>true</c> if [login authenticate]; otherwise, <c>false</c>.</value>
        public bool LoginAuthenticate { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [login enable].
        /// </summary>
        /// <value><c>true</c> if [login enable]; otherwise, <c>false</c>.</value>
        public bool LoginEnable { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [login enter name].
        /// </summary>
        /// <value><c>true</c> if [login enter name]; otherwise, <c>false</c>.</value>
        public bool LoginEnterName { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [login on startup].
        /// </summary>
        /// <value><c>true</c> if [login on startup]; otherwise, <c>false</c>.</value>
        public bool LoginOnStartup { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [normalized counts enable].
        /// </summary>
        /// <value><c>true</c> if [normalized counts enable]; otherwise, <c>false</c>.</value>
        public bool NormalizedCountsEnable { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [summation counts enable].
        /// </summary>
        /// <value><c>true</c> if [summation counts enable]; otherwise, <c>false</c>.</value>
        public bool SummationCountsEnable { get; set; }

        /// <summary>
        /// Gets the maximum length of the user description.
        /// </summary>
        /// <value>
        /// The maximum length of the user description.
        /// </value>
        public int UserDescriptionMaxLength
        {
            get
            {
                // These limits are fixed values returned by read-only getters. Clients cannot
                // change them through deserialization.
                return 64; //MAX_DESC
            }
        }

        /// <summary>
        /// Gets the user login maximum attempts.
        /// </summary>
        /// <value>
        /// The user login maximum attempts.
        /// </value>
        public int UserLoginMaxAttempts
        {
            get
            {
                // The limit is two login attempts.
                return 2; //LOGIN_MAX_ATTEMPT
            }
        }

        /// <summary>
        /// Gets the length of the user login maximum.
        /// </summary>
        /// <value>
        /// The length of the user login maximum.
        /// </value>
        public int UserLoginMaxLength
        {
            get
            {
                return 32; //MAX_LOGIN
            }
        }

        /// <summary>
        /// Gets the length of the user login minimum.
        /// </summary>
        /// <value>
        /// The length of the user login minimum.
        /// </value>
        public int UserLoginMinLength
        {
            get
            {
                return 3; //MIN_LOGIN
            }
        }

        /// <summary>
        /// Gets the length of the user name maximum.
        /// </summary>
        /// <value>
        /// The length of the user name maximum.
        /// </value>
        public int UserNameMaxLength
        {
            get
            {
                return 64;//MAX_NAME
            }
        }

        /// <summary>
        /// Gets the length of the user name minimum.
        /// </summary>
        /// <value>
        /// The length of the user name minimum.
        /// </value>
        public int UserNameMinLength
        {
            get
            {
                return 3;//MIN_NAME
            }
        }

        /// <summary>
        /// Gets the length of the user password maximum.
        /// </summary>
        /// <value>
        /// The length of the user password maximum.
        /// </value>
        public int UserPasswordMaxLength
        {
            get
            {
                return 32;//MAX_PASSWORD
            }
        }

        /// <summary>
        /// Gets or sets the length of the user password minimum.
        /// </summary>
        /// <value>
        /// The length of the user password minimum.
        /// </value>
        public int UserPasswordMinLength { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="LorledorSystemConfiguration"/> class.
        /// </summary>
        public LorledorSystemConfiguration()
        {
            // The defaults enable cumulative counts only, so every other particle kind is excluded
            // by DataTypeIsEnabled until it is turned on.
            this.AlarmAckMustSelectPredefined = false;
            this.CumulativeCountsEnable = true;
            this.DifferentialCountsEnable = false;
            this.IAQCountsEnable = false;
            // LoginAuthenticate defaults to true while LoginEnable defaults to false.
            this.LoginAuthenticate = true;
            this.LoginEnable = false;
            this.LoginEnterName = false;
            this.LoginOnStartup = false;
            this.NormalizedCountsEnable = false;
            this.SummationCountsEnable = false;          
            // The minimum password length can be set and defaults to 6, while the maximum stays
            // fixed at 32.
            this.UserPasswordMinLength = 6;
        }
    }
}
