using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace DortaTra.Database.Licensing
{
    /// <summary>
    /// NOTE: These key pairs are immutable. All keypairs supported by
    /// the current software release should be defined here and each 
    /// should be given a unique name. Each license configuration file
    /// declared here should also include the exact text from all previous
    /// license configuration files. The reason is because customers
    /// may receive upgrades by email or mail and current release 
    /// software needs to be able to run those customers on an older
    /// key pair license configuration file.
    /// </summary>
    class ProductKeyPairs
    {
        private ProductKeyPairs()
        {
            // do not instantiate
        }

        // Product versions up to and including DortaTra 2.x, built on VB6
        // Logged Counts Only
        public static readonly KeyPair DortaTra_v2 = new KeyPair(0x21C9, 0x697B);

        // Product versions up to and including DortaTra 1.3.x / 3.x, built on .NET 1.1
        // Logged Counts and Summary Statistics
        public static readonly KeyPair DortaTra_v3 = new KeyPair(0x4A70, 0x3CEA);

        // Product versions up to and including DortaTra 1.7x / 5.x, built on .NET 2.0
        // Replaces v3 key pair
        // Logged Counts, Summary Statistics, and Real-Time Statistics
        public static readonly KeyPair DortaTra_v5 = new KeyPair(0x68DD, 0x7D3C);

        // Can be used for version 7.01 to 7.7 DortaTra product version:
        // - removed OPC DA Server
        // - removed Digital Communication / Output Protocol
        // - removed Active Instrument Control
        // - removed Process Control 

        /// <summary>
        /// Singleton key pair object used exclusively for this 
        /// application for 7.01 to DortaTra 7.* version.
        /// </summary>
        public static readonly KeyPair DortaTra_v7 = new KeyPair(0x2817, 0x0BA5);

        /// <summary>
        /// Singleton key pair object used exclusively for this 
        /// application each new release.
        /// </summary>
        public static readonly KeyPair ThisApplication = DortaTra_v7;

        // Singleton collection. Initialized on first access.
        private static ReadOnlyCollection<KeyPair> Collection_s_typeCollection = null;

        /// <summary>
        /// Built once by reflection from every public KeyPair field, so a newly added public field
        /// joins automatically. Such fields must be static, since GetValue is called with null.
        /// ThisApplication repeats the v7 pair, which is harmless for Contains.
        /// </summary>
        public static IEnumerable<KeyPair> Collection
        {
            get
            {
                if (Collection_s_typeCollection == null)
                {
                    List<KeyPair> lstPairs = new List<KeyPair>();
                    System.Reflection.FieldInfo member = null;

                    foreach (System.Reflection.FieldInfo field in typeof(ProductKeyPairs).GetFields())
                    {
                        member = field;
                        if ((member != null) &&
                            (member.FieldType.Equals(typeof(KeyPair))) &&
                            (member.IsPublic))
                        {
                            lstPairs.Add((KeyPair)member.GetValue(null));
                        }
                    }
                    Collection_s_typeCollection = new ReadOnlyCollection<KeyPair>(lstPairs);
                }
                return Collection_s_typeCollection;
            }
        }

        /// <summary>
        /// Matches by KeyPair.Equals against every pair in Collection.
        /// </summary>
        public static bool Contains(KeyPair keys)
        {
            KeyPair pair;
            foreach (KeyPair record in ProductKeyPairs.Collection)
            {
                pair = record;
                if (pair.Equals(keys))
                {
                    return true;
                }
            }
            return false;
        }
    }
}
