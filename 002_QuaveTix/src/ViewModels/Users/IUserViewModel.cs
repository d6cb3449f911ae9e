namespace QuaveTix.ViewModels.Users
{
	/// <summary>
	/// Interface for User types (used by Factory pattern)
	/// </summary>
	public interface IUserViewModel
	{
		/// <summary>
		/// Null when the user has no number assigned yet.
		/// </summary>
		int?   UserNumber      { get; }
		string    AccountType     { get; }
		string    Username        { get; }
		bool      IsLocalAdmin    { get; }
		bool      IsLoggedInUser  { get; set; }
		string    Password        { get; set; }
		string    PasswordConfirmation { get; set; }

		/// <summary>
		/// Returns whether the password was accepted; updateSalt also replaces the stored salt.
		/// </summary>
		bool SetPassword(string newPassword, bool updateSalt = false);
	}
}
