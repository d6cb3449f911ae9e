/*
 * Keeps the program's instrument configurations in one static collection that mirrors the sensor
 * table of the main database. Init first adds any missing optional columns, then loads every row
 * into a fresh collection and only afterwards subscribes the collection's AddedItem and
 * RemovedItem handlers, so loading writes nothing back. From then on, adding to Items inserts a
 * row and removing deletes it, each followed by the matching static event. Update writes an edited
 * item's fields back and raises ModifiedInstrument, plus ModifiedInstrumentName on a name change.
 * A second table of ID to name, filled at load and on add, is what that name check compares
 * against.
 */
using System;
using System.Collections;
using DortaTra.Core;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.Database.Database;
using Logging;
using System.Data;

namespace DortaTra.Database.Instrumentation.Devices
{
    public class InstrumentServices
    {
        /// <summary>
        /// Live collection exposed through Items; the static constructor gives it an empty,
        /// already-subscribed instance and Init replaces it with the loaded one.
        /// </summary>
        private static InstrumentCollection m_colInstruments;
        /// <summary>
        /// Maps instrument ID to the name recorded when the instrument was loaded or added; Update
        /// compares the current name against this entry and does not rewrite it.
        /// </summary>
        private static Hashtable            m_colInstrumentNames; 

        // events
        public static event EventHandler<EventArgsInstrument> AddedInstrument
        {
            add
            {
                AddedInstrumentEvent += value;
            }
            remove
            {
                AddedInstrumentEvent -= value;
            }
        }

        public static event EventHandler<EventArgsInstrument> ModifiedInstrument
        {
            add
            {
                ModifiedInstrumentEvent += value;
            }
            remove
            {
                ModifiedInstrumentEvent -= value;
            }
        }

        public static event EventHandler<EventArgsInstrument> ModifiedInstrumentName
        {
            add
            {
                ModifiedInstrumentNameEvent += value;
            }
            remove
            {
                ModifiedInstrumentNameEvent -= value;
            }
        }

        public static event EventHandler<EventArgsInstrument> RemovedInstrument
        {
            add
            {
                RemovedInstrumentEvent += value;
            }
            remove
            {
                RemovedInstrumentEvent -= value;
            }
        }

        
        /// <summary>
        /// Backing delegates for the public events; every one is raised with a null sender, since
        /// the class has no instance.
        /// </summary>
        private static EventHandler<EventArgsInstrument>        AddedInstrumentEvent;
        private static EventHandler<EventArgsInstrument>        ModifiedInstrumentEvent;
        private static EventHandler<EventArgsInstrument>        ModifiedInstrumentNameEvent;
        private static EventHandler<EventArgsInstrument>        RemovedInstrumentEvent;



        /// <summary>
        /// Private constructor: the class is used only through its static members.
        /// </summary>
        private InstrumentServices () { }

        /// <summary>
        /// Runs before the first use of any static member, so Items is never null even if Init is
        /// never called or returns early.
        /// </summary>
        static InstrumentServices()
        {
            m_colInstruments        = new InstrumentCollection();

            // These handlers on the empty placeholder turn Add and Remove into INSERT and DELETE
            // statements even before Init runs.
            m_colInstruments.AddedItem += m_colInstruments_AddedItem;
            m_colInstruments.RemovedItem += m_colInstruments_RemovedItem;

            m_colInstrumentNames = new Hashtable();
        }

        /// <summary>
        /// Queries through DatabaseServices.DB.Main, so the main database must be open. If the
        /// SELECT yields no reader it returns at once, leaving the earlier collection and name
        /// table in place.
        /// </summary>
        public static void Init()
        {
            InstrumentCollection    colInstruments  = null;
            ConfigInstrument        cfgInstruments  = null;
            IDataReader             drInstruments   = null;
            string                  sSQL            = "";

            // Schema upgrade for older databases: each optional column is added only when absent,
            // and all four must exist before the SELECT below names them.
            if (!DatabaseServices.DB.Main.HasColumn("sensor", "flow_rate_units"))
                DatabaseServices.DB.Main.SqlExecute("ALTER TABLE sensor ADD flow_rate_units VARCHAR(8)");

            if (!DatabaseServices.DB.Main.HasColumn("sensor", "view_volume"))
                DatabaseServices.DB.Main.SqlExecute("ALTER TABLE sensor ADD view_volume REAL");

            if (!DatabaseServices.DB.Main.HasColumn("sensor", "firmware_version"))
                DatabaseServices.DB.Main.SqlExecute("ALTER TABLE sensor ADD firmware_version TEXT");

            if (!DatabaseServices.DB.Main.HasColumn("sensor", "cal_due_date"))
                DatabaseServices.DB.Main.SqlExecute("ALTER TABLE sensor ADD cal_due_date VARCHAR(25)");

            // The column order here fixes the ordinals 0 to 8 read below.
            sSQL    = "SELECT id, model, name, last_download, flow_rate, flow_rate_units, view_volume, firmware_version, cal_due_date FROM sensor";
            drInstruments    = DatabaseServices.DB.Main.SqlSelect(sSQL);
            if (drInstruments == null)
                return;

            colInstruments    = new InstrumentCollection();
            if (colInstruments != null)
            {
                // Columns 0 to 4 are read without a null check, unlike 5 to 8, which keep
                // ConfigInstrument's own values when NULL.
                while (drInstruments.Read())
                {
                    cfgInstruments    = new ConfigInstrument   (drInstruments.GetInt32   (0),
                                                                drInstruments.GetString  (1),
                                                                drInstruments.GetString  (2),
                                                                drInstruments.GetDateTime(3),
                                                                drInstruments.GetFloat   (4));
                    if (cfgInstruments != null)
                    {
                        if (!drInstruments.IsDBNull(5))
                            cfgInstruments.FlowRateUnits    = new Units(drInstruments.GetString(5));
                        if (!drInstruments.IsDBNull(6))
                            cfgInstruments.ViewVolume       = drInstruments.GetFloat(6);
                        if (!drInstruments.IsDBNull(7))
                            cfgInstruments.FirmwareVersion  = drInstruments.GetString(7);
                        if (!drInstruments.IsDBNull(8))
                            cfgInstruments.CalDueDate       = drInstruments.GetString(8);
                        // Items go into the local collection, which has no handlers yet, so no
                        // INSERT and no AddedInstrument event happen for loaded rows.
                        colInstruments.Add(cfgInstruments);
                    }
                }
            }
            drInstruments.Close();
            drInstruments.Dispose();

            // The placeholder and anything already in it are replaced, not merged.
            m_colInstruments    = colInstruments;

            m_colInstruments.AddedItem      += m_colInstruments_AddedItem;
            m_colInstruments.RemovedItem    += m_colInstruments_RemovedItem;

            // The name table is rebuilt from scratch, so names recorded before Init are discarded.
            m_colInstrumentNames    = new Hashtable(16);
            if (m_colInstrumentNames != null)
            {
                foreach (ConfigInstrument cfg in m_colInstruments)
                {
                    if (cfg != null)
                        m_colInstrumentNames.Add(cfg.InstrumentID, cfg.Name);
                }
            }
        }

        /// <summary>
        /// Maps a sentinel firmware value to display text: when firmwareVersion parses as an
        /// integer equal to minvalue, unknown is returned, otherwise the input unchanged. Example:
        /// ("0", 0, "n/a") gives "n/a", ("12", 0, "n/a") gives "12", and a non-numeric "1.2b" or
        /// null comes back as is.
        /// </summary>
        public static string GetFirmwareVersion(string firmwareVersion, short minvalue, string unknown)
        {
            int val = 0;

            if (Int32.TryParse(firmwareVersion, out val))
            {
                if (val == minvalue)
                    return unknown;
                else
                    return firmwareVersion;
            }
            else
                return firmwareVersion;
        }

        /// <summary>
        /// Writes the in-memory state of one instrument back to its row. Only name, last_download,
        /// flow_rate, firmware_version and cal_due_date are written; model, flow_rate_units and
        /// view_volume are not. Returns false, raising no event, when the ID is not in Items or no
        /// row was affected.
        /// </summary>
        public static bool Update(int iInstrumentID)
        {
            EventArgsInstrument e = null;

            string sSQL = "";
            ConfigInstrument cfgInstruments = null;

            cfgInstruments = m_colInstruments[iInstrumentID];
            if (cfgInstruments == null)
                return false;

            sSQL = "UPDATE sensor SET name = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgInstruments.Name) +
                ", last_download = " + DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgInstruments.LastDownload) +
                ", flow_rate = " + DatabaseServices.DB.Main.Convert.FloatToSql(cfgInstruments.FlowRate) +
                ", firmware_version = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgInstruments.FirmwareVersion) +
                ", cal_due_date = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgInstruments.CalDueDate) +
                " WHERE id = " + cfgInstruments.InstrumentID.ToString();

            if (DatabaseServices.DB.Main.SqlExecute(sSQL) > 0)
            {
                // ModifiedInstrument fires on every successful write; ModifiedInstrumentName also
                // fires, with the same args, only if the ID has a recorded name that differs from
                // the current one.
                e = new EventArgsInstrument(cfgInstruments);

                if (ModifiedInstrumentEvent != null)
                    ModifiedInstrumentEvent(null, e);

                if (m_colInstrumentNames != null)
                {
                    // sSQL is reused here to hold the recorded name.
                    sSQL = (string)m_colInstrumentNames[iInstrumentID];
                    if (sSQL != null)
                    {
                        if (!cfgInstruments.Name.Equals(sSQL))
                        {
                            if (ModifiedInstrumentNameEvent != null)
                                ModifiedInstrumentNameEvent(null, e);
                        }
                    }
                }

                return true;
            }
            return false;
        }

        /// <summary>
        /// The live collection; adding to or removing from it writes to the database through the
        /// private handlers.
        /// </summary>
        public static InstrumentCollection Items
        {
            get { return m_colInstruments; }
        }

        // static members
        public static string MakeName(string sModel)
        {
            // Builds a default name: the model plus a two-digit counter in parentheses. The
            // counter starts one past the number of instruments of this model and rises until no
            // instrument has that name. Example: model "A" with two existing instruments tries "A
            // (03)"; if one is already named "A (03)", it tries "A (04)". The "00" format only
            // pads, so 123 gives "(123)". If the counter reaches short.MaxValue without a free
            // name, the bare model is returned.
            ConfigInstrument    cfg     = null;
            string              sName   = "";
            short               iCount  = 0;

            // count number of sensors with same model
            iCount  = 0;
            foreach (object o in m_colInstruments)
            {
                cfg = (ConfigInstrument)o;
                if (cfg != null)
                {
                    if (sModel.Equals(cfg.Model))
                        ++iCount;
                }
            }

            do
            {
                // count number of sensors with same name - in case users defined their own naming pattern
                ++iCount;

                // make a name
                sName = sModel + " (" + iCount.ToString("00") + ")";

                foreach (object o in m_colInstruments)
                {
                    cfg = (ConfigInstrument)o;
                    if (cfg != null)
                    {
                        if (cfg.Name.Equals(sName))
                        {
                            // An empty name marks a clash and keeps the loop going.
                            sName = string.Empty;
                            break;
                        }
                    }
                }
            } while ((sName.Length <= 0) && (short.MaxValue != iCount));

            if (0 >= sName.Length)
                sName = sModel;

            // return
            return sName;
        }

        /// <summary>
        /// Logs only a change of name, as a Modify entry formatted with the old name, the new name
        /// and the new object's serial number; other differences and null arguments are ignored.
        /// </summary>
        public static void LogChanges(ConfigInstrument cfgNew, ConfigInstrument cfgOld)
        {
            string sMessage = "";

            if ((cfgNew == null) || (cfgOld == null))
                return;

            if (!cfgNew.Name.Equals(cfgOld.Name))
            {
                sMessage    = Convert.ToString(Strings.LogInstrumentNameChanged);
                sMessage    = string.Format(sMessage, cfgOld.Name, cfgNew.Name, cfgNew.SerialNumber);
                LogServices.Write(LogEntryType.Modify, sMessage, false);
            }
        }

        #region Private

        /// <summary>
        /// Runs when an item is added to Items: inserts its row, records its name if the ID is new,
        /// then raises AddedInstrument with the same args. The INSERT does not set firmware_version
        /// or cal_due_date; a later Update writes them. The event is raised whatever SqlExecute
        /// returns.
        /// </summary>
        private static void m_colInstruments_AddedItem(object sender, EventArgsInstrument e)
        {
            ConfigInstrument cfgInstruments = null;
            string sSQL = "";

            if (e == null)
                return;
            if (e.Instrument == null)
                return;

            cfgInstruments = e.Instrument;
            if (cfgInstruments == null)
                return;

            sSQL = "INSERT INTO sensor (id, model, name, last_download, flow_rate, flow_rate_units, view_volume) VALUES (" +
                cfgInstruments.InstrumentID + ", " +
                DatabaseServices.DB.Main.Convert.StringToSql(cfgInstruments.Model) + ", " +
                DatabaseServices.DB.Main.Convert.StringToSql(cfgInstruments.Name) + ", " +
                DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgInstruments.LastDownload) + ", " +
                DatabaseServices.DB.Main.Convert.FloatToSql(cfgInstruments.FlowRate) + ", " +
                DatabaseServices.DB.Main.Convert.StringToSql(cfgInstruments.FlowRateUnits.TypeString) + ", " +
                DatabaseServices.DB.Main.Convert.FloatToSql(cfgInstruments.ViewVolume) +
                ")";

            DatabaseServices.DB.Main.SqlExecute(sSQL);

            if (m_colInstrumentNames != null)
            {
                if (!m_colInstrumentNames.Contains(cfgInstruments.InstrumentID))
                    m_colInstrumentNames.Add(cfgInstruments.InstrumentID, cfgInstruments.Name);
            }
            if (AddedInstrumentEvent != null)
                AddedInstrumentEvent(null, e);
        }

        /// <summary>
        /// Runs when an item leaves Items: deletes the row by ID, forgets its recorded name, then
        /// raises RemovedInstrument however many rows the DELETE affected.
        /// </summary>
        private static void m_colInstruments_RemovedItem(object sender, EventArgsInstrument e)
        {
            ConfigInstrument cfgInstruments = null;
            string sSQL = "";
            
            if (e == null)
                return;
            if (e.Instrument == null)
                return;
            cfgInstruments = e.Instrument;
            if (cfgInstruments == null)
                return;
            sSQL = "DELETE FROM sensor WHERE id = " + cfgInstruments.InstrumentID.ToString();
            DatabaseServices.DB.Main.SqlExecute(sSQL);
            if (m_colInstrumentNames != null)
            {
                if (m_colInstrumentNames.Contains(cfgInstruments.InstrumentID))
                    m_colInstrumentNames.Remove(cfgInstruments.InstrumentID);
            }
            if (RemovedInstrumentEvent != null)
                RemovedInstrumentEvent(null, e);
        }


        #endregion Private
    }
}
