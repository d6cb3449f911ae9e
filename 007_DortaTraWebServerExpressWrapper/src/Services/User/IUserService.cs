/*
 * Declares user management in ILorledorUser terms: counts and lookups by name, create, update and
 * delete, password change and encryption, permission checks, and login, logout, token and
 * credential validation, with add, modify and remove events. Login, Logout and ValidateUser return
 * LorledorAuthorizationResult, while ChangePassword returns LorledorPasswordResult.
 */
using System;
using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.User
{
	public interface IUserService
	{
		event EventHandler<UserEventArgs> UserAdded;
		event EventHandler<UserEventArgs> UserModified;
		event EventHandler<UserEventArgs> UserRemoved;
		
		int CountUsers(string username, bool partialMatch = false);
		LorledorPasswordResult ChangePassword(string username, string password, string newPassword, string newPassword2);
		ILorledorUser Create(ILorledorUser user);
		bool Delete(ILorledorUser user);
		ILorledorUser FindUser(int? id, string username = null);
		ILorledorUser[] FindUsers(string username, bool partialMatch = false, int page = 1, int pageSize = -1, bool descOrder = false);
		ILorledorUser GetDefaultUser();
		string GetEncryptedPassword(string password);
		/// <summary>
		/// The action comes from UserAction, which names AcknowledgeAlarm and ChangePassword.
		/// </summary>
		bool HasPermission(UserAction action, ILorledorUser user);
		bool Update(ILorledorUser user);
		LorledorAuthorizationResult Login(string username, string password, string token, int attempt = 0);
		LorledorAuthorizationResult Logout(ILorledorUser user = null);
		bool TokenIsValid(string userToken);
		LorledorAuthorizationResult ValidateUser(string username, string password);
	}
}
