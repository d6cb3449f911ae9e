/*
 * Defines an authority level value and a registry of the four named levels. UserAuthority wraps a
 * UserAuthorityID and ranks levels with an explicit switch, God above Admin above PowerUser above
 * User, whatever the enum's numeric values are. UserAuthorities builds one shared instance per
 * level in its static constructor and exposes them, plus an array sorted by that ranking.
 */
using System;

namespace Security
{
   public struct UserAuthority : IComparable
   {
      private UserAuthorityID m_iAuthority;

      /// <summary>
      /// The byte and int constructors cast straight to UserAuthorityID with no range check, so an
      /// unnamed number yields a value whose ToString is empty.
      /// </summary>
      public UserAuthority(byte byAuthority)
         :
         this((UserAuthorityID)byAuthority)
      {}

      public UserAuthority(int iAuthority)
         :
         this((UserAuthorityID)iAuthority)
      {}

      public UserAuthority(UserAuthorityID iAuthority)
      {
         m_iAuthority = iAuthority;
      }


      public UserAuthorityID ID { get { return m_iAuthority; } }


      public new int ToInteger()
      {
         return Convert.ToInt32(m_iAuthority);
      }


      public override string ToString()
      {
         switch (m_iAuthority)
         {
         case UserAuthorityID.God:
            return DortaTra.Core.Strings.UserAuthoritySuperAdmin;
         case UserAuthorityID.Admin:
            return DortaTra.Core.Strings.UserAuthorityAdmin;
         case UserAuthorityID.PowerUser:
            return DortaTra.Core.Strings.UserAuthorityPowerUser;
         case UserAuthorityID.User:
            return DortaTra.Core.Strings.UserAuthorityUser;
         default:
            return string.Empty;
         }
      }


      //GetHashCode
      public override int GetHashCode()
      {
         // This uses the same 391 offset as ConfigUser and Ticks, added to the ID's hash.
         return unchecked(17 * 23) + this.ID.GetHashCode();
      }


      //Equals
      public Boolean Equals(UserAuthority typeAuthority)
      {
         if (m_iAuthority == typeAuthority.ID)
            return true;
         return false;
      }

      public override bool Equals(object obj)
      {
         if (obj == null)
            return false;
         if (!(obj is UserAuthority))
            return false;
         return Equals((UserAuthority)obj);
      }


      //CompareTo
      public int CompareTo(UserAuthority typeAuthority)
      {
         // An unnamed ID on this side always compares greater. An unnamed ID on the other side
         // ranks below God and Admin but above PowerUser and User.
         switch (m_iAuthority)
         {
         case UserAuthorityID.God:
            if (typeAuthority.m_iAuthority == UserAuthorityID.God)
               return 0;
            return 1;

         case UserAuthorityID.Admin:
            if (typeAuthority.m_iAuthority == UserAuthorityID.God)
               return -1;
            if (typeAuthority.m_iAuthority == UserAuthorityID.Admin)
               return 0;
            return 1;

         case UserAuthorityID.PowerUser:
            if (typeAuthority.m_iAuthority == UserAuthorityID.PowerUser)
               return 0;
            if (typeAuthority.m_iAuthority == UserAuthorityID.User)
               return 1;
            return -1;

         case UserAuthorityID.User:
            if (typeAuthority.m_iAuthority == UserAuthorityID.User)
               return 0;
            return -1;

         default:
            return 1;
         }
      }

      public int CompareTo(object obj)
      {
         // Null or a value of a different type makes this value sort after it, by returning 1.
         if (obj == null)
            return 1;
         if (!(obj is UserAuthority))
            return 1;
         return this.CompareTo((UserAuthority)obj);
      }
   }


   public class UserAuthorities
   {
      private UserAuthorities() {}

      static UserAuthorities()
      {
         God = new UserAuthority(
            UserAuthorityID.God);
         Admin = new UserAuthority(
            UserAuthorityID.Admin);
         PowerUser = new UserAuthority(
            UserAuthorityID.PowerUser);
         User = new UserAuthority(
            UserAuthorityID.User);
         s_arrAuthorities = new UserAuthority[] { 
            User,
            PowerUser,
            Admin,
            God };
         // Array.Sort uses the CompareTo ranking, so the array ends up in ascending order: User,
         // PowerUser, Admin, God.
         Array.Sort(s_arrAuthorities);
      }


      /// <summary>
      /// Every call returns the same shared array, so changes made through it are seen by all later
      /// readers.
      /// </summary>
      public static
      UserAuthority[] Collection { get { return s_arrAuthorities; } }

      public static readonly UserAuthority God;
      public static readonly UserAuthority Admin;
      public static readonly UserAuthority PowerUser;
      public static readonly UserAuthority User;

      private static UserAuthority[] s_arrAuthorities;
   }
}
