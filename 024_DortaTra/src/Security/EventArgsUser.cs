/*
 * Event data carrying the ConfigUser that a UserCollection add or remove event concerns; the
 * reference is kept as given.
 */
using System;

namespace Security
{
   public class
   EventArgsUser : System.EventArgs
   {
      public EventArgsUser(ConfigUser cfgUser)
      {
         m_cfgUser = cfgUser;
      }


      //PUBLIC
      //Properties
      public ConfigUser User
      {
         get { return m_cfgUser; }
      }


      //PRIVATE
      //Member Vars
      ConfigUser m_cfgUser;
   }
}
