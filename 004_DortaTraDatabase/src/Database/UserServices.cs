/*
 * Keeps the in-memory list of user accounts in step with the user_account table and tracks who is
 * logged in. The static constructor makes an Unknown user with ID -1 the current user and creates
 * an empty collection. Init loads the table through LoadUsers, hooks the collection events and
 * records the first God user. Adding to the collection inserts a row and reads back its id;
 * removing deletes the row unless it belongs to the God user; Update writes one user back. Each
 * success is re-raised as a static event with a null sender.
 */
using System;
using Core = DortaTra.Core;
using Strings = DortaTra.Core.Strings;
using System.Linq;
using System.Text;
using System.Data;
using Security;
using DortaTra.Database.Properties;
using Convert = System.Convert;
using Eval = DortaTra.Core.Eval;
using EventArgs = System.EventArgs;

namespace DortaTra.Database.Database {
public class UserServices {

   #region Event Handlers

   /// <summary>
   /// All five user events are static and raised with a null sender. AddedUser and RemovedUser
   /// relay collection events, ModifiedUser comes from Update, and the login pair comes from the
   /// CurrentUser setter.
   /// </summary>
   private static System.EventHandler<EventArgsUser> AddedUserEvent;
   public static event System.EventHandler<EventArgsUser> AddedUser { add {AddedUserEvent += value;} remove {AddedUserEvent -= value;}}

   private static System.EventHandler<EventArgsUser> ModifiedUserEvent;
   public static event System.EventHandler<EventArgsUser> ModifiedUser { add {ModifiedUserEvent += value;} remove {ModifiedUserEvent -= value;}}

   private static System.EventHandler<EventArgsUser> RemovedUserEvent;
   public static event System.EventHandler<EventArgsUser> RemovedUser { add {RemovedUserEvent += value;} remove {RemovedUserEvent -= value;}}

   private static System.EventHandler<EventArgsUser> UserLoggedInEvent;
   public static event System.EventHandler<EventArgsUser> UserLoggedIn { add {UserLoggedInEvent += value;} remove {UserLoggedInEvent -= value;}}

   private static System.EventHandler<EventArgsUser> UserLoggedOutEvent;
   public static event System.EventHandler<EventArgsUser> UserLoggedOut { add {UserLoggedOutEvent += value;} remove {UserLoggedOutEvent -= value;}}

   #endregion

   /// <summary>
   /// Replaced by Init, so a reference taken from Items before Init still points at the earlier,
   /// empty collection.
   /// </summary>
   private static Security.UserCollection m_colUsers;
   /// <summary>
   /// Not null after the static constructor, because the CurrentUser setter maps null to the
   /// Unknown user.
   /// </summary>
   private static Security.ConfigUser m_cfgUserCurrent;
   /// <summary>
   /// Placeholder account with ID -1 and plain User authority. It is not added to the collection or
   /// the database.
   /// </summary>
   private static Security.ConfigUser m_cfgUserUnknown;
   /// <summary>
   /// ID of the account whose row m_colUsers_RemovedItem refuses to delete. It is -1 until Init
   /// finds a God user.
   /// </summary>
   private static int m_iGodUserID = 0;


   private UserServices() {
   }


   // *** static constructor to initialize static properties ***
   static UserServices() {

      string sName = "";


      // *** created the "Unknown" user ***
      m_cfgUserUnknown = new Security.ConfigUser();
      m_cfgUserUnknown.UserID = -1;
      sName = Convert.ToString(Strings.UserNameUnknown);
      m_cfgUserUnknown.NameLogin = sName;
      m_cfgUserUnknown.NameFull  = sName;
      m_cfgUserUnknown.Authority = Security.UserAuthorities.User;


      // *** set the "Current User" to "Unknown" ***
      m_cfgUserCurrent = m_cfgUserUnknown;
      m_iGodUserID = m_cfgUserUnknown.UserID;


      // *** initialize the collection of users ***
      m_colUsers = new Security.UserCollection();
      // These handlers stay attached to this initial collection. Init attaches the same three to
      // the collection it loads.
      m_colUsers.AddingItem += new System.EventHandler<EventArgsUser>(m_colUsers_AddingItem);
      m_colUsers.AddedItem += new System.EventHandler<Security.EventArgsUser>(m_colUsers_AddedItem);
      m_colUsers.RemovedItem  += new System.EventHandler<Security.EventArgsUser>(m_colUsers_RemovedItem);
   }//constructor


   /// <summary>
   /// Needs the main database connection to be open. If loading returns null, the existing
   /// collection and its handlers stay as they were.
   /// </summary>
   public static void Init() {

      // *** create the user collection from the SQLite database ***
      UserCollection colUsers = LoadUsers(DatabaseServices.DB.Main);
      if (colUsers == null) { return; }
      m_colUsers = colUsers;
      // Handlers are hooked only after loading, so the Add calls inside LoadUsers do not trigger
      // the INSERT in m_colUsers_AddingItem.
      m_colUsers.AddingItem += new System.EventHandler<EventArgsUser>(m_colUsers_AddingItem);
      m_colUsers.AddedItem += new System.EventHandler<Security.EventArgsUser>(m_colUsers_AddedItem);
      m_colUsers.RemovedItem  += new System.EventHandler<Security.EventArgsUser>(m_colUsers_RemovedItem);


      // *** locate the "God" user in the collection ***
      foreach (ConfigUser cfg in m_colUsers) {
         if (cfg != null) {
            if (cfg.Authority.Equals(UserAuthorities.God)) {

               // *** remember the "God" user id ***
               m_iGodUserID = cfg.UserID;
               break;
            }
         }
      }//foreach
   }//Init


   /// <summary>
   /// Reads every row of user_account into a new collection and marks each user as saved. Returns
   /// null when the select gives no reader. This class attaches no handlers to the new collection,
   /// so adding to it writes nothing back to the table.
   /// </summary>
   public static UserCollection LoadUsers(DatabaseConnection connection) {

      string sQuery = "SELECT id, enabled, name_login, name_full, description, authority, password_enabled, password_login, password_expires, password_modify_date, password_change_on_login, auto_logout_time, email_notification_enabled, email_address, sms_notification_enabled, phone_number FROM user_account";
      IDataReader cData = connection.SqlSelect(sQuery);
      if (cData == null) { return null; }


      Security.UserCollection colUsers = new Security.UserCollection();
      Security.ConfigUser cfgUser = null;
      while (cData.Read()) {
         // Fields are read by position, 0 (id) through 15 (phone_number), matching the SELECT
         // list, so the list and the ordinals must change together. Authority arrives as a byte
         // wrapped in UserAuthority. PasswordExpires (days) and AutoLogoutTime (minutes) are
         // 16-bit values.
         cfgUser = new ConfigUser
         {
            UserID = cData.GetInt32(0),
            Enabled = cData.GetBoolean(1),
            NameLogin = cData.GetString(2),
            NameFull = cData.GetString(3),
            Description = cData.GetString(4),
            Authority = new UserAuthority(cData.GetByte(5)),
            PasswordEnabled = cData.GetBoolean(6),
            PasswordLogin = cData.GetString(7),
            PasswordExpires = Int16.TryParse(cData.GetInt16(8).ToString(), out var tmpShortVariable) ? tmpShortVariable : 0,
            PasswordModifyDate = cData.GetDateTime(9),
            PasswordChangeOnLogin = cData.GetBoolean(10),
            AutoLogoutTime = Int16.TryParse(cData.GetInt16(11).ToString(), out var tmpShortVariable2) ? tmpShortVariable2 : 0,
            EmailNotificationEnabled = cData.GetBoolean(12),
            EmailAddress = cData.GetString(13),
            SmsNotificationEnabled = cData.GetBoolean(14),
            PhoneNumber = cData.GetString(15)
         };

         // *** special handling for empty columns ***
         if (cfgUser.Description.Equals(" ")) { cfgUser.Description = string.Empty; }
         // A single space read back for the description or the password is turned into an empty
         // string.
         if (cfgUser.PasswordLogin.Equals(" ")) { cfgUser.PasswordLogin = string.Empty; }


         ((DortaTra.Core.Config)cfgUser).IsNew = false;
         ((DortaTra.Core.Config)cfgUser).WasModified = false;
         // IsNew and WasModified are cleared before adding, so loaded users count as already
         // saved.
         colUsers.Add(cfgUser);
      }//while


      // *** clean up the resources ***
      cData.Close();
      // The reader is closed and disposed only after all rows have been read.
      cData.Dispose();


      return colUsers;
   }//LoadUsers


   /// <summary>
   /// Writes every column of the collection's user with the given id back to its row. Returns false
   /// when the id is not in the collection or no row was updated. On success it clears the user's
   /// change flags and raises ModifiedUser. The collection object is what gets saved, so edits must
   /// be made on that object first.
   /// </summary>
   public static bool Update(int iUserID) {

      Security.ConfigUser cfgUser = null;
      string sQuery = "";


      // *** find the user in the collection ***
      cfgUser = m_colUsers.Item(iUserID);
      if (cfgUser == null) { return false; }

      // *** update the user in the database ***
      sQuery = "UPDATE user_account SET"
             + " enabled = " + DatabaseServices.DB.Main.Convert.BoolToSql(cfgUser.Enabled, true)
             + ", name_login = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.NameLogin)
             + ", name_full = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.NameFull)
             + ", description = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.Description)
             + ", authority = " + cfgUser.Authority.ToInteger().ToString()
             + ", password_enabled = " + DatabaseServices.DB.Main.Convert.BoolToSql(cfgUser.PasswordEnabled, true)
             + ", password_login = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.PasswordLogin)
             + ", password_expires = " + cfgUser.PasswordExpires.ToString()
             + ", password_modify_date = " + DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgUser.PasswordModifyDate)
             + ", password_change_on_login = " + DatabaseServices.DB.Main.Convert.BoolToSql(cfgUser.PasswordChangeOnLogin, true)
             + ", auto_logout_time = " + cfgUser.AutoLogoutTime.ToString()
             + ", email_notification_enabled = " + DatabaseServices.DB.Main.Convert.BoolToSql(cfgUser.EmailNotificationEnabled, true)
             + ", email_address = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.EmailAddress)
             + ", sms_notification_enabled = " + DatabaseServices.DB.Main.Convert.BoolToSql(cfgUser.SmsNotificationEnabled, true)
             + ", phone_number = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.PhoneNumber)
             + " WHERE id = " + cfgUser.UserID.ToString()
      ;

      // Zero affected rows, such as when the row is gone, counts as failure and leaves the change
      // flags untouched.
      if (DatabaseServices.DB.Main.SqlExecute(sQuery) <= 0) { return false; }


      // *** signal user have been modified ***
      ((DortaTra.Core.Config)cfgUser).IsNew = false;
      ((DortaTra.Core.Config)cfgUser).WasModified = false;
      if (ModifiedUserEvent != null) { ModifiedUserEvent.Invoke(null, new EventArgsUser(cfgUser)); }


      return true;
   }//Update

   public static Security.UserCollection Items { get { return m_colUsers; }}


   /// <summary>
   /// Assigning null selects the Unknown user, and assigning the current object again does nothing.
   /// Moving to Unknown raises UserLoggedOut with the previous user. Moving to any other user
   /// raises UserLoggedIn with the new one, so switching straight from one real user to another
   /// gives only a login event.
   /// </summary>
   public static Security.ConfigUser CurrentUser { get { return m_cfgUserCurrent; } set {

      Security.ConfigUser cfgOld = null;


      // *** set to unknown user ***
      if (value == null) { value = m_cfgUserUnknown; }


      // *** check if not really changed ***
      if (value == m_cfgUserCurrent) { return; }


      // *** preset to log user out event ***
      cfgOld = m_cfgUserCurrent;


      // *** set the current user ***
      m_cfgUserCurrent = value;


      // *** whether logged out or logged in ***
      if (m_cfgUserCurrent == null || m_cfgUserCurrent == m_cfgUserUnknown) {
         if (UserLoggedOutEvent != null) { UserLoggedOutEvent.Invoke(null, new EventArgsUser(cfgOld)); }
      }
      else {
         if (UserLoggedInEvent != null) { UserLoggedInEvent.Invoke(null, new EventArgsUser(m_cfgUserCurrent)); }
      }
   } }//CurrentUser


   /// <summary>
   /// Also returns -1 while the Unknown user is current, since its ID is -1.
   /// </summary>
   public static int CurrentUserID { get {
      if (m_cfgUserCurrent == null) { return -1; }
      else {
         return m_cfgUserCurrent.UserID;
      }
   } set {
      // Setting an ID looks it up through the collection. If Item gives null, the setter falls
      // back to the Unknown user and raises a logout event.
      if (m_colUsers == null) {
         CurrentUser = null;
      }
      else {
         CurrentUser = m_colUsers.Item(value);
      }
   } }//CurrentUserID


   /// <summary>
   /// ID of the first God user found by Init, or -1 when none was found.
   /// </summary>
   public static int GodUserID { get { return m_iGodUserID;} }


   /// <summary>
   /// Shifts the ASCII bytes of the text: even positions go down by 5 and odd positions go up by 5,
   /// wrapping within a byte in the default unchecked context. Example: 'ab' (97, 98) becomes 92
   /// and 103, a backslash followed by 'g'. Non-ASCII input characters become '?' when encoded. A
   /// byte pushed past 127, such as '~' (126) at an odd position becoming 131, also decodes as '?'.
   /// </summary>
   public static string EncryptPassword(string sPassword) {

      byte[] bytData = null;
      int iUpperBound = 0;
      int iIndex = 0;
      bool bAdd = false;


      // *** use a simple trick to encrypt the ASCII string ***
      bAdd = false;  // start off subtracting by 5

      // *** convert to byte array and process each character ***
      bytData = System.Text.Encoding.ASCII.GetBytes(sPassword);
      if (bytData == null) { return string.Empty;}
      iUpperBound = bytData.GetUpperBound(0);
      // bAdd flips after every byte and starts false on each call, so the pattern always begins by
      // subtracting at index 0.
      for (iIndex = 0; iIndex <= iUpperBound; iIndex++) {

         // *** alternate the "secret key" ***
         if (bAdd) { bytData[iIndex] += Convert.ToByte(5);}
         else { bytData[iIndex] -= Convert.ToByte(5);}

         // *** alternate the "secret key" on each character ***
         bAdd = ! bAdd;
      }//for


      // *** convert back to ASCII string ***
      return System.Text.Encoding.ASCII.GetString(bytData);
   }//EncryptPassword


   /// <summary>
   /// Accepts 3 to 32 characters from the set in IsLoginCharsValid. A null name throws on the
   /// Length access.
   /// </summary>
   public static bool IsLoginNameValid(string sLoginName) {

      if (sLoginName.Length < 3) {return false;}
      else if (sLoginName.Length > 32) {return false;}

      return IsLoginCharsValid(sLoginName);
   }//IsLoginNameValid


   /// <summary>
   /// The minimum length comes from the login_minimum_password_length property, with 6 passed as
   /// the default. The maximum is fixed at 32, and characters follow the same rule as login names.
   /// </summary>
   public static bool IsLoginPasswordValid(string sPassword) {

      // *** get minimum password length ***
      int iMinimumLength = PropertyManager.Get("login_minimum_password_length", 6);

      if (sPassword.Length < iMinimumLength) { return false; }
      else if (sPassword.Length > 32) { return false; }

      return IsLoginCharsValid(sPassword);
   }//IsLoginPasswordValid


   /// <summary>
   /// Compares two snapshots of the same account and writes one Modify entry per changed field
   /// under the current user's name. Does nothing when either is null or the IDs differ. With
   /// several changes, the entries come out in the order of the checks below.
   /// </summary>
   public static void LogChanges(Security.ConfigUser cfgNew, Security.ConfigUser cfgOld) {

      string sEvent = "";
      string sValue1 = "";
      string sValue2 = "";


      // *** check if either references are nothing ***
      if (cfgNew == null || cfgOld == null) {
         return;
      }

      // *** check if references are to the same user ***
      if (cfgNew.UserID != cfgOld.UserID) {
         return;
      }


      // *** check for full name changes ***
      if (! cfgNew.NameFull.Equals(cfgOld.NameFull)) {
         sEvent = Convert.ToString(Strings.LogUserFullNameChanged);
         sEvent = string.Format(sEvent, cfgOld.NameFull, cfgNew.NameFull);
         LogServices.Write(Logging.LogEntryType.Modify, sEvent);
      }


      // *** check for enabled changes ***
      if (cfgNew.Enabled != cfgOld.Enabled) {
         sEvent = Convert.ToString(Strings.LogUserEnableChanged);
         // The new flag is passed to the format as 1 or -1 rather than as a bool; the two password
         // flags below do the same.
         sEvent = string.Format(sEvent, Eval.IIf(cfgNew.Enabled, 1, -1), cfgNew.NameFull);
         LogServices.Write(Logging.LogEntryType.Modify, sEvent);
      }


      // *** check for login name changes ***
      if (! cfgNew.NameLogin.Equals(cfgOld.NameLogin)) {
         sEvent = Convert.ToString(Strings.LogUserLoginNameChanged);
         sEvent = string.Format(sEvent, cfgOld.NameLogin, cfgNew.NameLogin, cfgNew.NameFull);
         LogServices.Write(Logging.LogEntryType.Modify, sEvent);
      }


      // *** check for description changes ***
      if (! cfgNew.Description.Equals(cfgOld.Description)) {
         sEvent = Convert.ToString(Strings.LogUserDescriptionChanged);
         sEvent = string.Format(sEvent, cfgOld.Description, cfgNew.Description, cfgNew.NameFull);
         LogServices.Write(Logging.LogEntryType.Modify, sEvent);
      }


      // *** check for authority changes ***
      if (! cfgNew.Authority.Equals(cfgOld.Authority)) {
         sEvent = Convert.ToString(Strings.LogUserAuthorityChanged);
         sEvent = string.Format(sEvent, cfgOld.Authority.ToString(), cfgNew.Authority.ToString(), cfgNew.NameFull);
         LogServices.Write(Logging.LogEntryType.Modify, sEvent);
      }


      // *** check for auto logout changes ***
      if (cfgNew.AutoLogoutTime != cfgOld.AutoLogoutTime) {
         // Minutes are rendered as the screens show them: 0 or less is the Never text, 1 is the
         // singular string, anything else is the plural pattern. Example: changing 0 to 15 logs
         // the Never text and the pattern filled with 15.
         sEvent = Convert.ToString(Strings.LogUserAutoLogoutTimeChanged);

         // *** build log message to match display strings ***
         if (cfgOld.AutoLogoutTime <= 0) { sValue1 = Convert.ToString(Strings.UserLogoutNever); }
         else if (cfgOld.AutoLogoutTime == 1) { sValue1 = Convert.ToString(Strings.User1Minute); }
         else { sValue1 = string.Format(Strings.UserXMinutes, cfgOld.AutoLogoutTime.ToString()); }


         // *** build log message to match display strings ***
         if (cfgNew.AutoLogoutTime <= 0) { sValue2 = Convert.ToString(Strings.UserLogoutNever); }
         else if (cfgNew.AutoLogoutTime == 1) { sValue2 = Convert.ToString(Strings.User1Minute); }
         else { sValue2 = string.Format(Strings.UserXMinutes, cfgNew.AutoLogoutTime.ToString()); }


         sEvent = string.Format(sEvent, sValue1, sValue2, cfgNew.NameFull);
         LogServices.Write(Logging.LogEntryType.Modify, sEvent);
      }


      // *** check for password enable changes ***
      if (cfgNew.PasswordEnabled != cfgOld.PasswordEnabled) {
         sEvent = Convert.ToString(Strings.LogUserPasswordEnableChanged);
         sEvent = string.Format(sEvent, Eval.IIf(cfgNew.PasswordEnabled, 1, -1), cfgNew.NameFull);
         LogServices.Write(Logging.LogEntryType.Modify, sEvent);
      }


      // *** check for password login changes ***
      if (! cfgNew.PasswordLogin.Equals(cfgOld.PasswordLogin)) {

         // *** never log passwords as part of the event log ***
         if (cfgOld.PasswordLogin.Length > 0) {
            // Only a change away from a non-empty password is logged, and only the user's name
            // goes into the text. Setting a first password on an account that had none writes no
            // entry.
            sEvent = Convert.ToString(Strings.LogUserPasswordLoginChanged);
            sEvent = string.Format(sEvent, cfgNew.NameFull);
            LogServices.Write(Logging.LogEntryType.Modify, sEvent);
         }
      }


      // *** check for password change on login changes ***
      if (cfgNew.PasswordChangeOnLogin != cfgOld.PasswordChangeOnLogin) {
         sEvent = Convert.ToString(Strings.LogUserPasswordChangeOnLoginChanged);
         sEvent = string.Format(sEvent, Eval.IIf(cfgNew.PasswordChangeOnLogin, 1, -1), cfgNew.NameFull);
         LogServices.Write(Logging.LogEntryType.Modify, sEvent);
      }


      // *** check for password expires changes ***
      if (cfgNew.PasswordExpires != cfgOld.PasswordExpires) {
         // Days follow the same scheme as the logout time: 0 or less is Never, 1 is the singular
         // day string, anything else is the plural pattern.
         sEvent = Convert.ToString(Strings.LogUserPasswordExpiresChanged);


         // *** build log message to match display strings ***
         if (cfgOld.PasswordExpires <= 0) { sValue1 = Convert.ToString(Strings.UserPasswordExpiresNever); }
         else if (cfgOld.PasswordExpires == 1) { sValue1 = Convert.ToString(Strings.User1Day); }
         else { sValue1 = string.Format(Strings.UserXDays, cfgOld.PasswordExpires.ToString()); }


         // *** build log message to match display strings ***
         if (cfgNew.PasswordExpires <= 0) { sValue2 = Convert.ToString(Strings.UserPasswordExpiresNever); }
         else if (cfgNew.PasswordExpires == 1) { sValue2 = Convert.ToString(Strings.User1Day); }
         else { sValue2 = string.Format(Strings.UserXDays, cfgNew.PasswordExpires.ToString()); }


         sEvent = string.Format(sEvent, sValue1, sValue2, cfgNew.NameFull);
         LogServices.Write(Logging.LogEntryType.Modify, sEvent);
      }

   }//LogChanges


   /// <summary>
   /// Accepts ASCII letters, underscore, any character char.IsDigit counts as a decimal digit
   /// (including non-ASCII digits), and the listed Latin-1 and extended characters. The first other
   /// character returns false. An empty string returns true, so length limits are left to the
   /// callers.
   /// </summary>
   private static bool IsLoginCharsValid(string sLogin) {

      // *** ensure the only characters used are alpha-numeric or underscore ***
      foreach (char chr in sLogin) {

         if ((System.Char.IsDigit(chr)) || ((chr == '_'))) {
            continue;
         }


         // Each listed case breaks out of the switch and the loop moves on to the next character.
         // Only the default branch rejects.
         switch (chr) {
            case 'A': break;
            case 'B': break;
            case 'C': break;
            case 'D': break;
            case 'E': break;
            case 'F': break;
            case 'G': break;
            case 'H': break;
            case 'I': break;
            case 'J': break;
            case 'K': break;
            case 'L': break;
            case 'M': break;
            case 'N': break;
            case 'O': break;
            case 'P': break;
            case 'Q': break;
            case 'R': break;
            case 'S': break;
            case 'T': break;
            case 'U': break;
            case 'V': break;
            case 'W': break;
            case 'X': break;
            case 'Y': break;
            case 'Z': break;

            case 'a': break;
            case 'b': break;
            case 'c': break;
            case 'd': break;
            case 'e': break;
            case 'f': break;
            case 'g': break;
            case 'h': break;
            case 'i': break;
            case 'j': break;
            case 'k': break;
            case 'l': break;
            case 'm': break;
            case 'n': break;
            case 'o': break;
            case 'p': break;
            case 'q': break;
            case 'r': break;
            case 's': break;
            case 't': break;
            case 'u': break;
            case 'v': break;
            case 'w': break;
            case 'x': break;
            case 'y': break;
            case 'z': break;

            // *** international characters ***
            case 'À':
            case 'Á':
            case 'Â':
            case 'Ã':
            case 'Ä':
            case 'Å':
            case 'Æ':
            case 'Ç':
            case 'È':
            case 'É':
            case 'Ê':
            case 'Ë':
            case 'Ì':
            case 'Í':
            case 'Î':
            case 'Ï':
            case 'Ð':
            case 'Ñ':
            case 'Ò':
            case 'Ó':
            case 'Ô':
            case 'Õ':
            case 'Ö':
            case '×':
            case 'Ø':
            case 'Ù':
            case 'Ú':
            case 'Û':
            case 'Ü':
            case 'Ý':
            case 'Þ':
            case 'ß':
            case 'à':
            case 'á':
            case 'â':
            case 'ã':
            case 'ä':
            case 'å':
            case 'æ':
            case 'ç':
            case 'è':
            case 'é':
            case 'ê':
            case 'ë':
            case 'ì':
            case 'í':
            case 'î':
            case 'ï':
            case 'ð':
            case 'ñ':
            case 'ò':
            case 'ó':
            case 'ô':
            case 'õ':
            case 'ö':
            case 'ø':
            case 'ù':
            case 'ú':
            case 'û':
            case 'ü':
            case 'ý':
            case 'þ':
            case 'ÿ':
            case 'Œ':
            case 'œ':
            case 'Š':
            case 'š':
            case 'Ÿ':
            case 'Ž':
            case 'ž':
               break;


            // *** did not match any of the criteria so assume not valid ***
            default:

               // *** invalid login name ***
               return false;
         }
      }//foreach


      // *** match found ***
      return true;
   }//IsLoginCharsValid

   #region Private Methods

   /// <summary>
   /// Handles an item being added to the collection. It inserts the row without an id, then looks
   /// the row up by name_login to copy the database-assigned id into the user. If the insert
   /// reports no row, it returns with the user's ID and flags unchanged. If the lookup finds
   /// nothing, the ID stays as it was but the flags are still cleared.
   /// </summary>
   private static void m_colUsers_AddingItem(object sender, EventArgsUser e) {

      Security.ConfigUser cfgUser = null;
      System.Data.IDataReader cData = null;
      string sQuery = "";


      // *** validate the event arguments ***
      if (e == null) { return; }
      if (e.User == null) { return; }
      cfgUser = e.User;
      if (cfgUser == null) { return; }


      // *** add the user to the database ***
      sQuery = "INSERT INTO user_account ("
             + "enabled, name_login, name_full, description, authority, password_enabled, password_login, "
             + "password_expires, password_modify_date, password_change_on_login, auto_logout_time, "
             + "email_notification_enabled, email_address, sms_notification_enabled, phone_number) "
             + "VALUES ("
                + DatabaseServices.DB.Main.Convert.BoolToSql(cfgUser.Enabled, true)
                + ", " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.NameLogin)
                + ", " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.NameFull)
                + ", " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.Description)
                + ", " + cfgUser.Authority.ToInteger().ToString()
                + ", " + DatabaseServices.DB.Main.Convert.BoolToSql(cfgUser.PasswordEnabled, true)
                + ", " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.PasswordLogin)
                + ", " + cfgUser.PasswordExpires.ToString()
                + ", " + DatabaseServices.DB.Main.Convert.DateTimeToSql(cfgUser.PasswordModifyDate)
                + ", " + DatabaseServices.DB.Main.Convert.BoolToSql(cfgUser.PasswordChangeOnLogin, true)
                + ", " + cfgUser.AutoLogoutTime.ToString()
                + ", " + DatabaseServices.DB.Main.Convert.BoolToSql(cfgUser.EmailNotificationEnabled, true)
                + ", " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.EmailAddress)
                + ", " + DatabaseServices.DB.Main.Convert.BoolToSql(cfgUser.SmsNotificationEnabled, true)
                + ", " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.PhoneNumber)
             + ")"
      ;


      // *** add the new user ***
      if (DatabaseServices.DB.Main.SqlExecute(sQuery) <= 0) { return; }


      // *** get the newly assigned user id ***
      sQuery = "SELECT id FROM user_account WHERE name_login = " + DatabaseServices.DB.Main.Convert.StringToSql(cfgUser.NameLogin);
      // The new row is found by its login name. If several rows share that name, the first one
      // read supplies the id.
      cData = DatabaseServices.DB.Main.SqlSelect(sQuery);

      if (cData != null) {
         if (cData.Read()) {
            cfgUser.UserID = cData.GetInt32(0);
         }
         cData.Close();
         cData.Dispose();
      }


      // *** mark the user as saved ***
      ((DortaTra.Core.Config)cfgUser).IsNew = false;
      ((DortaTra.Core.Config)cfgUser).WasModified = false;
   }//m_colUsers_OnAddingItem


   /// <summary>
   /// Relays the collection's event object unchanged as AddedUser, with a null sender.
   /// </summary>
   private static void m_colUsers_AddedItem(object sender, EventArgsUser e) {

     if (AddedUserEvent != null) { AddedUserEvent.Invoke(null, e); }
   }//m_colUsers_OnAddedItem


   /// <summary>
   /// Deletes the row of a user taken out of the collection and raises RemovedUser only when a row
   /// was actually deleted. For the God account it returns before the DELETE, so its row stays in
   /// the table and no event is raised. This handler does not put the object back into the
   /// collection.
   /// </summary>
   private static void m_colUsers_RemovedItem(object sender, EventArgsUser e) {

      Security.ConfigUser cfgUser = null;
      string sQuery = "";


      // *** validate the event arguments ***
      if (e == null) { return; }
      if (e.User == null) { return; }
      cfgUser = e.User;
      if (cfgUser == null) { return; }


      // *** cannot remove the 'God' user ***
      if (cfgUser.UserID == m_iGodUserID) { return; }


      // *** remove the user from the database ***
      sQuery = "DELETE FROM user_account WHERE id = " + cfgUser.UserID.ToString();
      if (DatabaseServices.DB.Main.SqlExecute(sQuery) <= 0) { return; }


      // *** signal user have been removed ***
      if (RemovedUserEvent != null) { RemovedUserEvent.Invoke(null, e); }
   }//m_colUsers_OnRemovedItem

   #endregion

}//class
}//namespace
