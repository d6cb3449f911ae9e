/*
 * Holds one user's account settings as a Config subclass. Every setter compares the incoming
 * value, after any normalizing, with the stored one and sets WasModified only on a real change.
 * String setters turn null into an empty string, and four of them truncate to their Max* constant.
 * PasswordExpires and AutoLogoutTime clamp negatives to 0. Identity is the UserID alone, because
 * Equals and GetHashCode ignore every other field.
 */
using System;

namespace Security
{
   public class ConfigUser : DortaTra.Core.Config
   {
      public ConfigUser()
      {
         //Initialize member vars
         m_iUserID = InvalidUserID;
         m_bEnabled = true;
         m_sNameLogin = string.Empty;
         m_sNameFull = string.Empty;
         m_sDescription = string.Empty;
         m_typeAuthority = UserAuthorities.User;
         // New accounts start with a password required and a password change forced at the next
         // login.
         m_bPasswordEnabled = true;
         m_bPasswordChangeOnLogin = true;
         m_sPasswordLogin = string.Empty;
         m_dtPasswordModifyDate = DateTime.MinValue;
         m_iPasswordExpires = 0;
         // The default auto-logout value is 10, and the setter allows nothing below 0.
         m_iAutoLogoutTime = 10;
         m_emailNotificationEnabled = false;
         m_smsNotificationEnabled = false;
         m_emailAddress = string.Empty;
         m_phoneNumber = string.Empty;
      }


      //Public Constants
      public const int MinLoginNameLength = 3;
      public const int MaxLoginNameLength = 32;
      public const int MinFullNameLength = 3;
      public const int MaxFullNameLength = 64;
      public const int MaxDescriptionLength = 64;
      public const int MinPasswordLength = 6;
      public const int MaxPasswordLength = 32;
      public const int MinEmailAddressLength = 6;
      public const int MinPhoneNumberLength = 10;
      public const int MaxPhoneNumberLength = 15;
      public const int MaxEmailPasswordLength = 256;   // 256 characters or 2048 bits
      public const int InvalidUserID = -1;


      //Public Properties
      public int UserID
      {
         get { return m_iUserID; }
         set
         {
            if (m_iUserID != value)
            {
               m_iUserID = value;
               WasModified = true;
            }
         }
      }

      public bool Enabled
      {
         get { return m_bEnabled; }
         set
         {
            if (m_bEnabled != value)
            {
               m_bEnabled = value;
               WasModified = true;
            }
         }
      }

      public string NameLogin
      {
         get { return m_sNameLogin; }
         set
         {
            if (value == null)
               value = string.Empty;
            else if (value.Length > MaxLoginNameLength)
               value = value.Substring(0, MaxLoginNameLength);
            // string.Equals here is ordinal and case-sensitive, so changing only the letter case
            // still counts as a modification.
            if (!(m_sNameLogin.Equals(value)))
            {
               m_sNameLogin = value;
               WasModified = true;
            }
         }
      }

      public string NameFull
      {
         get { return m_sNameFull; }
         set
         {
            if (value == null)
               value = string.Empty;
            else if (value.Length > MaxFullNameLength)
               value = value.Substring(0, MaxFullNameLength);
            if (!(m_sNameFull.Equals(value)))
            {
               m_sNameFull = value;
               WasModified = true;
            }
         }
      }

      public string Description
      {
         get { return m_sDescription; }
         set
         {
            if (value == null)
               value = string.Empty;
            else if (value.Length > MaxDescriptionLength)
               value = value.Substring(0, MaxDescriptionLength);
            if (!(m_sDescription.Equals(value)))
            {
               m_sDescription = value;
               WasModified = true;
            }
         }
      }

      public UserAuthority Authority
      {
         get { return m_typeAuthority; }
         set
         {
            // UserAuthority.Equals compares only the authority IDs.
            if (!(m_typeAuthority.Equals(value)))
            {
               m_typeAuthority = value;
               WasModified = true;
            }
         }
      }

      public bool PasswordEnabled
      {
         get { return m_bPasswordEnabled; }
         set
         {
            if (m_bPasswordEnabled != value)
            {
               m_bPasswordEnabled = value;
               WasModified = true;
            }
         }
      }

      public bool PasswordChangeOnLogin
      {
         get { return m_bPasswordChangeOnLogin; }
         set
         {
            if (m_bPasswordChangeOnLogin != value)
            {
               m_bPasswordChangeOnLogin = value;
               WasModified = true;
            }
         }
      }

      public string PasswordLogin
      {
         get { return m_sPasswordLogin; }
         set
         {
            if (value == null)
               value = string.Empty;
            else if (value.Length > MaxPasswordLength)
               value = value.Substring(0, MaxPasswordLength);
            if (!(m_sPasswordLogin.Equals(value)))
            {
               m_sPasswordLogin = value;
               WasModified = true;
            }
         }
      }

      public DateTime PasswordModifyDate
      {
         get { return m_dtPasswordModifyDate; }
         set
         {
            if (!(DateTime.Equals(m_dtPasswordModifyDate, value)))
            {
               m_dtPasswordModifyDate = value;
               WasModified = true;
            }
         }
      }

      public int PasswordExpires
      {
         get { return m_iPasswordExpires; }
         set
         {
            // Negative expiry values are stored as 0.
            if (value < 0)
               value = 0;
            if (m_iPasswordExpires != value)
            {
               m_iPasswordExpires = value;
               WasModified = true;
            }
         }
      }


      public int AutoLogoutTime
      {
         get { return m_iAutoLogoutTime; }
         set
         {
            if (value < 0)
               value = 0;
            if (m_iAutoLogoutTime != value)
            {
               m_iAutoLogoutTime = value;
               WasModified = true;
            }
         }
      }


      public bool EmailNotificationEnabled
      {
         get { return m_emailNotificationEnabled; }
         set
         {
            if(m_emailNotificationEnabled != value)
            {
               m_emailNotificationEnabled = value;
               WasModified = true;
            }
         }
      }


      public string EmailAddress
      {
         get { return m_emailAddress; }
         set
         {
            // The email address and phone number turn null into an empty string but, unlike the
            // name fields, are stored at any length.
            if(value == null)
            {
               value = string.Empty;
            }

            if(!(m_emailAddress.Equals(value)))
            {
               m_emailAddress = value;
               WasModified = true;
            }
         }
      }

      public bool SmsNotificationEnabled
      {
         get { return m_smsNotificationEnabled; }
         set
         {
            if (m_smsNotificationEnabled != value)
            {
               m_smsNotificationEnabled = value;
               WasModified = true;
            }
         }
      }


      public string PhoneNumber
      {
         get { return m_phoneNumber; }
         set
         {
            if(value == null)
            {
               value = string.Empty;
            }

            if(!(m_phoneNumber.Equals(value)))
            {
               m_phoneNumber = value;
               WasModified = true;
            }
         }
      }



      //Public Methods
      public override string ToString() { return m_sNameFull; }

      //Equals
      public bool Equals (ConfigUser cfg)
      {
         // Compares UserIDs only; cfg must be non-null, because its field is read without a check.
         if (cfg.m_iUserID == m_iUserID)
            return true;
         return false;
      }
      public override bool Equals (object obj)
      {
         // Null and non-ConfigUser objects are unequal, and anything else is passed to the typed
         // overload.
         if (obj == null)
            return false;
         if (!(obj is ConfigUser))
            return false;
         return Equals((ConfigUser)obj);
      }


      // Get the notification label
      public string GetNotificationLabel()
      {
         // Maps the two notification flags to one of four labels: Email, SMS, Email/SMS, or None
         // when both are off.
         if (EmailNotificationEnabled && !SmsNotificationEnabled)
            return "Email";

         if (SmsNotificationEnabled && !EmailNotificationEnabled)
            return "SMS";

         if (EmailNotificationEnabled && SmsNotificationEnabled)
            return "Email/SMS";

         return "None";
      }



      public override int GetHashCode()
      {
         // 17 * 23 is 391, and an int's hash is its own value, so user ID 5 hashes to 396. This
         // depends on UserID alone, which keeps it consistent with Equals.
         return unchecked(17 * 23 + UserID.GetHashCode());
      }


      //Private Member Variables
      private int m_iUserID;
      private bool m_bEnabled;
      private string m_sNameLogin;
      private string m_sNameFull;
      private string m_sDescription;
      private UserAuthority m_typeAuthority;
      //Passwords
      private bool m_bPasswordEnabled;
      private bool m_bPasswordChangeOnLogin;
      private string m_sPasswordLogin;
      private DateTime m_dtPasswordModifyDate;
      private int m_iPasswordExpires;
      //Auto logout
      private int m_iAutoLogoutTime;
      //Email/SMS notification
      private bool m_emailNotificationEnabled;
      private string m_emailAddress;
      private bool m_smsNotificationEnabled;
      private string m_phoneNumber;
   }
}
