using System;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	/// <summary>
	/// Web-facing view of a user account, read-only for consumers.
	/// </summary>
	public interface ILorledorUser
	{
		//
		//    Summary:
		//         user ID
		int Id { get; }
		
		//
		//    Summary:
		//         Flags the user as active or disabled.
		bool Enabled { get; }
		
		//
		//    Summary:
		//         Login name for the user
		string Username { get; }
		
		//
		//    Summary:
		//         Full name for the user
		string Name { get; }
		
		//
		//    Summary:
		//         Description for the user
		string Description { get; }
		
		//
		//    Summary:
		//         Determines if the user is new and has not been saved yet.
		bool IsNew { get; }
		
		//
		//    Summary:
		//         The level of access for this user
		LorledorUserLevel Level { get; }
		
		//
		//    Summary:
		//         The level of access as a string.
		string LevelName { get; }
		
		//
		//    Summary:
		//         Specifies if the password can expire
		bool PasswordEnabled { get; }
		
		//
		//    Summary:
		//         Specifies if a new password is required on the next login
		bool PasswordChangeRequired { get; }
		
		//
		//    Summary:
		//         The encrypted user password
		string Password { get; }
		
		//
		//    Summary:
		//         After this number of days, the password will expire. The initial password and
		//         password changes both set the specified expiration days to the value of this
		//         property.
		int PasswordExpires { get; }
		
		//
		//    Summary:
		//         The date and time in UTC that the password was last modified, if applicable.
		DateTime PasswordModifedOn { get; }
		
		//
		//    Summary:
		//         Maximum time in minutes this user may remain logged in without performing any
		//         action.
		int AutoLogoutTime { get; }
		
		//
		//    Summary:
		//         When true, indicates that this user's configuration has changed since it was
		//         loaded from the database.
		bool WasModified { get; }

		
		//
		//    Summary:
		//         Converts the user to a ConfigUser.
		Security.ConfigUser ToConfigUser();
	}
}
