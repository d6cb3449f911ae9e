/*
 * Issues and reads HMAC-signed JWTs that carry a user's id and level. CreateToken builds the
 * claims through CreatePayload, which takes audience and issuer from the fields and the expiry
 * from GetExpirySeconds. GetTokenPayload decodes through GetPayload and turns every failure into
 * null. UpdateTokenOptions changes the shared fields, so later tokens pick up the new values.
 */
using System;
using JWT;
using JWT.Algorithms;
using JWT.Serializers;
using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.Authentication
{
  public class CipherService : ICipherService
  {
    protected string audience;
    protected int? expiryMinutes;
    protected string issuer;
    protected string secret;
    protected JwtHashAlgorithm encoding;

    public CipherService(string secret = "CIPHER_SECRET_PLACEHOLDER", int? expiryMinutes = 1, string audience = null, string issuer = null)
    {
      this.audience = audience;
      this.expiryMinutes = expiryMinutes;
      this.issuer = issuer;
      this.secret = secret;
    }

    public string CreateToken(ILorledorUser user, int? expiryMinutes = null)
    {
      string token = null;

      if (user != null)
      {
        token = new JwtEncoder(new HMACSHAAlgorithmFactory().Create(this.encoding), new JsonNetSerializer(), new JwtBase64UrlEncoder()).Encode(CreatePayload(user.Id, user.Level, expiryMinutes), this.secret);
      }

      return token;
    }

    /// <summary>
    /// Null comes back for a null token, a bad signature or any other decode error, so callers
    /// can't tell these cases apart.
    /// </summary>
    public LorledorTokenPayload GetTokenPayload(string token, bool verify)
    {
      try
      {
        return GetPayload(token, verify);
      }
      catch (SignatureVerificationException)
      {

      }
      catch (Exception)
      {

      }

      return null;
    }

    public void UpdateTokenOptions(int? expiryMinutes = null, string audience = null, string issuer = null)
    {
      if (expiryMinutes.HasValue)
      {
        // An expiry below 1 clears the default, so tokens created without an explicit expiry then
        // get no exp claim. A null argument leaves the current default alone.
        this.expiryMinutes = (expiryMinutes.Value >= 1) ? expiryMinutes : null;
      }

      // A null argument keeps the current audience or issuer, so neither can be cleared here.
      this.audience = (audience != null) ? audience : this.audience;
      this.issuer = (issuer != null) ? issuer : this.issuer;
    }

    protected LorledorTokenPayload CreatePayload(int id, LorledorUserLevel level, int? expiryMinutes = null)
    {
      LorledorTokenPayload payload = new LorledorTokenPayload()
      {
        aud = this.audience,
        Id = id,
        iss = this.issuer,
        UserLevel = level,
      };

      var expiry = GetExpirySeconds(null, expiryMinutes);
      if (expiry.HasValue)
      {
        payload.exp = expiry;
      }

      return payload;
    }

    protected double? GetExpirySeconds(DateTime? time = null, int? expiryMinutes = null)
    {
      // No expiry applies when the explicit value is below 1, or when no explicit value is given
      // and the default is null or below 1. An explicit value always overrides the default.
      if ((expiryMinutes.HasValue && expiryMinutes.Value < 1) || (!expiryMinutes.HasValue && (!this.expiryMinutes.HasValue || this.expiryMinutes.Value < 1)))
      {
        return null;
      }

      expiryMinutes = (expiryMinutes.HasValue) ? expiryMinutes : this.expiryMinutes;
      if (!time.HasValue)
      {
        time = DateTime.UtcNow;
      }

      DateTime _epoch = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
      // exp is whole seconds since the Unix epoch. For example, time 1970-01-01 00:00 UTC with 5
      // minutes gives 300.
      return Math.Round((time.Value.AddMinutes(expiryMinutes.Value) - _epoch).TotalSeconds);
    }

    protected LorledorTokenPayload GetPayload(string token, bool verify)
    {
      if (token == null)
      {
        return null;
      }

      // With verify set, the decoder checks the signature against the secret and the exp claim
      // against UTC now. A failure throws, and GetTokenPayload catches it.
      return new JwtDecoder(new JsonNetSerializer(), new JwtValidator(new JsonNetSerializer(), new UtcDateTimeProvider()), new JwtBase64UrlEncoder()).DecodeToObject<LorledorTokenPayload>(token, this.secret, verify);
    }
  }
}
