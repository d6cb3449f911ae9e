/*
 * Declares the public enums and the SQL value-conversion interface of the database layer: which
 * database is addressed, serial-line settings and license kinds.
 */
namespace DortaTra.Database
{
    namespace Database
    {
        public enum DatabaseType : int
        {
            Main = 1,
            Archive = 2,
        }
    }
}
namespace DortaTra.Database.Databases
{
    public interface TypeConverter
    {
        string BoolToSql(bool bValue);
        /// <summary>
        /// The flag chooses between the bit-column form and other forms; each implementation
        /// decides how they differ.
        /// </summary>
        string BoolToSql(bool bValue, bool bIsBitColumn);
        string DateTimeToSql(System.DateTime dtValue);
        string DateToSql(System.DateTime dtValue);
        string FloatToSql(float fValue);
        string FloatToSql(double dValue);
        string StringToSql(string sBuf);
        /// <summary>
        /// Reads column index of the reader's current row, so Read must already have succeeded.
        /// </summary>
        DortaTra.DataStructures.Alarming.AlarmStatus SQLtoAlarmStatus(System.Data.IDataReader dataReader, int index);
    }
}
namespace DortaTra.Database.Instrumentation.IO
{
    public enum BaudRateID : int
    {
        B300 = 1,
        B600 = 2,
        B1200 = 3,
        B2400 = 4,
        B4800 = 5,
        B9600 = 6,
        B14400 = 7,
        B19200 = 8,
        B38400 = 9,
        B57600 = 10,
        B115200 = 11,
        /// <summary>
        /// Shares value 8 with B19200, so both compare equal.
        /// </summary>
        Default = 8,
    }
    public enum ParityID : int
    {
        None = 0,
        Odd = 1,
        Even = 2,
        /// <summary>
        /// Equals None, the value an unset ParityID holds.
        /// </summary>
        Default = 0,
    }
}
namespace DortaTra.Database.Licensing
{
    public enum LicenseTypeID : int
    {
        Standard = 0,
        Subscription = 1,
        Demo = 2,
        FreeTrial = 3,
        Beta = 4,
    }
}
