/*
 * Converts users between the stored ConfigUser form and the flat LorledorUser shape exposed
 * through ILorledorUser. The ConfigUser constructor and ToConfigUser copy the same fields in
 * opposite directions, and the two static helpers map authority to level by matching enum member
 * names. ToConfigUser traps any exception raised while building the record, writes a console line
 * and returns null rather than throwing.
 */
using DortaTra.Core;
using System;
using System.Diagnostics.CodeAnalysis;
using Newtonsoft.Json;
using DataUtility;
using Security;
using Telerik.Reporting;
using Console = System.Console;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public class LorledorUser : ILorledorUser
	{

		/// <summary>
		/// LevelName is set from the same User value as Level so the two start consistent; Id -1
		/// and PasswordModifedOn at DateTime.MinValue are the starting values.
		/// </summary>
		public LorledorUser()
		{
			AutoLogoutTime = 10;
			Description = string.Empty;
			Enabled = true;
			Id = -1;
			IsNew = false;
			Level = LorledorUserLevel.User;
			LevelName = LorledorUserLevel.User.ToString();
			Name = string.Empty;
			Password = string.Empty;
			PasswordChangeRequired = true;
			PasswordEnabled = true;
			PasswordExpires = 0;
			PasswordModifedOn = DateTime.MinValue;
			Username = string.Empty;
			WasModified = false;
		}

		/// <summary>
		/// Copies a stored ConfigUser field by field; throws ArgumentException if the authority has
		/// no matching LorledorUserLevel name.
		/// </summary>
		public LorledorUser(ConfigUser user)
		{
			AutoLogoutTime = user.AutoLogoutTime;
			Description = user.Description;
			Enabled = user.Enabled;
			Id = user.UserID;
			IsNew = user.IsNew;
			Level = GetLorledorUserLevel(user.Authority);
			// LevelName takes the authority's own ToString text rather than the converted Level's
			// name.
			LevelName = user.Authority.ToString();
			Name = user.NameFull;
			Password = user.PasswordLogin;
			PasswordChangeRequired = user.PasswordChangeOnLogin;
			PasswordEnabled = user.PasswordEnabled;
			PasswordExpires = user.PasswordExpires;
			PasswordModifedOn = user.PasswordModifyDate;
			Username = user.NameLogin;
			WasModified = user.WasModified;
		}
		public int AutoLogoutTime { get; set; }
		public string Description { get; set; }
		public bool Enabled { get; set; }
		public int Id { get; set; }
		public LorledorUserLevel Level { get; set; }
		public string LevelName { get; set; }
		public string Name { get; set; }
		public string Password { get; set; }
		public bool PasswordChangeRequired { get; set; }
		public bool PasswordEnabled { get; set; }
		public int PasswordExpires { get; set; }
		/// <summary>
		/// Json.NET reads and writes this date through JSONDateConverter instead of its default
		/// date handling.
		/// </summary>
		[JsonConverter(typeof(JSONDateConverter))]
		public DateTime PasswordModifedOn { get; set; }
		public string Username { get; set; }
		public bool IsNew { get; set; }
		public bool WasModified { get; set; }
		
		public ConfigUser ToConfigUser()
		{
			// Stays null when building the ConfigUser throws, and that null is what the caller
			// receives.
			ConfigUser convertedUser = null;
			try
			{
				convertedUser = new ConfigUser
				{
					Authority = GetConfigUserAuthority(Level),
					AutoLogoutTime = AutoLogoutTime,
					Description = Description,
					Enabled = Enabled,
					IsNew = IsNew,
					NameFull = Name,
					NameLogin = Username,
					PasswordChangeOnLogin = PasswordChangeRequired,
					PasswordEnabled = PasswordEnabled,
					PasswordExpires = PasswordExpires,
					PasswordLogin = Password,
					PasswordModifyDate = PasswordModifedOn,
					UserID = Id,
					WasModified = WasModified
				};
			}
			catch
			{
				Console.WriteLine("Error converting LorledorUser to ConfigUser.");
			}

			return convertedUser;
		}

		/// <summary>
		/// Matches the level's member name, ignoring case, against UserAuthorityID names. A level
		/// holding an undefined number such as 15 turns into the text "15", which TryParse accepts
		/// as a numeric UserAuthorityID.
		/// </summary>
		public static UserAuthority GetConfigUserAuthority(LorledorUserLevel lorledorUserLevel)
		{
			UserAuthorityID authorityID;
			if (!Enum.TryParse(lorledorUserLevel.ToString(), true, out authorityID))
			{
				throw new ArgumentException(
					"The lorledorUserLevel could not be converted to a UserAuthority, invalid value.", nameof(lorledorUserLevel));
			}

			return new UserAuthority(authorityID);
		}
		
		/// <summary>
		/// Unlike the reverse helper this parse is case-sensitive, so an ID name differing from a
		/// level name only in case throws. TryParse overwrites the User start value either way.
		/// </summary>
		public static LorledorUserLevel GetLorledorUserLevel(UserAuthority userAuthority)
		{
			var lvl = LorledorUserLevel.User;
			if (!Enum.TryParse(userAuthority.ID.ToString(), out lvl))
			{
				throw new ArgumentException(
					"The UserAuthority could not be converted to a LorledorUserLevel, invalid value.", nameof(userAuthority));
			}

			return lvl;
		}
	}
}
