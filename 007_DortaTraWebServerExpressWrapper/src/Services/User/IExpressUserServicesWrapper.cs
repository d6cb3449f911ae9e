/*
 * Declares operations on stored ConfigUser records: add, modify and remove events, the current
 * user by object and by ID, the God user's ID, the collection, password encryption, login
 * validation, change logging and update by ID.
 */
using System;
using System.Collections.Generic;
using Security;

namespace DortaTra.WebServer.ExpressWrapper.Services.User
{
	public interface IExpressUserServicesWrapper
	{
		event EventHandler<EventArgsUser> UserAdded;
		event EventHandler<EventArgsUser> UserModified;
		event EventHandler<EventArgsUser> UserRemoved;

		ConfigUser CurrentUser { get; set; }
		int CurrentUserID { get; set; }

		int GodUserID { get; }

		UserCollection Items { get; }

		string EncryptPassword(string password);
		IEnumerable<ConfigUser> GetUsers();
		bool IsLoginNameValid(string loginName);
		bool IsLoginPasswordValid(string password);
		void LogChanges(ConfigUser newUser, ConfigUser oldUser);
		bool Update(int userId);
	}
}
