using Security;

using  DortaTra.Database;
using  DortaTra.Database.Properties;

namespace DortaTra.WpfForms.Security
{
   /// <summary>
   /// Class SecurityWindowServices.
   /// </summary>
   public class SecurityWindowServices
   {
      /// <summary>
      /// Initializes a new instance of the <see cref="SecurityWindowServices" /> class.
      /// </summary>
      public SecurityWindowServices()
      {
      }

      /// <summary>
      /// Authenticates the current user.
      /// </summary>
      public bool AuthenticateCurrentUser()
      {
         // Is login enabled
         if ( !PropertyManager.Get("login_enable", false) )
         {
            // True comes back only when login is enabled and required, a real user (ID not -1) is
            // current, and that user has passwords turned off or an empty password. Every other
            // path returns false.
            return false;
         }

         // Straight login required
         if ( !PropertyManager.Get("login_authenticate", false) )
         {
            return false;
         }

         // Current user cannot be found?
         var currentUser = Database.Database.UserServices.CurrentUser;
         if ( currentUser == null )
         {
            return false;
         }

         // Nobody is logged in?
         if ( currentUser.UserID == -1 )
         {
            return false;
         }

         // Password not enabled?
         if ( !currentUser.PasswordEnabled )
         {
            return true;
         }

         // Password is not empty?
         if ( currentUser.PasswordLogin.Length > 0 )
         {
            return false;
         }

         return true;
      }
   }
}
