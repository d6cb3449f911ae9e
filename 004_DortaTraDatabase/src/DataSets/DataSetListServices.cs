/*
 * Keeps the data set lists from the data_set_list table in one static collection and writes
 * changes back with SQL. The static constructor starts with an empty collection. Init replaces it
 * with the lists read from the database and only then attaches the AddedItem and RemovedItem
 * handlers, so loading does not write rows back as inserts. After that, adding a whole list to
 * Items inserts all its rows, and removing one deletes every row with its list_id. Update saves
 * the removed, new and modified items of a single list, and NewID hands out list IDs not yet
 * present in Items.
 */
using System;
using System.Data;
using DortaTra.Database.Database;

namespace DortaTra.Database.DataSets
{
    public class DataSetListServices
    {
        /// <summary>
        /// Shared by every method and replaced wholesale by Init, so a caller still holding a
        /// reference taken earlier from Items keeps the earlier collection object.
        /// </summary>
        private static ConfigDataSetListCollection m_colLists;
        /// <summary>
        /// Last value handed out by NewID; it starts at 0 and Init does not reset it.
        /// </summary>
        private static int NewID_s_iNewID;


        /// <summary>
        /// Gives Items a usable empty collection, with the persistence handlers attached, before
        /// Init has run.
        /// </summary>
        static DataSetListServices()
        {
            m_colLists = new ConfigDataSetListCollection();
            m_colLists.AddedItem += m_colLists_AddedItem;
            m_colLists.RemovedItem += m_colLists_RemovedItem;
        }


        private DataSetListServices()
        {
        }


        public static ConfigDataSetListCollection Items
        {
            get { return m_colLists; }
        }


        /// <summary>
        /// Loads every row of data_set_list into a fresh collection and swaps it in; if SqlSelect
        /// returns null the method returns early and the current collection stays as it was.
        /// </summary>
        public static void Init()
        {
            ConfigDataSetListCollection dataSetLists = null;
            ConfigDataSetList dataSetList = null;
            ConfigDataSetListItem item = null;
            IDataReader rdrData = null;
            string sSQL = string.Empty;

            // The ORDER BY list_id is what makes the grouping below work, because rows of one list
            // arrive together and a new list is started whenever list_id differs from the previous
            // row. Example: list_id values 3, 3, 5 give two lists, list 3 with two items and list
            // 5 with one, while unsorted rows 3, 5, 3 would give two separate lists with ID 3.
            sSQL = "SELECT id, list_id, data_set_id, data_order, param1, param2" +
                   " FROM data_set_list" +
                   " ORDER BY list_id";

            rdrData = Database.DatabaseServices.DB.Main.SqlSelect(sSQL);
            if (rdrData == null) { return; }

            dataSetList = null;
            // Filled before any handlers are attached, so the Add calls here run no INSERT
            // statements.
            dataSetLists = new ConfigDataSetListCollection();

            if (dataSetLists != null)
            {
                while (rdrData.Read())
                {
                    if (dataSetList != null)
                    {
                        // Column 1 is list_id; a different value ends the current group so the
                        // next block starts a new list.
                        if (rdrData.GetInt32(1) != dataSetList.ListID)
                        {
                            dataSetList = null;
                        }
                    }

                    if (dataSetList == null)
                    {
                        dataSetList = new ConfigDataSetList();
                        if (dataSetList != null)
                        {
                            dataSetList.ListID = rdrData.GetInt32(1);
                            dataSetLists.Add(dataSetList);
                        }
                    }

                    // Arguments in order: list_id, id, data_set_id, data_order read as a 16-bit
                    // value, param1, param2. The param columns are read with GetString, so a NULL
                    // in either makes the read throw.
                    item = new ConfigDataSetListItem(rdrData.GetInt32(1),
                                                     rdrData.GetInt32(0),
                                                     rdrData.GetInt32(2),
                                                     rdrData.GetInt16(3),
                                                     rdrData.GetString(4),
                                                     rdrData.GetString(5));

                    if ((dataSetList != null) && 
                        (item != null))
                    {
                        // A parameter stored as a single space is held in memory as an empty
                        // string.
                        if (item.Param1.Equals(" "))
                        {
                            item.Param1 = string.Empty;
                        }
                        if (item.Param2.Equals(" "))
                        {
                            item.Param2 = string.Empty;
                        }

                        dataSetList.Items.Add(item);

                        // Items read from the database are marked unchanged so Update neither
                        // inserts nor rewrites them.
                        item.IsNew = false;
                        item.WasModified = false;
                    }
                }
            }

            rdrData.Close();
            rdrData.Dispose();

            // Handlers are attached only now, after loading, so later additions and removals on
            // this collection reach the database.
            m_colLists = dataSetLists;
            m_colLists.AddedItem += m_colLists_AddedItem;
            m_colLists.RemovedItem += m_colLists_RemovedItem;
        }


        /// <summary>
        /// Returns the next counter value not already present in Items. The counter is set back to
        /// 1 whenever it is zero or negative, which covers the first call and an overflow past
        /// int.MaxValue. Example: with the counter at 0 and lists 1 and 2 present, it tries 1, then
        /// 2, and returns 3.
        /// </summary>
        public static int NewID()
        {
            // increment until we find an ID that has not yet been used.
            do
            {
                NewID_s_iNewID++;
                if (NewID_s_iNewID <= 0) { NewID_s_iNewID = 1; }
            } while (m_colLists.Contains(NewID_s_iNewID));

            return NewID_s_iNewID;
        }


        /// <summary>
        /// Writes the pending changes of one list, found by its ID in Items. It first deletes the
        /// rows of items in RemovedItems by their id and empties that list, then inserts items
        /// flagged IsNew and updates items flagged WasModified. It returns false only when the
        /// collection or the list is missing, because the results of the individual SQL statements
        /// are not checked.
        /// </summary>
        public static bool Update(int iDataSetListID)
        {
            ConfigDataSetList dataSetList = null;
            ConfigDataSetListItem item = null;
            IDataReader rdrData = null;
            string sSQL = string.Empty;

            if (m_colLists == null) { return false; }

            dataSetList = m_colLists[iDataSetListID];
            if (dataSetList == null) { return false; }

            // update database
            if (dataSetList.RemovedItems != null)
            {
                foreach (object o in dataSetList.RemovedItems)
                {
                    item = (ConfigDataSetListItem)o;
                    if (item != null)
                    {
                        sSQL = "DELETE FROM data_set_list WHERE id = " + item.ItemID;
                        Database.DatabaseServices.DB.Main.SqlExecute(sSQL);
                    }
                }
                dataSetList.RemovedItems.Clear();
            }

            if (dataSetList.Items != null)
            {
                foreach (object o in dataSetList.Items)
                {
                    item = (ConfigDataSetListItem)o;
                    if (item != null)
                    {
                        if (item.IsNew)
                        {
                            sSQL = "INSERT INTO data_set_list (list_id, data_set_id, data_order, param1, param2)" +
                                   " VALUES (" + item.ListID.ToString() + ", " + item.DataSetID.ToString() + ", " +
                                   item.DataOrder.ToString() + ", " +
                                   Database.DatabaseServices.DB.Main.Convert.StringToSql(item.Param1) +
                                   ", " +
                                   Database.DatabaseServices.DB.Main.Convert.StringToSql(item.Param2) + ")";
                            Database.DatabaseServices.DB.Main.SqlExecute(sSQL);

                            // The new row's id is read back by list_id, data_set_id and
                            // data_order. If several rows match, the first row the reader returns
                            // supplies ItemID; if none matches, ItemID keeps its previous value.
                            sSQL = "SELECT id FROM data_set_list" +
                                   " WHERE list_id = " + item.ListID.ToString() +
                                   " AND data_set_id = " + item.DataSetID.ToString() +
                                   " AND data_order = " + item.DataOrder.ToString();
                            rdrData = Database.DatabaseServices.DB.Main.SqlSelect(sSQL);
                            if (rdrData != null)
                            {
                                if (rdrData.Read())
                                {
                                    item.ItemID = rdrData.GetInt32(0);
                                }
                                rdrData.Close();
                                rdrData.Dispose();
                            }

                            item.IsNew = false;
                            item.WasModified = false;
                        }
                        else
                        {
                            if (item.WasModified)
                            {
                                // list_id is not in the SET clause, so a changed ListID on an
                                // existing item is not written here.
                                sSQL = "UPDATE data_set_list SET" +
                                       " data_set_id = " + item.DataSetID.ToString() +
                                       ", data_order = " + item.DataOrder.ToString() +
                                       ", param1 = " + Database.DatabaseServices.DB.Main.Convert.StringToSql(item.Param1) +
                                       ", param2 = " + Database.DatabaseServices.DB.Main.Convert.StringToSql(item.Param2) + 
                                       " WHERE id = " + item.ItemID;
                                Database.DatabaseServices.DB.Main.SqlExecute(sSQL);

                                item.WasModified = false;
                            }
                        }
                    }
                }
            }

            // The list's own flags are cleared whatever the outcome of the statements above.
            dataSetList.IsNew = false;
            dataSetList.WasModified = false;

            return true;
        }


        /// <summary>
        /// Runs when a list is added to Items after Init. It inserts a row for every item in the
        /// list regardless of its IsNew flag, then reads each new id back the same way Update does.
        /// A list whose ListID is -1 is skipped entirely.
        /// </summary>
        private static void m_colLists_AddedItem(object sender, EventArgsDataSetList e)
        {
            ConfigDataSetList dataSetList = null;
            ConfigDataSetListItem item = null;
            IDataReader rdrData = null;
            string sSQL = string.Empty;

            if (e == null) { return; }

            dataSetList = e.DataSetList;
            if (dataSetList == null) { return; }

            if (-1 == dataSetList.ListID) { return; }

            if (dataSetList.Items != null)
            {
                foreach (object o in dataSetList.Items)
                {
                    item = (ConfigDataSetListItem)o;
                    if (item != null)
                    {
                        sSQL = "INSERT INTO data_set_list (list_id, data_set_id, data_order, param1, param2)" +
                               " VALUES (" + item.ListID.ToString() + ", " +
                               item.DataSetID.ToString() + ", " +
                               item.DataOrder.ToString() + ", " +
                               Database.DatabaseServices.DB.Main.Convert.StringToSql(item.Param1) + ", " +
                               Database.DatabaseServices.DB.Main.Convert.StringToSql(item.Param2) + ")";
                        Database.DatabaseServices.DB.Main.SqlExecute(sSQL);

                        sSQL = "SELECT id FROM data_set_list" +
                               " WHERE list_id = " + item.ListID.ToString() +
                               " AND data_set_id = " + item.DataSetID.ToString() +
                               " AND data_order = " + item.DataOrder.ToString();
                        rdrData = Database.DatabaseServices.DB.Main.SqlSelect(sSQL);
                        if (rdrData != null)
                        {
                            if (rdrData.Read())
                            {
                                item.ItemID = rdrData.GetInt32(0);
                            }
                            rdrData.Close();
                            rdrData.Dispose();
                        }
                        item.IsNew = false;
                        item.WasModified = false;
                    }
                }
                // List flags are cleared only when the list has an Items collection.
                dataSetList.IsNew = false;
                dataSetList.WasModified = false;
            }
        }


        /// <summary>
        /// Runs when a list is removed from Items and deletes every data_set_list row with that
        /// list_id in a single statement, whatever the list's in-memory items hold.
        /// </summary>
        private static void m_colLists_RemovedItem(object sender, EventArgsDataSetList e)
        {
            ConfigDataSetList dataSetList = null;
            string sSQL = string.Empty;

            if (e == null) { return; }

            dataSetList = e.DataSetList;
            if (dataSetList == null) { return; }

            sSQL = "DELETE FROM data_set_list WHERE list_id = " + dataSetList.ListID.ToString();
            Database.DatabaseServices.DB.Main.SqlExecute(sSQL);
        }
    }
}
