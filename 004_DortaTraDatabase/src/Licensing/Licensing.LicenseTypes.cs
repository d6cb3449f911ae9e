namespace DortaTra.Database.Licensing
{
    /// <summary>
    /// Shared license type values. They compare equal to any LicenseType built from the same id,
    /// since equality is by id.
    /// </summary>
    public class LicenseTypes
    {
        private LicenseTypes()
        {
        }

        // Note that these variables are declared static so that they are
        // created and initialized when the program is opened, which is
        // before any of these constants will be referenced.

        public static readonly LicenseType Standard = new LicenseType(LicenseTypeID.Standard);
        public static readonly LicenseType Subscription = new LicenseType(LicenseTypeID.Subscription);
        public static readonly LicenseType Demo = new LicenseType(LicenseTypeID.Demo);
        public static readonly LicenseType FreeTrial = new LicenseType(LicenseTypeID.FreeTrial);
        public static readonly LicenseType Beta = new LicenseType(LicenseTypeID.Beta);
    }
}
