using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.Authentication
{
	/// <summary>
	/// Creates and reads login tokens.
	/// </summary>
	public interface ICipherService
	{
		/// <summary>
		/// Creates a token for login purposes.
		/// </summary>
		/// <param name="user">The user to create the token for.</param>
		/// <param name="expiryMinutes">The number of minutes the token will remain valid. If provided the value will override the current configured duration.</param>
		/// <returns>Returns the token.</returns>
		string CreateToken(ILorledorUser user, int? expiryMinutes = null);

		/// <summary>
		///     Decodes the token payload.
		/// </summary>
		/// <param name="token">The token to decode</param>
		/// <param name="verify">Make sure it's valid</param>
		LorledorTokenPayload GetTokenPayload(string token, bool verify);

		/// <summary>
		/// Updates the options used when creating a new token.
		/// </summary>
		/// <param name="expiryMinutes">Leave null to use the default expiration duration (in minutes).</param>
		/// <param name="audience">Leave null to use the default audience.</param>
		/// <param name="issuer">Leave null to use the default issuer.</param>
		void UpdateTokenOptions(int? expiryMinutes = null, string audience = null, string issuer = null);
	}
}
