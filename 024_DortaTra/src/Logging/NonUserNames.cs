/*
 * Static access to two non-user names read from the core string resources; the private constructor
 * blocks instances.
 */
namespace Logging
{
   public class NonUserNames
   {
      private NonUserNames() {}


      public static string System		{ get { return DortaTra.Core.Strings.LogNonUserSystem;		 } }
      public static string Unknown		{ get { return DortaTra.Core.Strings.UserNameUnknown;		 } }
   }
}
