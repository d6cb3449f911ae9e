/*
 * Tests of the login, token and password-change rules, run against the shared web server fixture's
 * static services, which the static import of DortaTraWebServer brings in. Each test adds its own
 * users through the fixture. WithLoginEnabled turns the login_enable property on only while its
 * checks run. The tests then assert on the error codes and attempt counts that the user service
 * returns. The websocket test drives the per-socket attempt count through
 * WebSocketClient.HandleClientRequest and rewinds its private failure time by reflection, so it
 * does not have to wait. The token test builds its own CipherService objects and encodes one
 * expired token by hand with the JWT library.
 */
using System;
using System.Reflection;
using DortaTra.Database.Properties;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using DortaTra.WebServer.ExpressWrapper.Services.Authentication;
using DortaTra.WebServer.WebSockets;
using JWT;
using JWT.Algorithms;
using JWT.Serializers;
using Newtonsoft.Json.Linq;
using Security;
using Xunit;
using static DortaTra.WebServer.DortaTraWebServer;

namespace DortaTra.WebServer.Tests
{
    /// <summary>
    /// Joins the WebServer collection, so this class shares the one WebServerFixture and runs in
    /// turn with the other classes that change the same static services and properties.
    /// </summary>
    [Collection("WebServer")]
    public class AuthenticationTests
    {
        /// <summary>
        /// The fixture is asked for only so that xUnit builds the server before these tests run;
        /// the tests reach it through the static services, not through this parameter.
        /// </summary>
        public AuthenticationTests(WebServerFixture server) { }

        /// <summary>
        /// Seconds since the Unix epoch in UTC, the unit of a token's exp claim; the expiry checks
        /// compare exp with this, allowing about five seconds either way.
        /// </summary>
        static double NowSeconds => (DateTime.UtcNow - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds;

        /// <summary>
        /// Sets login_enable to true for the given checks and back to false afterwards, even when
        /// an assertion throws, so the shared property stays off for every other test.
        /// </summary>
        static void WithLoginEnabled(Action test)
        {
            PropertyManager.Set("login_enable", true);
            try { test(); }
            finally { PropertyManager.Set("login_enable", false); }
        }

        [Fact]
        public void LoginChecksAttemptsNameEnabledPasswordThenChangeAndExpiry()
        {
            // Four users, one for each branch: a normal one, a disabled one, one that must change
            // its password, and one whose password lasts a day but was last changed three days
            // ago.
            WebServerFixture.AddUser("good", UserAuthorities.User, "Good123");
            WebServerFixture.AddUser("off", UserAuthorities.User, "Off123", enabled: false);
            WebServerFixture.AddUser("change", UserAuthorities.User, "Change123", changeOnLogin: true);
            WebServerFixture.AddUser("expired", UserAuthorities.User, "Exp123", expiresDays: 1, modified: DateTime.Now.AddDays(-3));

            WithLoginEnabled(() =>
            {
                // The last argument is the count of earlier failed attempts; an unknown name with
                // a count of 0 gives UsernameFailure and reports Attempt as the count plus one,
                // here 1.
                var unknown = userService.Login("nobody", "x", null, 0);
                Assert.Equal(LorledorAuthorizationErrorCode.UsernameFailure, unknown.ErrorCode);
                Assert.Equal(1, unknown.Attempt);
                // More than two attempts: refused before the name or the password is looked at.
                Assert.Equal(LorledorAuthorizationErrorCode.TooManyAttempts, userService.Login("nobody", "x", null, 2).ErrorCode);
                // Counts of 2 and 3 are both refused, even with the right password, so the third
                // try after two failures is turned away whatever the credentials are.
                Assert.Equal(LorledorAuthorizationErrorCode.TooManyAttempts, userService.Login("good", "Good123", null, 3).ErrorCode);
                // A disabled user is refused before the password check.
                Assert.Equal(LorledorAuthorizationErrorCode.UserDisabled, userService.Login("off", "wrong", null, 0).ErrorCode);
                // A wrong password also reports Attempt as the count passed in plus one: 0 + 1 =
                // 1.
                var wrong = userService.Login("good", "wrong", null, 0);
                Assert.Equal(LorledorAuthorizationErrorCode.PasswordFailure, wrong.ErrorCode);
                Assert.Equal(1, wrong.Attempt);
                // The password is checked before the change and expiry rules, which give no token.
                Assert.Equal(LorledorAuthorizationErrorCode.PasswordFailure, userService.Login("change", "wrong", null, 0).ErrorCode);
                var change = userService.Login("change", "Change123", null, 0);
                Assert.Equal(LorledorAuthorizationErrorCode.PasswordChangeRequired, change.ErrorCode);
                // Besides the error code, the result has its PasswordChangeRequired flag set, and
                // no token is issued.
                Assert.True(change.PasswordChangeRequired);
                Assert.Null(change.Token);
                // Allowed 1 day, changed 3 days ago, so even the right password gives
                // PasswordExpired.
                Assert.Equal(LorledorAuthorizationErrorCode.PasswordExpired, userService.Login("expired", "Exp123", null, 0).ErrorCode);

                var good = userService.Login("good", "Good123", null, 0);
                Assert.True(good.Success);
                Assert.Null(good.ErrorCode);
                Assert.True(userService.TokenIsValid(good.Token));
                // A token logs in again without name and password; a bad one finds no user.
                Assert.Equal("good", userService.Login(null, null, good.Token, 0).User.Username);
                var badToken = userService.Login(null, null, "not.a.token", 0);
                Assert.Equal(LorledorAuthorizationErrorCode.UsernameFailure, badToken.ErrorCode);
                // Unlike a failed name, a failed token leaves Attempt at 0 rather than the count
                // plus one.
                Assert.Equal(0, badToken.Attempt);
            });

            // With login disabled, the password and the change and expiry rules are not applied.
            Assert.True(userService.Login("expired", "wrong", null, 0).Success);
        }

        [Fact]
        public void AttemptsCountPerSocketAndResetTwoMinutesAfterTooManyAttempts()
        {
            WebServerFixture.AddUser("tries", UserAuthorities.User, "Tries123");
            // Built with a null socket and the server's static services, so HandleClientRequest
            // can be called with no network connection; each client keeps its own failure count.
            var client = new WebSocketClient(null, express, userService, configService, cipherService);
            // Sends a Login command with the given password and casts the reply to the result; the
            // caller passes no attempt count, so the client supplies it.
            Func<string, LorledorAuthorizationResult> login = password => (LorledorAuthorizationResult)client.HandleClientRequest(
                LorledorCommands.Login, JObject.FromObject(new { username = "tries", password }));

            WithLoginEnabled(() =>
            {
                // First wrong password gives Attempt 1, the second still gives PasswordFailure,
                // and the third try is refused with TooManyAttempts before its password is
                // checked.
                Assert.Equal(1, login("a").Attempt);
                Assert.Equal(LorledorAuthorizationErrorCode.PasswordFailure, login("b").ErrorCode);
                Assert.Equal(LorledorAuthorizationErrorCode.TooManyAttempts, login("c").ErrorCode);
                // Locked out, even with the right password, until two minutes have passed.
                Assert.Equal(LorledorAuthorizationErrorCode.TooManyAttempts, login("Tries123").ErrorCode);
                // Another socket has its own count.
                var other = new WebSocketClient(null, express, userService, configService, cipherService);
                Assert.True(((LorledorAuthorizationResult)other.HandleClientRequest(LorledorCommands.Login, JObject.FromObject(new { username = "tries", password = "Tries123" }))).Success);

                // Sets the private lastFailedLogin to 121 seconds ago, just past the two-minute
                // lockout, instead of waiting; if the field is renamed, GetField returns null and
                // the SetValue call throws.
                typeof(WebSocketClient).GetField("lastFailedLogin", BindingFlags.NonPublic | BindingFlags.Instance)
                    .SetValue(client, (DateTime?)DateTime.Now.AddSeconds(-121));
                var after = login("Tries123");
                Assert.True(after.Success);
                // A successful login through the client also marks that socket as authorized.
                Assert.True(client.IsAuthorized());
            });
        }

        [Fact]
        public void TokensExpireAsSetPerCallOrByDefaultAndExpiredOrAlteredTokensFailVerification()
        {
            var user = new LorledorUser { Id = 5, Level = LorledorUserLevel.Admin };
            // Given a key and 1; the first token's exp lies about 60 seconds ahead, so this
            // default counts in minutes.
            var cipher = new CipherService("test-secret", 1);

            // Passing true checks the signature and the expiry; the payload carries the user's Id
            // and level.
            var payload = cipher.GetTokenPayload(cipher.CreateToken(user), true);
            Assert.Equal(5, payload.Id);
            Assert.Equal(LorledorUserLevel.Admin, payload.UserLevel);
            Assert.InRange(payload.exp.Value, NowSeconds + 55, NowSeconds + 65);
            // The per-call value beats the default; below 1 means no expiry.
            Assert.InRange(cipher.GetTokenPayload(cipher.CreateToken(user, 5), true).exp.Value, NowSeconds + 295, NowSeconds + 305);
            Assert.Null(cipher.GetTokenPayload(cipher.CreateToken(user, 0), true).exp);
            // Changes the default for tokens made afterwards: 0 means they no longer expire.
            cipher.UpdateTokenOptions(0);
            Assert.Null(cipher.GetTokenPayload(cipher.CreateToken(user), true).exp);

            // Signed with the same key and HMAC-SHA256 directly through the JWT library, with exp
            // 10 seconds in the past, to test the expiry check without waiting.
            string expired = new JwtEncoder(new HMACSHA256Algorithm(), new JsonNetSerializer(), new JwtBase64UrlEncoder())
                .Encode(new LorledorTokenPayload { Id = 5, exp = Math.Round(NowSeconds - 10) }, "test-secret");
            // With checks on, the expired token yields null; passing false skips the checks and
            // still returns its payload.
            Assert.Null(cipher.GetTokenPayload(expired, true));
            Assert.Equal(5, cipher.GetTokenPayload(expired, false).Id);
            // A service with a different key fails the signature check and returns null.
            Assert.Null(new CipherService("other-secret").GetTokenPayload(cipher.CreateToken(user), true));

            // A login's token lasts the user's automatic logout time (10 minutes by default).
            WebServerFixture.AddUser("timed", UserAuthorities.User, "Timed123");
            var login = userService.Login("timed", "Timed123", null, 0);
            // cipherService here is the server's static instance, not the local one, so the
            // UpdateTokenOptions(0) call above does not affect it; 10 minutes gives about now +
            // 600 seconds.
            Assert.InRange(cipherService.GetTokenPayload(login.Token, true).exp.Value, NowSeconds + 595, NowSeconds + 605);
        }

        [Fact]
        public void ChangePasswordGivesTheLastFailingCheckAndStoresTheNewPassword()
        {
            WebServerFixture.AddUser("cp", UserAuthorities.User, "Old123", changeOnLogin: true);
            WithLoginEnabled(() =>
            {
                // A wrong old password with a valid, matching new pair gives InvalidLogin.
                Assert.Equal(LorledorPasswordCode.InvalidLogin, userService.ChangePassword("cp", "wrong", "New123", "New123").Code);
                // The character check, which also checks the length, comes after the login and
                // length checks and wins over them.
                Assert.Equal(LorledorPasswordCode.InvalidCharacters, userService.ChangePassword("cp", "wrong", "N1", "N1").Code);
                // 33 characters is too long, yet the code is InvalidCharacters, not a separate
                // length code.
                Assert.Equal(LorledorPasswordCode.InvalidCharacters, userService.ChangePassword("cp", "Old123", new string('a', 33), new string('a', 33)).Code);
                // A well-formed new password with a different confirmation gives PasswordMisMatch.
                Assert.Equal(LorledorPasswordCode.PasswordMisMatch, userService.ChangePassword("cp", "Old123", "New123", "New124").Code);
                // With both a space and a mismatch, InvalidCharacters is returned, so the
                // character check comes after the match check.
                Assert.Equal(LorledorPasswordCode.InvalidCharacters, userService.ChangePassword("cp", "Old123", "New 123", "Other").Code);
                // Setting the same password again gives PasswordNotChanged.
                Assert.Equal(LorledorPasswordCode.PasswordNotChanged, userService.ChangePassword("cp", "Old123", "Old123", "Old123").Code);
                Assert.Equal(LorledorPasswordCode.Success, userService.ChangePassword("cp", "Old123", "New123", "New123").Code);

                // The change-on-login flag is cleared with the change.
                Assert.True(userService.Login("cp", "New123", null, 0).Success);
                // The old password now fails, so the new one was stored.
                Assert.Equal(LorledorAuthorizationErrorCode.PasswordFailure, userService.Login("cp", "Old123", null, 0).ErrorCode);
            });
        }
    }
}
