using System;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	/// <summary>
	/// The LORLEDOR data type.
	/// </summary>
	public class LorledorDataType
	{
		/// <summary>
		/// Gets or sets the type string.
		/// </summary>
		/// <value>
		/// The type string.
		/// </value>
		public string TypeString { get; set; }

		/// <summary>
		/// Gets or sets the name.
		/// </summary>
		/// <value>
		/// The name.
		/// </value>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the full name.
		/// </summary>
		/// <value>
		/// The full name.
		/// </value>
		public string FullName { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="LorledorDataType"/> class.
		/// </summary>
		public LorledorDataType()
		{
            this.TypeString = null;
            this.Name = null;
            this.FullName = null;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LorledorDataType"/> class.
        /// </summary>
        /// <param name="typeString">The type string to be set for this instance</param>
        /// <param name="name">The name to set for this instance</param>
        /// <param name="fullName">The full name to set for this instance</param>
        public LorledorDataType(string typeString = null, string name = null, string fullName = null)
        {
            TypeString = typeString;
            Name = name;
            FullName = fullName;
        }

        /// <summary>
        /// Test whether this instance is equal to the provided Object
        /// </summary>
        /// <param name="obj">The Object to test against this instance</param>
        /// <returns>true if the provided object is an LorledorDataType which matches the <i>TypeString</i> property or other attributes; false otherwise</returns>
        public override bool Equals(object obj)
        {
            // An as cast returns null instead of throwing, so this catch block never runs.
            LorledorDataType dataType = null;

            try
            {
                dataType = obj as LorledorDataType;
            }
            catch (Exception)
            { 
                // Do nothing 
            }

            if (dataType != null)
            {
                // Two data types are equal when their TypeString values match; Name and FullName
                // are ignored. Two null TypeString values are equal.
                return string.Equals(this.TypeString, dataType.TypeString);
            }
            
            // Any object that is not an LorledorDataType falls back to reference equality.
            return base.Equals(obj);
        }

        /// <summary>
        /// Get a hash code of this instance
        /// </summary>
        /// <returns>The hash code of the <i>TypeString</i> property of this instance</returns>
        public override int GetHashCode()
        {
            // The hash uses only TypeString, which keeps it consistent with Equals. A null
            // TypeString hashes to zero.
            return this.TypeString == null ? 0 : this.TypeString.GetHashCode();
        }

        /// <summary>
        /// Creates a clone of this instance of LorledorDataType as new instance of LorledorDataType
        /// </summary>
        /// <returns>A new instance of LorledorDataType with all of the values of the cloned object</returns>
        public LorledorDataType Clone()
        {
            // The clone is shallow, but all three fields are strings, which are immutable.
            return new LorledorDataType(this.TypeString, this.Name, this.FullName);
        }
    }
}
