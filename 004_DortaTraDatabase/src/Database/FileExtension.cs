namespace DortaTra.Database.Database
{
    /// <summary>
    /// Class for database file extensions supported by the application.
    /// </summary>
    public class FileExtension
    {
        //--------------------------------------------------
        // Public Constant Variables.
        //--------------------------------------------------
        public const string Main = "mdb";
        /// <summary>
        /// Extensions are stored without the leading dot, as "mdb" rather than ".mdb".
        /// </summary>
        public const string Archive = "dat";

        private FileExtension()
        {; //< DO NOT REMOVE : Required to prevent instantiation of this class >//
        }
    }
}
