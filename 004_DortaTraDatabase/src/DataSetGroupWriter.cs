using DortaTra.Database.DataSets;
using DortaTra.DataStructures.DataSets;
using Logging;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace DortaTra.Database
{
    /// <summary>
    /// Buffers data_point INSERT statements and writes them in one SqlExecutes batch of bufferSize
    /// statements (default 100).
    /// </summary>
    public class DataSetGroupWriter : DataSetWriter
    {

        /// <summary>
        /// Takes effect on the next write; a size of 0 or less flushes on every point.
        /// </summary>
        public int BufferSize
        {
            get { return bufferSize; }
            set { bufferSize = value; }
        }
        private List<string> execStatementBuffer = new List<string>();
        private int bufferSize = 100;

        public void WriteDataPoint(DataStructures.DataSets.DataPoint dpValue, bool last = false)
        {
            CurrentData dsData = null;
            DortaTra.DataStructures.DataSets.Status dpStatus = new DortaTra.DataStructures.DataSets.Status();
            string sqlInsert = string.Empty;

            // Cannot write bad dates (there isn't anyway to ever roll back)
            if (dpValue.TimeStamp == DateTime.MinValue)
            {
                return;
            }

            //Check if the WriteStatus needs to be called, or actually if we're the first datapoint on the list.
            dsData = GetOrCreateCurrentDataObject();
            if (dsData == null)
            {
                return;
            }
            // Any state other than Waiting first writes a Waiting status at this point's time, so
            // a status row exists even before data is logged.
            if (dsData.DataCollectionState != DataCollectionState.Sampling)         // Do for status start and no status.
            {
                WriteStatus(DataCollectionState.Sampling, dpValue.TimeStamp);   // needs to be written even if no logged data
                // A set id of -1 means the status write did not create the set, so the
                // current-data object is fetched again.
                if (dsData.Config.DataSetID == -1)
                {//New set and the set id wasn't created as part of the start status
                    dsData = GetOrCreateCurrentDataObject();
                    if (dsData == null)
                    {
                        return;
                    }
                }
            }

            //Update the current data for this dataset, it needs the correct dataset id
            dpStatus = DortaTra.DataStructures.DataSets.Status.Copy(dsData.Config.DataType, dpValue.Status);
            // The status is copied for the set's data type, and the same copy is what the INSERT
            // stores.
            dsData.UpdateData(new DataStructures.DataSets.DataPoint(dpValue.Value, dpValue.TimeStamp, dpStatus), dsData.Config.Units);

            //If this is a new dataset add it to list, since the datapointred does not access Current datasets.
            if (dsData.Config.DataSetID == -1)
            {
                DataSets.DataSetServices.CurrentData.Add(dsData);
            }

            //Write the session if we are not a virtual dataset
            if (dsData.Config.IsVirtual() == false)
            {
                sqlInsert = "INSERT INTO data_point (data_set_id, val, date_time, status) VALUES (" +
                    dsData.Config.DataSetID.ToString() + ", " +
                    Database.DatabaseServices.DB.Main.Convert.FloatToSql( dpValue.Value) + ", " +
                    Database.DatabaseServices.DB.Main.Convert.DateTimeToSql( dpValue.TimeStamp) + ", " +
                    Convert.ToByte(dpStatus.Value).ToString() + ")";

                execStatementBuffer.Add(sqlInsert);

                // A last point forces a flush whatever the buffer count. The buffer is cleared
                // only when the batch reports more than 0, so a failed batch is retried with the
                // next flush.
                if (last)
                {

                    int result = Database.DatabaseServices.DB.Main.SqlExecutes(execStatementBuffer.ToArray());
                    if (result > 0)
                    {
                        execStatementBuffer.Clear();
                    }
                }
                else
                {
                    if (execStatementBuffer.Count >= bufferSize)
                    {
                        int result = Database.DatabaseServices.DB.Main.SqlExecutes(execStatementBuffer.ToArray());
                        if (result > 0)
                        {
                            execStatementBuffer.Clear();
                        }
                    }
                }
            }
            // Virtual sets are recorded here too, though they never write a data_point row.
            DataSetsLastWrittenTo.Add(dsData);
        }

        /// <summary>
        /// Flushes whatever is buffered. Always returns true, even when the batch fails and the
        /// statements stay buffered.
        /// </summary>
        public bool InsertCurrentBuffer()
        {
            if (execStatementBuffer.Count > 0)
            {
                int result = Database.DatabaseServices.DB.Main.SqlExecutes(execStatementBuffer.ToArray());
                if (result > 0)
                {
                    execStatementBuffer.Clear();
                }
            }
            return true;
        }
    }
}
