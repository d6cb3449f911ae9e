using System;
using Shared = DortaTra.Core;

namespace DortaTra.Core
{
	/// <summary>
	///	This abstract class is a parent class for all other kind of ELE Configuration records.
	///	It means the class contains only fields common to all configuration records on all levels.
	/// </summary>
	/// <remarks>
	///	Base for configurations objects common for all levels. 
	///	Derivatives represents some real device records that define their attributes.
	/// </remarks>
	/// <example>
	/// <para>
	/// Example taken from UserConfig representing single user record. The object is base for
	/// UserConfigs object which stores list of UserConfig objects.
	/// </para>
	/// <para>
	///	<code>
	///		UserConfigs oUserConfigs = new UserConfigs();
	///		
	///		oUserConfigs.Add(new UserConfig());
	///		
	///		oUserConfigs.Add(new UserConfig("Supervisor"));
	///		
	///		UserConfig oUser = new UserConfig("Supervisor2", "securityCode");
	///</code>
	///	</para>
	///	</example>
	public abstract class Config : ICloneable
	{
		/// <summary>
		/// New and modified flags tell a save to insert or update. A fresh object counts as new and
		/// not modified.
		/// </summary>
		protected bool m_bIsNew;
		protected bool m_bWasModified;

		/// <summary>
		/// Universal configuration constructor.
		/// </summary>
		public Config()
		{
			m_bIsNew = true;
			m_bWasModified = false;
		}

		/// <summary>
		/// Constructor called by UserConfig objects list object - UserConfigs
		/// </summary>
		/// <param name="bIsNew"></param>
		/// <param name="bWasModified"></param>
		public Config(bool bIsNew, bool bWasModified)
		{
			// Lets a loader mark records read from storage, for example as not new and not
			// modified.
			m_bIsNew = bIsNew;
			m_bWasModified = bWasModified;
		}

		/// <summary>
		/// Clones underlying object.
		/// </summary>
		/// <returns>
		/// A shallow copy of the object.
		/// </returns>
		public virtual object Clone()
		{
			// MemberwiseClone is shallow: a subclass with reference fields shares them with the
			// clone unless it overrides this method. The flags are copied as they are.
			return this.MemberwiseClone();
		}

		/// <summary>
		/// Gets an indication whether this config object will be inserted
		///	into the database as new or it needs to be updated.
		/// </summary>
		public virtual bool IsNew
		{
			get
			{
				return m_bIsNew;
			}
			set
			{
				m_bIsNew = value;
			}
		}

		/// <summary>
		/// Gets or sets the modified state of the current object.
		/// </summary>
		public virtual bool WasModified
		{
			get
			{
				return m_bWasModified;
			}
			set
			{
				m_bWasModified = value;
			}
		}
	}
}
