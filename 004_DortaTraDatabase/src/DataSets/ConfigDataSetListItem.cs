namespace DortaTra.Database.DataSets {
    using System;
    using DataStructures.DataSets;
    using DortaTra.Core;
    using DortaTra.Database.Extensions;

    /// <summary>
    /// Represents a specific item in a ConfigDataSetList object.
    /// </summary>
    public class ConfigDataSetListItem : Config, System.IComparable {
        private int m_iListID;
        private int m_iListItemID;
        private int m_iDataSetID;
        private short m_siDataOrder;
        private string m_sParam1;
        private string m_sParam2;

        /// <summary>
        /// Param1 and Param2 are cut to this length on every set, including in the constructor.
        /// </summary>
        public const int MaxParamLength = 32;


        /// <summary>
        /// Default constructor for ConfigDataSetListItem.
        /// </summary>
        public ConfigDataSetListItem():this(-1,-1,-1,0,string.Empty,string.Empty) {
        }


        /// <summary>
        /// Constructor accepting a number of arguments, used to define a ConfigDataSetListItem object.
        /// </summary>
        public ConfigDataSetListItem(int iListID,int iListItemID,int iDataSetID,short siDataOrder,string sParam1,string sParam2) {
            m_iListID=iListID;
            m_iListItemID=iListItemID;
            m_iDataSetID=iDataSetID;
            m_siDataOrder=siDataOrder;
            // Going through the setters applies null-to-empty and truncation. It also sets the
            // modified flag whenever the value differs from the current field.
            Param1=sParam1;
            Param2=sParam2;
        }


        /// <summary>
        /// Get or sets the ListItemID of the ConfigDataSetListItem object.
        /// </summary>
        public int ItemID {
            get {
                return m_iListItemID;
            }
            set {
                if (value!=m_iListItemID) {
                    m_iListItemID=value;
                    // Assigning the same value leaves the modified flag alone.
                    m_bWasModified=true;
                }
            }
        }


        /// <summary>
        /// Gets or sets the ListID of the ConfigDataSetListItem object.
        /// </summary>
        public int ListID {
            get {
                return m_iListID;
            }
            set {
                if (value!=m_iListID) {
                    m_iListID=value;
                    m_bWasModified=true;
                }
            }
        }


        /// <summary>
        /// Gets or sets the DataSetID of the ConfigDataSetListItem object.
        /// </summary>
        public int DataSetID {
            get {
                return m_iDataSetID;
            }
            set {
                if (value!=m_iDataSetID) {
                    m_iDataSetID=value;
                    m_bWasModified=true;
                }
            }
        }


        /// <summary>
        /// Gets or sets the DataOrder of the ConfigDataSetListItem object.
        /// </summary>
        public short DataOrder {
            get {
                return m_siDataOrder;
            }
            set {
                if (value!=m_siDataOrder) {
                    m_siDataOrder=value;
                    m_bWasModified=true;
                }
            }
        }


        /// <summary>
        /// Gets or sets the Param1 value of the object.  Trims the string to 32 characters.
        /// </summary>
        public string Param1 {
            get {
                return m_sParam1;
            }
            set {
                if (value==null) {
                    value=string.Empty;
                } else if (value.Length>MaxParamLength) {
                    // For example, a 40-character value keeps its first 32 characters.
                    value=value.Substring(0,MaxParamLength);
                }
                if (value!=m_sParam1) {
                    m_sParam1=value;
                    m_bWasModified=true;
                }
            }
        }


        /// <summary>
        /// Gets or sets the Param2 value of the object.  Trims the string to 32 characters.
        /// </summary>
        public string Param2 {
            get {
                return m_sParam2;
            }
            set {
                if (value==null) {
                    value=string.Empty;
                } else if (value.Length>MaxParamLength) {
                    value=value.Substring(0,MaxParamLength);
                }
                if (value!=m_sParam2) {
                    m_sParam2=value;
                    m_bWasModified=true;
                }
            }
        }


        /// <summary>
        /// Retrieves the DataSetName from the associated config data set object.
        /// </summary>
        public override string ToString() {
            ConfigDataSet cfgSet=null;

            // An unknown data set ID gives an empty name rather than throwing.
            cfgSet=DataSetServices.Items[m_iDataSetID];
            if (cfgSet==null) {
                return string.Empty;
            }
            return cfgSet.Name();
        }


        /// <summary>
        /// Compares the specified ConfigDataSetListItem to the current ConfigDataSetListItem object based on their
        /// DataOrder value.
        /// </summary>
        public int CompareTo(ConfigDataSetListItem item) {
            // Null sorts before every item.
            if (item==null) {
                return 1;
            }

            // Items are ordered by DataOrder alone, so equal orders compare as 0 and their
            // relative order is not fixed by a sort.
            if (m_siDataOrder<item.m_siDataOrder) {
                return -1;
            } else if (m_siDataOrder>item.m_siDataOrder) {
                return 1;
            } else {
                return 0;
            }
        }


        public int CompareTo(object obj) {
            if (obj==null) {
                return 1;
            }
            // A non-item sorts as though it were null, which gives an ordering that is not
            // symmetric for mixed types.
            if (!(obj is ConfigDataSetListItem)) {
                return 1;
            }

            return CompareTo((ConfigDataSetListItem) obj);
        }

    }
}
