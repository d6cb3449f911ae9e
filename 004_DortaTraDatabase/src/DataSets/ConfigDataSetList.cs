namespace DortaTra.Database.DataSets {
    using System;
    using DortaTra.Core;

    /// <summary>
    /// Represents a named list of previously defined datasets - can be referenced
    /// anywhere in the program.
    /// </summary>
    public class ConfigDataSetList : Config {
        private int m_iListID;
        private ConfigDataSetListItemCollection m_colItems;
        private ConfigDataSetListItemCollection m_colRemItems;


        /// <summary>
        /// Default constructor for ConfigDataSetList.
        /// </summary>
        public ConfigDataSetList() {
            // A new list takes its ID from DataSetListServices.NewID at once, even if the list is
            // never added anywhere.
            m_iListID=DataSetListServices.NewID();
            m_colItems=new ConfigDataSetListItemCollection();
            // The handlers keep each item's ListID in step with this list and record removed items
            // so they can be deleted later.
            m_colItems.AddedItem+=m_colItems_AddedItem;
            m_colItems.RemovedItem+=m_colItems_RemovedItem;
            m_colItems.Clearing+=m_colItems_Clearing;
            m_colRemItems=new ConfigDataSetListItemCollection();
        }


        /// <summary>
        /// Duplicates all properties of the ConfigDataSetList object into a new object and returns it.
        /// Subsidiary ConfigDataSetListItem objects are also duplicated.
        /// </summary>
        public override object Clone() {
            ConfigDataSetList config=null;
            ConfigDataSetListItemCollection colItems=null;
            ConfigDataSetListItem crossref=null;

            // The shallow copy shares both item collections, and the old collection's events are
            // still wired to the source object.
            config=(ConfigDataSetList) MemberwiseClone();
            if (config==null) {
                return null;
            }
            config.m_colItems=new ConfigDataSetListItemCollection();           // Create new collection since m_colItems was shallow copied - otherwise it will have the same collection
            // The handlers must be attached before the clones are added, so AddedItem stamps the
            // clone's ListID on each item.
            config.m_colItems.AddedItem+=config.m_colItems_AddedItem;
            config.m_colItems.RemovedItem+=config.m_colItems_RemovedItem;
            config.m_colItems.Clearing+=config.m_colItems_Clearing;
            
            colItems=config.m_colItems;
            if (m_colItems!=null && colItems!=null) {
                foreach (ConfigDataSetListItem item in m_colItems) {
                    crossref=item;
                    if (crossref!=null) {
                        colItems.Add((ConfigDataSetListItem) crossref.Clone());
                    }
                }
            }

            // Removed items are deep-copied as well, so pending deletions carry over to the clone
            // independently.
            config.m_colRemItems=new ConfigDataSetListItemCollection();
            colItems=config.m_colRemItems;
            if (m_colRemItems!=null && colItems!=null) {
                foreach (ConfigDataSetListItem item in m_colRemItems) {
                    crossref=item;
                    if (crossref!=null) {
                        colItems.Add((ConfigDataSetListItem) crossref.Clone());
                    }
                }
            }

            return config;
        }


        /// <summary>
        /// Gets or sets the ListID of the ConfigDataSetList object.
        /// Also: sets the ListID of each subsidiary ConfigDataSetListItem object.
        /// </summary>
        public int ListID {
            get {
                return m_iListID;
            }
            set {
                ConfigDataSetListItem crossref=null;

                // An unchanged value returns early, so the items are not touched.
                if (value==m_iListID) {
                    return;
                }

                m_iListID=value;
                // Also change list item list ID...
                if (m_colItems!=null) {
                    // Only current items are changed; removed items keep their old ListID.
                    foreach (ConfigDataSetListItem crossrefCol in m_colItems) {
                        crossref=crossrefCol;
                        if (crossref!=null) {
                            crossref.ListID=m_iListID;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Gets the ConfigDataSetListItemCollection object for the current ConfigDataSetList object.
        /// </summary>
        public ConfigDataSetListItemCollection Items {
            get {
                return m_colItems;
            }
        }


        /// <summary>
        /// Gets the ConfigDataSetListItemCollection object containing removed items for the current
        /// ConfigDataSetList object.
        /// </summary>
        public ConfigDataSetListItemCollection RemovedItems {
            get {
                return m_colRemItems;
            }
        }


        /// <summary>
        /// Gets or sets a value indicating whether the ConfigDataSetList object has been modified.
        /// </summary>
        /// <remarks>
        /// This overload will return true is the application removes an item from the ConfigDataSetListItemCollection, or changes
        /// any ConfigDataSetListItem objects in the config collection.
        /// </remarks>
        public override bool WasModified {
            get {
                // A list also counts as modified if any item is new or changed, or if any item is
                // waiting to be deleted.
                if (base.WasModified) {
                    return true;
                }
                if (m_colRemItems!=null) {
                    foreach (ConfigDataSetListItem item in m_colRemItems) {
                        if (item!=null) {
                            return true;
                        }
                    }
                }
                if (m_colItems!=null) {
                    foreach (ConfigDataSetListItem item in m_colItems) {
                        if (item!=null) {
                            if (item.WasModified || item.IsNew) {
                                return true;
                            }
                        }
                    }
                }
                return false;
            }
            set {
                // Setting the flag resets or marks every current item as well; removed items are
                // not affected.
                base.WasModified=value;
                if (m_colItems!=null) {
                    foreach (ConfigDataSetListItem item in m_colItems) {
                        if (item!=null) {
                            item.WasModified=value;
                        }
                    }
                }
            }
        }


        private void m_colItems_AddedItem(object sender,EventArgsDataSetListItem e) {
            if (e.DataSetListItem!=null) {
                e.DataSetListItem.ListID=m_iListID;
            }
        }
        private void m_colItems_RemovedItem(object sender,EventArgsDataSetListItem e) {
            // A new item was never stored, so it needs no deletion and is not recorded.
            if (e.DataSetListItem.IsNew) {
                return;
            }
            if (m_colRemItems!=null) {
                m_colRemItems.Add(e.DataSetListItem);
            }
        }
        private void m_colItems_Clearing(object sender,EventArgs e) {
            ConfigDataSetListItem item=null;

            if (m_colRemItems==null) {
                return;
            }

            // This runs before the clear, while the items are still present. Unlike single
            // removals, new items are recorded here as well.
            foreach (ConfigDataSetListItem colItem in m_colItems) {
                item=colItem;
                m_colRemItems.Add(item);
            }
        }
    }
}
