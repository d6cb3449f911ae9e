using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;

namespace Bribelio.Instrumentation
{
    /// <summary>
    /// Baud rates industry-recognized standard values per TIA-232-F Standard. Supplemental to CCITT V.22bis Recommendation.
    /// </summary>
    /// <remarks>Dynamically creates a sorted, read-only collection of values from the public properties of this class
    /// so no manual alterations are necessary to add another value.</remarks>
    public sealed class StandardBaudRates
    {
        #region Fields

        // Collection of baud rates
        private ReadOnlyCollection<int> m_collection;

        // For singleton pattern
        private static StandardBaudRates s_instance;

        // Baud rates
        [SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")]
        public readonly int Bps110 = 110;
        [SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")]
        public readonly int Bps300 = 300;
        [SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")]
        public readonly int Bps1200 = 1200;
        [SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")]
        public readonly int Bps2400 = 2400;
        [SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")]
        public readonly int Bps4800 = 4800;
        [SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")]
        public readonly int Bps9600 = 9600;
        [SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")]
        public readonly int Bps19200 = 19200;
        [SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")]
        public readonly int Bps38400 = 38400;
        [SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")]
        public readonly int Bps57600 = 57600;
        [SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")]
        public readonly int Bps115200 = 115200;

        #endregion

        #region Constructors

        /// <summary>
        /// Runs once per process, through Instance. Field initializers run before this body, so the
        /// values read by reflection below are already set.
        /// </summary>
        private StandardBaudRates()
        {
            List<int> list = new List<int>();

            // Use reflection to discover public instance int fields
            // This provides easier means to extend this class by simply declaring another public baud rate field
            FieldInfo[] infos = typeof(StandardBaudRates).GetFields();
            // GetFields() without flags returns only public fields, both instance and static, so
            // the private fields here are skipped. Any other public int field added later also
            // lands in the collection.
            for (int i = 0; i < infos.Length; i = i + 1)
            {
                if (infos[i].FieldType.Equals(typeof(int)))
                {
                    if (infos[i].IsPublic)
                    {
                        list.Add((int)infos[i].GetValue(this));
                    }
                }
            }

            // Reflection does not promise declaration order, so this sort is what makes Collection
            // ascending (110, 300, ... 115200). Duplicate values would be kept.
            list.Sort();

            // The list is not exposed anywhere else, so the wrapped values cannot be changed
            // through another reference.
            m_collection = new ReadOnlyCollection<int>(list);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets a singleton instance of this class with pre-populated baud rates in a read-only collection.
        /// </summary>
        public static StandardBaudRates Instance
        {
            get
            {
                // Built on first access rather than when the type loads.
                if (s_instance == null)
                {
                    s_instance = new StandardBaudRates();
                }

                return s_instance;
            }
        }

        /// <summary>
        /// Gets a read-only, ascending list of bits per second baud rates.
        /// </summary>
        public ReadOnlyCollection<int> Collection
        {
            get
            {
                return m_collection;
            }
        }

        #endregion
    }

}
