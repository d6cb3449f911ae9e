/*
 * Keeps an in-memory collection of configured locations in step with the location and room tables.
 * Init must run first. It loads every stored row and writes a placeholder row for each missing ID
 * from 1 to 999. It then creates the room service and replaces the shared static collection. Later
 * calls read that collection, while insert, Add and Update write through to the database, and
 * Update raises ModifiedLocation once a row changes. AddApexLocation places new named locations
 * above 999, each numbered after the current highest ID and linked to a room found or created by
 * name.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using Bribelio.Instrumentation;
using DortaTra.Core;
using DortaTra.Database.Database;
using DortaTra.Database.Services;
using DortaTra.DataStructures.Locations;

namespace DortaTra.Database.Locations
{
    public class LocationServices
    {
        /// <summary>
        /// Shared by every static member and replaced wholesale at the end of Init, so a reference
        /// taken from Items before Init keeps pointing at the earlier, empty collection.
        /// </summary>
        private static LocationCollection m_colLocations;

        private static EventHandler<EventArgsLocation> ModifiedLocationEvent;

        public static event EventHandler<EventArgsLocation> ModifiedLocation
        {
            add
            {
                ModifiedLocationEvent += value;
            }
            remove
            {
                ModifiedLocationEvent -= value;
            }
        }

        /// <summary>
        /// Stays null until Init runs, so Rooms and AddApexLocation throw a NullReferenceException
        /// if called earlier.
        /// </summary>
        private static RoomServices roomService;

        /// <summary>
        /// Gives Items a non-null, empty collection before Init has been called.
        /// </summary>
        static LocationServices()
        {
            m_colLocations = new LocationCollection();
        }

        private LocationServices()
        {
        }

        /// <summary>
        /// Gets the locations.
        /// </summary>
        /// <value>The location collection.</value>
        public static LocationCollection Items
        {
            get
            {
                return m_colLocations;
            }
        }

        /// <summary>
        /// Returns a list of LorledorRoom from database, composed of RoomId and RoomName
        /// </summary>
        public static List<LorledorRoom> Rooms
        {
            get
            {
                return roomService.Rooms;
            }
        }

        /// <summary>
        /// Returns the existing location with ID 1000 or above whose long name matches exactly
        /// (case-sensitive), so repeated calls with one name create only one location; IDs 1 to 999
        /// are not matched even if their names are equal.
        /// </summary>
        public static ConfigLocation AddApexLocation(string longName, string shortName, string roomName)
        {
            ConfigLocation configLocation = m_colLocations.Cast<ConfigLocation>().FirstOrDefault(location => location.ID >= 1000 && location.NameLong == longName);
            if (configLocation == null)
            {
                // The ID is one above the current highest, so with only the placeholders 1 to 999
                // present the new location gets 1000, and with 1004 present it gets 1005; the room
                // is reused when one with that name already exists.
                configLocation = insert(new ConfigLocation(true)
                {
                    ValidForPortables = true,
                    NameLong = longName,
                    NameShort = shortName,
                    ID = GetNextApexLocation(),
                    RoomNumber = roomService.CreateRoom(roomName).RoomId
                });
            }
            return configLocation;
        }

        /// <summary>
        /// Fills the resource template with the ID as text; Init uses this and BuildNameShort for
        /// the placeholder names of unused IDs.
        /// </summary>
        public static string BuildNameLong(int iLocID)
        {
            return string.Format(Strings.LocationDefaultNameLong, Convert.ToString(iLocID));
        }

        public static string BuildNameShort(int iLocID)
        {
            return string.Format(Strings.LocationDefaultNameShort, Convert.ToString(iLocID));
        }

        public static void Init()
        {
            IDataReader results = null;
            Hashtable hashLocations = null;
            ConfigLocation cfgLoc = null;

            hashLocations = new Hashtable(1000);
            if (hashLocations == null)
            {
                return;
            }

            // The reader below reads id, name, name_short, valid_for_portables and room_number by
            // ordinal 0 to 4, so this column order must stay.
            string sql = "SELECT id, name, name_short, valid_for_portables, room_number FROM location";

            results = DatabaseServices.DB.Main.SqlSelect(sql);
            if (results == null)
            {
                return;
            }

            while (results.Read())
            {
                // id and name are read without a null check; a null name_short falls back to the
                // generated short name, and null flag or room columns leave what ConfigLocation
                // sets by default.
                cfgLoc = new ConfigLocation(results.GetInt32(0), results.GetString(1), string.Empty, false);
                if (results.IsDBNull(2))
                {
                    sql = BuildNameShort(cfgLoc.ID);
                }
                else
                {
                    sql = results.GetString(2);
                }
                cfgLoc.NameShort = sql;

                if (!results.IsDBNull(3))
                {
                    // The flag is stored as a byte, and any nonzero value counts as true.
                    cfgLoc.ValidForPortables = (results.GetByte(3) != 0);
                }

                if (!results.IsDBNull(4))
                {
                    cfgLoc.RoomNumber = results.GetInt32(4);
                }

                // Hashtable.Add throws ArgumentException if two rows share an ID.
                hashLocations.Add(cfgLoc.ID, cfgLoc);
            }

            results.Close();
            results.Dispose();

            // Each ID from 1 to 999 not found in the table gets a default row written to the
            // database and an entry in the map, so afterwards the collection holds at least these
            // 999 locations.
            for (int iLocID = 1; iLocID <= 999; iLocID++)
            {
                if (!hashLocations.Contains(iLocID))
                {
                    cfgLoc = new ConfigLocation(iLocID, BuildNameLong(iLocID), BuildNameShort(iLocID), false);
                    if (cfgLoc != null)
                    {
                        Add(cfgLoc);
                        hashLocations.Add(cfgLoc.ID, cfgLoc);
                    }
                }
            }

            roomService = new RoomServices(DatabaseServices.DB.Main);
            m_colLocations = new LocationCollection(hashLocations);
        }

        /// <summary>
        /// Writes the row and then adds the object to the in-memory collection; the result of Add
        /// is not checked, so the collection add happens in either case.
        /// </summary>
        public static ConfigLocation insert(ConfigLocation item)
        {
            Add(item);
            Items.Add(item);
            return item;
        }

        /// <summary>
        /// Returns false for a null name; otherwise compares case-sensitively against every
        /// location except the one with ID iSkipLocID, so a location being edited does not collide
        /// with its own name. With location 5 named "Lab", ("Lab", 5) gives true and ("Lab", 6)
        /// gives false.
        /// </summary>
        public static bool IsNameLongUnique(string sName, int iSkipLocID)
        {
            ConfigLocation cfgLoc = null;

            if ((m_colLocations == null) || (sName == null))
            {
                return false;
            }

            foreach (object item in m_colLocations)
            {
                cfgLoc = (ConfigLocation)item;
                if (cfgLoc == null)
                {
                    continue;
                }
                
                if (iSkipLocID == cfgLoc.ID)
                {
                    continue;
                }

                if (sName.Equals(cfgLoc.NameLong))
                {
                    return false;
                }
            }

            return true;
        }

        public static bool IsNameShortUnique(string sName, int iSkipLocID)
        {
            ConfigLocation cfgLoc = null;

            if ((m_colLocations == null) || (sName == null))
            {
                return false;
            }

            foreach (object item in m_colLocations)
            {
                cfgLoc = (ConfigLocation)item;
                if (cfgLoc == null)
                {
                    continue;
                }

                if (iSkipLocID == cfgLoc.ID)
                {
                    continue;
                }

                if (sName.Equals(cfgLoc.NameShort))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Accepts 1 to 8 characters, each an uppercase ASCII letter, a digit or an underscore:
        /// "LAB_1" passes, while "lab1" and "ROOM-12" fail. A null name throws at Length.
        /// </summary>
        public static bool IsNameShortValid(string sName)
        {
            int iCount = 0;
            byte[] bBytes = null;
            byte bChar = 0x00;

            iCount = sName.Length;
            if ((iCount <= 0) || (iCount > 8))
            {
                return false;
            }

            // ASCII encoding turns any non-ASCII character into '?', which the loop below then
            // rejects.
            bBytes = System.Text.Encoding.ASCII.GetBytes(sName);
            if (bBytes == null)
            {
                return false;
            }

            foreach (byte x in bBytes)
            {
                bChar = x;

                if ((bChar < '0') || (bChar > '9'))
                {
                    if ((bChar < 'A') || (bChar > 'Z'))
                    {
                        if (bChar != '_')
                        {
                            return false;
                        }
                    }
                }
            }

            return true;
        }

       /// <summary>
       /// Writes one Modify log entry for each of the two names that differs, with the ID padded to
       /// three digits (7 becomes "007"); other fields are not compared, and a null argument logs
       /// nothing.
       /// </summary>
       public static void LogChanges(ConfigLocation cfgNew, ConfigLocation cfgOld)
        {
            string sLogMessage = string.Empty;

            if ((cfgNew == null) || (cfgOld == null))
            {
                return;
            }

            if (!cfgNew.NameLong.Equals(cfgOld.NameLong))
            {
                sLogMessage = Convert.ToString(Strings.LogLocationLongNameChanged);
                sLogMessage = string.Format(sLogMessage, cfgNew.ID.ToString("000"), cfgOld.NameLong, cfgNew.NameLong);
                LogServices.Write(Logging.LogEntryType.Modify, sLogMessage, false);
            }

            if (!cfgNew.NameShort.Equals(cfgOld.NameShort))
            {
                sLogMessage = Convert.ToString(Strings.LogLocationShortNameChanged);
                sLogMessage = string.Format(sLogMessage, cfgNew.ID.ToString("000"), cfgOld.NameShort, cfgNew.NameShort);
                LogServices.Write(Logging.LogEntryType.Modify, sLogMessage, false);
            }
        }

        /// <summary>
        /// Persists the in-memory state of the location, so callers change the ConfigLocation in
        /// Items first and then call this. Returns false when iLocID is not found or no row was
        /// updated; handlers run only on success, with a null sender.
        /// </summary>
        public static bool Update(int iLocID)
        {
            ConfigLocation cfgLoc = null;
            string sql = string.Empty;

            cfgLoc = m_colLocations[iLocID];
            if (cfgLoc == null)
            {
                return false;
            }

            sql = "UPDATE location SET " +
                      "name = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgLoc.NameLong) + ", " +
                      "name_short = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgLoc.NameShort) + ", " +
                      "valid_for_portables = " + DatabaseServices.DB.Main.Convert.BoolToSql(cfgLoc.ValidForPortables) + ", " +
                      "room_number = " + cfgLoc.RoomNumber + 
                  " WHERE id = " + cfgLoc.ID.ToString();
            if (DatabaseServices.DB.Main.SqlExecute(sql) <= 0)
            {
                return false;
            }
            if (ModifiedLocationEvent != null)
            {
                ModifiedLocationEvent(null, new EventArgsLocation(cfgLoc));
            }

            return true;
        }

        /// <summary>
        /// Inserts the row only; adding the object to the in-memory collection is left to the
        /// caller, as insert and Init do.
        /// </summary>
        private static bool Add(ConfigLocation cfgLoc)
        {
            string sql = string.Empty;

            if (cfgLoc == null)
            {
                return false;
            }
            
            sql = "INSERT INTO location (id, name, name_short, valid_for_portables, room_number) VALUES (" +
                      cfgLoc.ID.ToString() + ", " +
                      DatabaseServices.DB.Main.Convert.StringToSql(cfgLoc.NameLong) + ", " +
                      DatabaseServices.DB.Main.Convert.StringToSql(cfgLoc.NameShort) + ", " +
                      DatabaseServices.DB.Main.Convert.BoolToSql(cfgLoc.ValidForPortables) + ", " +
                      cfgLoc.RoomNumber.ToString() + ")";
            if (DatabaseServices.DB.Main.SqlExecute(sql) <= 0)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Max throws InvalidOperationException on an empty collection; after Init the placeholders
        /// keep it non-empty.
        /// </summary>
        private static int GetNextApexLocation()
        {
            return m_colLocations.Cast<ConfigLocation>().Max(x => x.ID) + 1;
        }
    }
}
