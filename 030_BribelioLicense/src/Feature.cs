using System;

namespace Bribelio.License
{
    /// <summary>
    /// Defines a feature of a <see cref="Product"/>.
    /// </summary>
    public class Feature
    {

        #region Private Fields

        private string m_FeatureName = String.Empty;
        /// <summary>
        /// Int32.MaxValue marks an index that was never set, and it lies outside the dongle's word
        /// range of 0 to 55.
        /// </summary>
        private int m_MemoryIndexLocation = Int32.MaxValue;
        /// <summary>
        /// Value is not part of equality, so two features with the same name and index match even
        /// when their values differ.
        /// </summary>
        private int m_Value;

        #endregion

        #region Public Members

        /// <summary>
        /// Gets/sets the name of the feature.
        /// </summary>
        public string FeatureName
        {
            get { return m_FeatureName; }
            set { m_FeatureName = value; }
        }

        /// <summary>
        /// Gets/sets the index in the dongle's memory location to read for the value of this feature.
        /// </summary>
        public int MemoryIndexLocation
        {
            get { return m_MemoryIndexLocation; }
            set { m_MemoryIndexLocation = value; }
        }

        /// <summary>
        /// Gets/sets the value of the feature's memory.
        /// </summary>
        public int Value
        {
            get { return m_Value; }
            set { m_Value = value; }
        }

        #endregion

        /// <summary>
        /// Returns the <see cref="Feature"/> as a string.
        /// </summary>
        /// <returns>The name of the feature.</returns>
        public override string ToString()
        {
            return this.m_FeatureName;
        }

        /// <summary>
        /// Returns true if the <paramref name="item"/> parameter is equivalent to the <see cref="Feature"/>. This compares against the <see cref="m_FeatureName"/> and <see cref="m_MemoryIndexLocation"/> fields only.
        /// </summary>
        /// <param name="item">The feature to check for equivalence with this feature.</param>
        /// <returns>True, if the two features are the same.</returns>
        public bool Equals(Feature item)
        {
            // A null argument is never equal.
            if(null == item)
            {
                return false;
            }

            // Throws NullReferenceException if this feature's name was set to null, and name
            // matching is ordinal and case-sensitive.
            return (this.m_FeatureName.Equals(item.m_FeatureName) && this.m_MemoryIndexLocation == item.m_MemoryIndexLocation);
        }

        #region Overrides of Object

        /// <summary>
        /// Determines whether the specified <see cref="T:System.Object"></see> is equal to the current <see cref="T:System.Object"></see>.
        /// </summary>
        /// <param name="obj">The object to compare with the current object.</param>
        /// <returns>
        /// true if the specified object  is equal to the current object; otherwise, false.
        /// </returns>
        /// <filterpriority>2</filterpriority>
        public override bool Equals(object obj)
        {
            // Requires the exact Feature type, so a subclass instance never equals a Feature.
            return (null != obj && typeof(Feature) == obj.GetType() && this.Equals((Feature)obj));
        }

        /// <summary>
        /// Serves as a hash function for a particular type. <see cref="M:System.Object.GetHashCode"></see> is suitable for use in hashing algorithms and data structures like a hash table.
        /// </summary>
        /// <returns>
        /// A hash code for the current <see cref="T:System.Object"></see>.
        /// </returns>
        /// <filterpriority>2</filterpriority>
        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        #endregion
    }
}
