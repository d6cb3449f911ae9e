using System;
using System.Data;
using System.Globalization;
using DortaTra.DataStructures.Alarming;

namespace DortaTra.Database.Databases.Access
{
    public class ConverterAccess : TypeConverter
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
            // True maps to "-1" for bit columns and "1" otherwise; false is always "0".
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
            // Access wants dates wrapped in # in month/day/year order. The backslashes make #, /
            // and : literal, so the culture cannot swap in its own separators. Example: 5 Mar 2021
            // 14:07:09 gives #03/05/2021 14:07:09#.
            return dtValue.ToString(@"\#MM\/dd\/yyyy HH\:mm\:ss\#", CultureInfo.InvariantCulture);
        }

       /// <summary>
       /// Convert a Date value to an SQL string
       /// </summary>
       public string DateToSql(DateTime dtValue)
       {
           // Same # form without the time. Example: #03/05/2021#.
           return dtValue.ToString(@"\#MM\/dd\/yyyy\#", CultureInfo.InvariantCulture);
       }
        public string FloatToSql(Single fValue)
        {
            return fValue.ToString(CultureInfo.InvariantCulture);
        }
        public string FloatToSql(Double dValue)
        {
            return dValue.ToString(CultureInfo.InvariantCulture);
        }
        public AlarmStatus SQLtoAlarmStatus(IDataReader dataReader, int index)
        {
            // This form reads the status column as a byte, while the SQLite form reads a 32-bit
            // integer.
            return new AlarmStatus(dataReader.GetByte(index));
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
