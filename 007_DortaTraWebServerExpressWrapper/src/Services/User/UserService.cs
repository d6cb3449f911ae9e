using DortaTra.Core;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using DortaTra.WebServer.ExpressWrapper.Services.Authentication;
using DortaTra.WebServer.ExpressWrapper.Services.Configuration;
using DortaTra.WebServer.ExpressWrapper.Services.Log;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace DortaTra.WebServer.ExpressWrapper.Services.User
{
	/// <summary>
	/// Provides a service for managing user operations.
	/// </summary>
	public class UserService : IUserService
	{
		/// <summary>
		/// The service for express user related operations.
		/// </summary>
		protected IExpressUserServicesWrapper expressUserService;

		/// <summary>
		/// The service for express log related operations.
		/// </summary>
		protected IExpressLogServicesWrapper expressLogService;

		/// <summary>
		/// The service for express configuration related operations.
		/// </summary>
		protected IConfigurationService configService;

		/// <summary>
		/// The service for cryptographic related operations.
		/// </summary>
		protected ICipherService cipherService;

		/// <summary>
		/// Occurs when a user is added.
		/// </summary>
		public event EventHandler<UserEventArgs> UserAdded;

		/// <summary>
		/// Occurs when a user is modified.
		/// </summary>
		public event EventHandler<UserEventArgs> UserModified;

		/// <summary>
		/// Occurs when a user is removed.
		/// </summary>
		public event EventHandler<UserEventArgs> UserRemoved;

		/// <summary>
		/// Initializes a new instance of the <see cref="UserService"/> class, creating an object which facilitates operations related to users.
		/// </summary>
		public UserService(IExpressUserServicesWrapper userServiceWrapper, IExpressLogServicesWrapper logServiceWrapper, IConfigurationService configService, ICipherService cipherService)
		{
			this.expressUserService = userServiceWrapper;
			this.expressLogService = logServiceWrapper;
			this.configService = configService;
			this.cipherService = cipherService;

			// Register events for when users are modified on the express side.
			this.expressUserService.UserAdded += OnExpressAddedUser;
			this.expressUserService.UserModified += OnExpressModifiedUser;
			this.expressUserService.UserRemoved += OnExpressRemovedUser;
		}

		/// <summary>
		/// Changes the password of the given username with the new password provided.
		/// </summary>
		/// <param name="username">The username.</param>
		/// <param name="password">The password.</param>
		/// <param name="newPassword">The new password.</param>
		/// <param name="newPassword2">The new password, second entry.</param>
		/// <returns>A LorledorPasswordResult object which specifies the result of the password change.</returns>
		public LorledorPasswordResult ChangePassword(string username, string password, string newPassword, string newPassword2)
		{
			LorledorSystemConfiguration systemConfig = configService.GetSystemConfiguration();
			LorledorAuthorizationResult validationResult = ValidateUser(username, password);
			LorledorPasswordCode code = LorledorPasswordCode.Success;
			var user = expressUserService.Items.GetByLogin(username, GetEncryptedPassword(password));
			// Check that username and old password exists.
			if (user == null || (!validationResult.Success && !validationResult.PasswordChangeRequired))
			{
				code = LorledorPasswordCode.InvalidLogin;
			}

			// Check that new password exists and is not empty passwords.
			if (string.IsNullOrEmpty(newPassword) || newPassword.Length < systemConfig.UserPasswordMinLength)
			{
				code = LorledorPasswordCode.PasswordTooShort;
				if (newPassword == null)
				{
					return new LorledorPasswordResult() { Code = code, Message = GetPasswordResultMessage(code) };
				}
			}

			// Check that new password length is not too long.
			if (newPassword.Length > systemConfig.UserPasswordMaxLength)
			{
				code = LorledorPasswordCode.PasswordTooLong;
			}

			// Check that two entered passwords actually match.
			if (!newPassword.Equals(newPassword2))
			{
				code = LorledorPasswordCode.PasswordMisMatch;
			}

			// Check that new password contains valid characters.
			if (!this.expressUserService.IsLoginPasswordValid(newPassword))
			{
				code = LorledorPasswordCode.InvalidCharacters;
			}

			// Check if they are the same password.
			if (password.Equals(newPassword))
			{
				code = LorledorPasswordCode.PasswordNotChanged;
			}

			string resultMessage = GetPasswordResultMessage(code);
			// Checks previous validators were valid.
			if (code == LorledorPasswordCode.Success)
			{
				// Check that we were able to update the password for the given username.
				user.PasswordLogin = GetEncryptedPassword(newPassword);
				user.PasswordChangeOnLogin = false;
				user.PasswordModifyDate = DateTime.Now;

				if (!this.expressUserService.Update(user.UserID))
				{
					code = LorledorPasswordCode.Failure;
					resultMessage = "Password was not updated, please try again later.";
				}
			}

			return new LorledorPasswordResult() { Code = code, Message = resultMessage };
		}

		/// <summary>
		/// Gets the number of users on the system, with optional filters provided.
		/// </summary>
		/// <param name="username">The username.</param>
		/// <param name="partialMatch">Whether to match exact or approximat</param>
		/// <returns>The number of users found.</returns>
		public int CountUsers(string username = null, bool partialMatch = false)
		{
			var items = this.expressUserService.GetUsers();

			if (!string.IsNullOrEmpty(username))
			{
				items = partialMatch ? items.Where(userItem => userItem.NameLogin.StartsWith(username)) : items.Where(userItem => userItem.NameLogin.Equals(username));
			}

			return items.Count();
		}

		/// <summary>
		/// Creates a user using the given object ILorledorUser.
		/// </summary>
		/// <param name="user">The user.</param>
		/// <returns>An ILorledorUser object describing the created user, or null if creation failed.</returns>
		public ILorledorUser Create(ILorledorUser user)
		{
			var convertedUser = user.ToConfigUser();
			convertedUser.PasswordLogin = GetEncryptedPassword(convertedUser.PasswordLogin);
			var created = this.expressUserService.Items.Add(convertedUser);
			ILorledorUser wrappedUser = null;

			if (created)
			{
				wrappedUser = new LorledorUser(convertedUser);
				var message = string.Format(Strings.LogUserAdded, wrappedUser.Name);
				this.expressLogService.Write(Logging.LogEntryType.Add, message);
			}

			return wrappedUser;
		}

		/// <summary>
		/// Deletes the given user.
		/// </summary>
		/// <param name="user">The user.</param>
		/// <returns>A boolean indicating whether the user was deleted.</returns>
		public bool Delete(ILorledorUser user)
		{
			bool deleted = false;

			if (user == null)
			{
				return deleted;
			}

			// Get user.
			var expressUser = this.expressUserService.Items.Item(user.Id);

			if (expressUser == null)
			{
				expressUser = this.expressUserService.Items.GetByLogin(user.Username);
			}

			if (expressUser == null)
			{
				return deleted;
			}

			// Remove user.
			deleted = this.expressUserService.Items.Remove(expressUser.UserID);

			if (deleted)
			{
				var message = string.Format(Strings.LogUserDeleted, expressUser.NameLogin);
				this.expressLogService.Write(Logging.LogEntryType.Delete, message);
			}

			return deleted;
		}

		/// <summary>
		/// Attempts to retrieve a user with the given id or username.
		/// </summary>
		/// <param name="id">The id of the desired user, or null.</param>
		/// <param name="username">The username of the desired user, or null.</param>
		/// <returns>An object describing the desired user, or null if user could not be found.</returns>
		public ILorledorUser FindUser(int? id, string username = null)
		{
			ILorledorUser user = null;

			if (id != null)
			{
				var configUser = this.expressUserService.Items.Item((int)id);
				if (configUser != null)
				{
					user = new LorledorUser(configUser);
				}
			}
			else if (!string.IsNullOrEmpty(username))
			{
				var configUser = this.expressUserService.Items.GetByLogin(username);
				if (configUser != null)
				{
					user = new LorledorUser(configUser);
				}
			}

			return user;
		}

		/// <summary>
		/// Gets a list of users on the system, with optional filters provided.
		/// </summary>
		/// <param name="username">The username.</param>
		/// <param name="partialMatch">Whether to match exact or approximat</param>
		/// <param name="page">Index of the page of results, 1 by default.</param>
		/// <param name="pageSize">Indicates with how many results each database call will be made, default -1 to retrieve all in a single call.</param>
		/// <param name="descOrder">Specifies whether the results should be in descendant or ascendant order, ascendant by default.</param>
		/// <returns>The list of users found.</returns>
		public ILorledorUser[] FindUsers(string username = null, bool partialMatch = false, int page = 1, int pageSize = -1, bool descOrder = false)
		{
			var items = this.expressUserService.GetUsers();

			if (!string.IsNullOrEmpty(username))
			{
				items = partialMatch ? items.Where(userItem => userItem.NameLogin.StartsWith(username)) : items.Where(userItem => userItem.NameLogin.Equals(username));
			}

			items = descOrder ? items.OrderByDescending(userItem => userItem.NameLogin) : items.OrderBy(userItem => userItem.NameLogin);

			// Page size is only considered if its a valid value.
			if (pageSize > 0)
			{
				items = items.Skip(pageSize * (page - 1)).Take(pageSize);
			}

			var wrappedItems = items.Select(userItem => new LorledorUser(userItem));
			return wrappedItems.ToArray<ILorledorUser>();
		}

		/// <summary>
		/// Gets the default user.
		/// </summary>
		/// <returns>The default user if login is disabled, otherwise null.</returns>
		public ILorledorUser GetDefaultUser()
		{
			if (configService.GetSystemConfiguration().LoginEnable)
			{
				return null;
			}

			return FindUser(this.expressUserService.GodUserID);
		}

		/// <summary>
		/// Gets the encrypted password for the given password.
		/// </summary>
		/// <param name="password">The password.</param>
		/// <returns>The encrypted password.</returns>
		public string GetEncryptedPassword(string password)
		{
			if (password == null)
			{
				return null;
			}

			return this.expressUserService.EncryptPassword(password);
		}

		/// <summary>
		/// Determines whether the given user has permission to perform the action given.
		/// </summary>
		/// <param name="action">The user action.</param>
		/// <param name="user">The user.</param>
		/// <returns>A boolean indicating whether the user has permission to perform the requested action.</returns>
		public bool HasPermission(UserAction action, ILorledorUser user)
		{
			bool hasPermission = false;

			// Acknowledging alarms needs PowerUser authority, as in the client.
			if (user != null && action == UserAction.AcknowledgeAlarm)
			{
				hasPermission = user.Level >= LorledorUserLevel.PowerUser;
			}

			return hasPermission;
		}

		/// <summary>
		/// Updates the user with the given user.
		/// </summary>
		/// <param name="user">The updated user information.</param>
		/// <returns>A boolean indicating whether the user was updated.</returns>
		public bool Update(ILorledorUser user)
		{
			// Check if update is valid.
			bool modified = false;

			if (user == null)
			{
				return modified;
			}

			// Get user.
			var configUser = this.expressUserService.Items.Item(user.Id);
			var oldConfigUser = (Security.ConfigUser)configUser?.Clone();

			if (configUser == null)
			{
				return modified;
			}

			// Apply updates.
			ApplyUserUpdates(user, configUser);

			if (this.expressUserService.Update(configUser.UserID))
			{
				this.expressUserService.LogChanges(configUser, oldConfigUser);
				modified = true;
			}

			return modified;
		}

		/// <summary>
		/// Attempts to login using the provided credentials, or based an a provided token.
		/// </summary>
		/// <param name="username">The username.</param>
		/// <param name="password">The password.</param>
		/// <param name="token">The token to extend the login, to be used instead of the username and password combination..</param>
		/// <param name="attempt">The login attempt number.</param>
		/// <returns>A LorledorAuthorizationResult object describing the authorization results.</returns>
		public LorledorAuthorizationResult Login(string username = null, string password = null, string token = null, int attempt = 0)
		{
			var authResult = new LorledorAuthorizationResult();
			Security.ConfigUser configUser = null;
			bool extendingSession = false;

			// If a token is provided, login is achieved via extending the given token's session.
			// Otherwise searches for the given username, password combination.
			if (!string.IsNullOrEmpty(token))
			{
				var tokenPayload = this.cipherService.GetTokenPayload(token, true);
				extendingSession = tokenPayload != null;
				configUser = tokenPayload != null ? this.expressUserService.Items.Item(tokenPayload.Id) : null;
			}
			else
			{
				configUser = this.expressUserService.Items.GetByLogin(username);
			}

			var systemConfig = this.configService.GetSystemConfiguration();

			// Check for too many retry attempts.
			if ((username != null || password != null) && (attempt > systemConfig.UserLoginMaxAttempts))
			{
				return this.ProcessFailedLoginAttempt(authResult, attempt, configUser?.NameLogin);
			}

			// Searches for the authenticity of login and password parameters.
			if (configUser == null)
			{
				authResult.ErrorCode = LorledorAuthorizationErrorCode.UsernameFailure;
				authResult.ErrorMessage = Strings.ErrorLoginInvalid;

				// Process failed login attempt for username, password combination.
				if (username != null || password != null)
				{
					authResult = this.ProcessFailedLoginAttempt(authResult, attempt);
				}

				return authResult;
			}

			// If we reach code here, at this point we can determine the username is valid.
			if (!configUser.Enabled)
			{
				authResult.ErrorCode = LorledorAuthorizationErrorCode.UserDisabled;
				authResult.ErrorMessage = Strings.ErrorLoginInvalid;
				return authResult;
			}

			var login = systemConfig.LoginEnable;
			if (string.IsNullOrEmpty(token) && login)
			{
				configUser = this.expressUserService.Items.GetByLogin(username, GetEncryptedPassword(password));

				if (configUser == null)
				{
					authResult.ErrorCode = LorledorAuthorizationErrorCode.PasswordFailure;
					authResult.ErrorMessage = Strings.ErrorLoginInvalid;

					// Process failed login attempt for username, password combination.
					return ProcessFailedLoginAttempt(authResult, attempt);
				}
			}

			// Generate authorization result with user.
			authResult.User = new LorledorUser(configUser);

			// Check whether there is a need for changing password.
			// If passwords are disabled for this user, or if login is disabled, return success.
			if (!configUser.PasswordEnabled || !login)
			{
				authResult.Token = this.cipherService.CreateToken(authResult.User, GetLogoutTime(authResult.User));
				authResult.Success = true;

				// Create Log entry only if login is enabled and user is not extending a token.
				if (login && !extendingSession)
				{
					this.expressLogService.Write(authResult.User.Name, Logging.LogEntryType.Login, "Remote Login");
				}

				return authResult;
			}

			// Check whether the password must be changed on login.
			if (configUser.PasswordChangeOnLogin)
			{
				authResult.PasswordChangeRequired = true;
				authResult.ErrorCode = LorledorAuthorizationErrorCode.PasswordChangeRequired;
				authResult.ErrorMessage = Strings.LoginPasswordMustChangeOnLogin;
				return authResult;
			}

			// Check whether the password has expired.
			if (configUser.PasswordExpires > 0)
			{
				DateTime expirationDate = configUser.PasswordModifyDate.AddDays(Convert.ToDouble(configUser.PasswordExpires));

				if (DateTime.Compare(DateTime.Now, expirationDate) >= 0)
				{
					authResult.PasswordChangeRequired = true;
					authResult.ErrorCode = LorledorAuthorizationErrorCode.PasswordExpired;
					authResult.ErrorMessage = Strings.LoginPasswordHasExpired;
					return authResult;
				}
			}

			authResult.Token = this.cipherService.CreateToken(authResult.User, GetLogoutTime(authResult.User));
			authResult.Success = true;

			// Create Log entry only if login is enabled and user is not extending a token.
			if (login && !extendingSession)
			{
				this.expressLogService.Write(authResult.User.Name, Logging.LogEntryType.Login, "Remote Login");
			}

			return authResult;
		}

		/// <summary>
		/// Logout for the given user.
		/// </summary>
		/// <param name="user">The user.</param>
		/// <returns>A LorledorAuthorizationResult object describing the authorization results, with a new token valid for the default user.</returns>
		public LorledorAuthorizationResult Logout(ILorledorUser user = null)
		{
			var systemConfig = this.configService.GetSystemConfiguration();

			// Create Log entry only if login is enabled.
			if (systemConfig.LoginEnable && user != null)
			{
				this.expressLogService.Write(user.Name, Logging.LogEntryType.Logout, "Remote Logout");
			}

			user = GetDefaultUser();
			return new LorledorAuthorizationResult()
			{
				Success = true,
				Token = user != null ? this.cipherService.CreateToken(user, this.GetLogoutTime(user)) : null,
				User = user
			};
		}

		/// <summary>
		/// Determines whether the provided token is still valid.
		/// </summary>
		/// <param name="userToken">The string user token.</param>
		/// <returns>True if token is still valid, false otherwise.</returns>
		public bool TokenIsValid(string userToken)
		{
			if (string.IsNullOrEmpty(userToken))
			{
				return false;
			}

			return this.cipherService.GetTokenPayload(userToken, true) != null;
		}

		/// <summary>
		/// Validates a user's login details.
		/// </summary>
		/// <param name="username">The username.</param>
		/// <param name="password">The password.</param>
		/// <returns>A LorledorAuthorizationResult object describing the authorization results.</returns>
		[Obsolete("Method is obsolete, please use Login instead")]
		public LorledorAuthorizationResult ValidateUser(string username, string password)
		{
			return Login(username, password);
		}

		/// <summary>
		/// Processes the failed login attempt.
		/// </summary>
		/// <param name="authResult">An auth result.</param>
		/// <param name="attempt">The login attempt number.</param>
		/// <param name="username">The username, optional.</param>
		/// <returns>A new authorization result with login attempts incremented.</returns>
		protected LorledorAuthorizationResult ProcessFailedLoginAttempt(LorledorAuthorizationResult authResult, int attempt, string username = null)
		{
			var result = authResult;
			result.Attempt = attempt = attempt >= int.MaxValue ? attempt : ++attempt;

			var systemConfig = this.configService.GetSystemConfiguration();

			if (authResult.Attempt > systemConfig.UserLoginMaxAttempts)
			{
				authResult.ErrorCode = LorledorAuthorizationErrorCode.TooManyAttempts;
				authResult.ErrorMessage = Strings.ErrorLoginTooManyAttempts;
				this.expressLogService.Write(authResult.User?.Username ?? username ?? "Unknown", Logging.LogEntryType.Alert, Strings.LogLoginMaxRetriesExceeded);
			}

			return authResult;
		}

		/// <summary>
		/// Gets the password result message.
		/// </summary>
		/// <param name="code">The password operation response code.</param>
		/// <returns>The string version of the password operation response code, or null</returns>
		protected string GetPasswordResultMessage(LorledorPasswordCode code)
		{
			string result = null;

			var systemConfig = this.configService.GetSystemConfiguration();

			switch (code)
			{
				case LorledorPasswordCode.InvalidCharacters:
				result = "Invalid Password: A password may only contain letters, numbers, and underscores.";
				break;

				case LorledorPasswordCode.InvalidLogin:
				result = "Invalid Login.";
				break;

				case LorledorPasswordCode.PasswordNotChanged:
				result = "Entered password is the same as your last password.\r\n" + "Please enter a different password.";
				break;

				case LorledorPasswordCode.PasswordMisMatch:
				result = "Entered password does not match confirmation field.\r\n" + "Please re-enter your password.";
				break;

				case LorledorPasswordCode.PasswordTooLong:
				result = "Password can only contain upto " + systemConfig.UserPasswordMaxLength + " characters.";
				break;

				case LorledorPasswordCode.PasswordTooShort:
				result = "Password must contain " + systemConfig.UserPasswordMinLength + " or more characters.";
				break;

				case LorledorPasswordCode.Success:
				result = "Password changed.";
				break;
			}

			return result;
		}

		/// <summary>
		/// Gets the logout time.
		/// </summary>
		/// <param name="user">The user.</param>
		/// <returns>The logout time or null.</returns>
		protected int? GetLogoutTime(ILorledorUser user)
		{
			int? result = null;

			if (user != null)
			{
				result = user.AutoLogoutTime;
			}

			return result;
		}

		/// <summary>
		/// Called when a user has been added within the express system.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">Positional arguments passed by the raised event.</param>
		protected virtual void OnExpressAddedUser(object sender, Security.EventArgsUser e)
		{
			ILorledorUser user = new LorledorUser(e.User);
			Task.Factory.StartNew(() =>
			{
				OnUserAdded(new UserEventArgs(user));
			});
		}

		/// <summary>
		/// Called when a user has been modified within the express system.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">Positional arguments passed by the raised event.</param>
		protected virtual void OnExpressModifiedUser(object sender, Security.EventArgsUser e)
		{
			ILorledorUser user = new LorledorUser(e.User);
			Task.Factory.StartNew(() =>
			{
				OnUserModified(new UserEventArgs(user));
			});
		}

		/// <summary>
		/// Called when a user has been removed within the express system.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">Positional arguments passed by the raised event.</param>
		protected virtual void OnExpressRemovedUser(object sender, Security.EventArgsUser e)
		{
			ILorledorUser user = new LorledorUser(e.User);
			Task.Factory.StartNew(() =>
			{
				OnUserRemoved(new UserEventArgs(user));
			});
		}

		/// <summary>
		/// Invoked when a user has been added.
		/// </summary>
		/// <param name="e">Positional arguments passed by the raised event.</param>
		protected virtual void OnUserAdded(UserEventArgs e)
		{
			UserAdded?.Invoke(this, e);
		}

		/// <summary>
		/// Invoked when a user has been modified.
		/// </summary>
		/// <param name="e">Positional arguments passed by the raised event.</param>
		protected virtual void OnUserModified(UserEventArgs e)
		{
			UserModified?.Invoke(this, e);
		}

		/// <summary>
		/// Invoked when a user has been removed.
		/// </summary>
		/// <param name="e">Positional arguments passed by the raised event.</param>
		protected virtual void OnUserRemoved(UserEventArgs e)
		{
			UserRemoved?.Invoke(this, e);
		}

		/// <summary>
		/// Applies the user updates to the user to be updated.
		/// </summary>
		/// <param name="user">The updated user.</param>
		/// <param name="userToUpdate">The user to update.</param>
		protected void ApplyUserUpdates(ILorledorUser user, Security.ConfigUser userToUpdate)
		{
			userToUpdate.Authority = LorledorUser.GetConfigUserAuthority(user.Level);
			userToUpdate.AutoLogoutTime = user.AutoLogoutTime;
			userToUpdate.Description = user.Description;
			userToUpdate.Enabled = user.Enabled;
			userToUpdate.IsNew = user.IsNew;
			userToUpdate.NameFull = user.Name;
			userToUpdate.NameLogin = user.Username;
			userToUpdate.PasswordChangeOnLogin = user.PasswordChangeRequired;
			userToUpdate.PasswordEnabled = user.PasswordEnabled;
			userToUpdate.PasswordExpires = user.PasswordExpires;

			// Save new password if password has changed.
			if (userToUpdate.PasswordLogin != user.Password)
			{
				userToUpdate.PasswordLogin = GetEncryptedPassword(user.Password);
				userToUpdate.PasswordModifyDate = DateTime.Now;
			}

			userToUpdate.WasModified = true;
		}
	}
}
