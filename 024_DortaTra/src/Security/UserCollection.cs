/*
 * Keeps ConfigUser objects in a Hashtable keyed by UserID, so IDs are unique and lookup by ID is
 * direct, while lookups by login or full name scan every entry. Add raises AddingItem before
 * inserting and AddedItem after, and Remove raises RemovedItem after deleting. Enumeration and the
 * ICollection members expose the table's values.
 */
using System;
using System.Collections;

namespace Security
{
   public class UserCollection : ICollection
   {
      //Constructor - Destructor
      public UserCollection() {}

      public
      UserCollection(Hashtable hashUsers)
      {
         ConfigUser cfgUser = null;
         if (hashUsers != null)
         {
            // The source keys are ignored and each user is re-keyed by UserID. A duplicate ID
            // makes Hashtable.Add throw, and a value that is not a ConfigUser makes the cast
            // throw.
            foreach (DictionaryEntry de in hashUsers)
            {
               cfgUser = (ConfigUser)de.Value;
               if (cfgUser != null)
                  m_hashConfigs.Add(cfgUser.UserID, cfgUser);
               cfgUser = null;
            }
         }
      }

      //Public Methods

      //OperationAdd
      public bool Add (ConfigUser cfgUser)
      {
         EventArgsUser e = null;

         if (m_hashConfigs == null || cfgUser == null)
            return false;
         if (Contains(cfgUser.UserID))
            return false;

         e = new EventArgsUser (cfgUser);

         if (AddingItem != null)
            AddingItem (this, e);

         // The ID is checked again after AddingItem because a handler may have inserted a user
         // with this ID. In that case Add returns false and AddedItem is not raised.
         if (Contains(cfgUser.UserID))
            return false;

         m_hashConfigs.Add(cfgUser.UserID, cfgUser);

         // AddedItem receives the same event args object that AddingItem saw.
         if (AddedItem != null)
            AddedItem (this, e);

         return true;
      }

      //OperationRemove
      public bool Remove (int iUserID)
      {
         ConfigUser cfgUser = null;

         cfgUser = Item(iUserID);
         if (cfgUser == null)
            return false;

         // The event fires after removal, so handlers already see the collection without this
         // user.
         m_hashConfigs.Remove(iUserID);

         if (RemovedItem != null)
            RemovedItem (this, new EventArgsUser (cfgUser));

         return true;
      }

      //Item
      public ConfigUser Item (int userId)
      {
         if (m_hashConfigs == null)
            return null;
         // The Hashtable indexer returns null for a missing key, so unknown IDs give null.
         return (ConfigUser)m_hashConfigs[userId];
      }

      //GetByLogin
      public
      ConfigUser GetByLogin (string sLoginName)
      {
         ConfigUser cfg = null;
         
         // Hashtable order is unspecified, so when several users share a login name that differs
         // only in case, which one is returned is not fixed.
         foreach (Object obj in this)
         {
            cfg = (obj as ConfigUser);
            if (cfg == null)
               continue;
            if (string.Compare(cfg.NameLogin, sLoginName, true) == 0)
               return cfg;
         }
         return null;
      }

      //GetByLogin
      public
      ConfigUser GetByLogin (string sLoginName, string sPassword)
      {
         ConfigUser cfg = null;

         foreach (Object obj in this)
         {
            cfg = (obj as ConfigUser);
            if (cfg == null)
               continue;
            if (string.Compare(cfg.NameLogin, sLoginName, true) == 0)
            {
               // The password is checked with case-sensitive ordinal equality only when the user
               // has passwords enabled. A mismatch keeps scanning rather than returning null at
               // once.
               if (cfg.PasswordEnabled)
                  if (!cfg.PasswordLogin.Equals(sPassword))
                     continue;
               return cfg;
            }
         }
         return null;
      }

      //GetByFullName
      public
      ConfigUser GetByFullName (string sFullName)
      {
         ConfigUser cfg = null;

         if (sFullName == null)
            return null;
         // Both sides are lowercased with the current culture, which makes the full-name match
         // case-insensitive.
         sFullName = sFullName.ToLower();
         foreach (Object obj in this)
         {
            cfg = (obj as ConfigUser);
            if (cfg == null)
               continue;
            if (sFullName.Equals(cfg.NameFull.ToLower()))
               return cfg;
         }
         return null;
      }


      //Public Events
      public event EventHandler<EventArgsUser> AddingItem;
      public event EventHandler<EventArgsUser> AddedItem;
      public event EventHandler<EventArgsUser> RemovedItem;


      //Public Properties
      public int Count
      {
         get
         {
            if (m_hashConfigs == null)
               return 0;
            return m_hashConfigs.Count;
         }
      }

      //Contains
      public bool Contains (int iUserID)
      {
         if (m_hashConfigs == null)
            return false;
         return m_hashConfigs.Contains(iUserID);
      }

      //GetEnumerator
      public IEnumerator GetEnumerator()
      {
         if (m_hashConfigs == null)
            return null;
         return m_hashConfigs.Values.GetEnumerator();
      }

      //CopyTo
      public void CopyTo (Array array, int iArrayIndex)
      {
         if (m_hashConfigs == null)
            return;
         m_hashConfigs.Values.CopyTo(array, iArrayIndex);
      }

      //IsSynchronized
      public bool IsSynchronized
      {
         get
         {
            if (m_hashConfigs == null)
               return false;
            return m_hashConfigs.IsSynchronized;
         }
      }

      //SyncRoot
      public object SyncRoot
      {
         get
         {
            if (m_hashConfigs == null)
               return null;
            return m_hashConfigs.SyncRoot;
         }
      }


      //Private Member Variables
      private Hashtable m_hashConfigs = new Hashtable(16);
   }
}
