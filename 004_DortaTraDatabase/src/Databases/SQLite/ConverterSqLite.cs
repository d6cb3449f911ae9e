using System;
using System.Data;
using System.Globalization;
using DortaTra.DataStructures.Alarming;

namespace DortaTra.Database.Databases.SQLite
{
    public class ConverterSqLite : TypeConverter
     {
        
        /// <summary>
        /// Convert a boolean value to an SQL string.
        /// </summary>
        public string BoolToSql(Boolean bValue)
        {
	        // Plain-column form, so true becomes "1", not "-1".
	        return BoolToSql(bValue, false);
        }

        /// <summary>
        /// Convert a boolean value to an SQL string.
        /// </summary>
        public string BoolToSql(Boolean bValue, Boolean bIsBitColumn)
        {
            String sBitValue = String.Empty;
            // True maps to "-1" for bit columns and "1" otherwise; false is always "0". Example:
            // (true, true) gives "-1".
            if (bValue == true)
            {
                if (bIsBitColumn) { sBitValue = "-1"; }
                else{sBitValue = "1";}
            }
            else
            {
                sBitValue = "0";
            }
            return sBitValue;
        }

        /// <summary>
        /// Convert a DateTime value to an SQL string
        /// </summary>
        public string DateTimeToSql(DateTime dtValue)
        {
            // Invariant culture keeps digits and separators fixed whatever the machine locale is.
            // Example: 5 Mar 2021 14:07:09 gives '2021-03-05 14:07:09', which also sorts correctly
            // as text.
            return "'" + dtValue.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "'";
        }

       /// <summary>
       /// Convert a Date value to an SQL string
       /// </summary>
       public string DateToSql(DateTime dtValue)
       {
           // Same quoted invariant form without the time. Example: '2021-03-05'.
           return "'" + dtValue.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) + "'";
       }
        public string FloatToSql(Single fValue)
        {
            // Invariant culture always writes "." as the decimal mark, so a comma locale cannot
            // split the value into two SQL values.
            return fValue.ToString(CultureInfo.InvariantCulture);
        }
        public string FloatToSql(Double dValue)
        {
            return dValue.ToString(CultureInfo.InvariantCulture);
        }
        public AlarmStatus SQLtoAlarmStatus(IDataReader dataReader, int index)
        {
            // This form reads the status column as a 32-bit integer, while the Access form reads a
            // byte.
            return new AlarmStatus(dataReader.GetInt32(index));
        }

        /// <summary>
        /// Convert a string value to an SQL string
        /// </summary>
        public string StringToSql(string sBuf)
        {
            //  get a blank string instead of an empty one.
            if (( null == sBuf ) || ( sBuf.Length <= 0 ))
            {
                // set a string containing one space. guarantees at least one column in store
                sBuf = " "; 
            }
            //  double up any apostrophes so the SQL statement will execute correctly
            String temp = sBuf.Replace("'", "''"); 
            //  put apostrophes around the string
            return "'" + temp + "'"; 
        }
     }
}
