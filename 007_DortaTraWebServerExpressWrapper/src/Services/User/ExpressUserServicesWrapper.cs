/*
 * Implements IExpressUserServicesWrapper by forwarding every member to the static UserServices, so
 * callers can depend on an interface instead of the static class. The events use custom add and
 * remove accessors, so handlers attach directly to the static UserServices events. Removing a
 * handler through the wrapper detaches it from that same static event. The property setters write
 * to shared static state, so every wrapper instance sees the same current user.
 */
using DortaTra.Database.Database;
using static DortaTra.Database.Database.DatabaseServices;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Security.Cryptography;
using System.Collections;
using Security;
using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.User
{
    public class ExpressUserServicesWrapper : IExpressUserServicesWrapper
    {
        public IEnumerable<ConfigUser> GetUsers()
        {
            // Cast is deferred, so any item that is not a ConfigUser throws InvalidCastException
            // only when the sequence is enumerated.
            return UserServices.Items.Cast<ConfigUser>();
        }

        /// <summary>
        /// No handler is stored on the wrapper itself. Subscribing twice attaches twice to
        /// UserServices.AddedUser.
        /// </summary>
        public event EventHandler<EventArgsUser> UserAdded
        {
            add { UserServices.AddedUser += value; }
            remove { UserServices.AddedUser -= value; }
        }

        public event EventHandler<EventArgsUser> UserModified
        {
            add { UserServices.ModifiedUser += value; }
            remove { UserServices.ModifiedUser -= value; }
        }

        public event EventHandler<EventArgsUser> UserRemoved
        {
            add { UserServices.RemovedUser += value; }
            remove { UserServices.RemovedUser -= value; }
        }

        public Security.ConfigUser CurrentUser
        {
            get { return UserServices.CurrentUser; }
            // Writes straight to UserServices, so the change is visible to all code that reads the
            // current user there.
            set { UserServices.CurrentUser = value; }
        }

        public int CurrentUserID
        {
            get { return UserServices.CurrentUserID; }
            set { UserServices.CurrentUserID = value; }
        }

        /// <summary>
        /// Read-only here; the value comes from UserServices.
        /// </summary>
        public int GodUserID
        {
            get { return UserServices.GodUserID; }
        }

        public UserCollection Items
        {
            // Returns the same collection that UserServices holds, not a separate copy made by
            // this property.
            get { return UserServices.Items; }
        }

        public string EncryptPassword(string password)
        {
            return UserServices.EncryptPassword(password);
        }

        public bool IsLoginNameValid(string loginName)
        {
            return UserServices.IsLoginNameValid(loginName);
        }

        public bool IsLoginPasswordValid(string password)
        {
            return UserServices.IsLoginPasswordValid(password);
        }

        public void LogChanges(ConfigUser newUser, ConfigUser oldUser)
        {
            UserServices.LogChanges(newUser, oldUser);
        }

        public bool Update(int userId)
        {
            return UserServices.Update(userId);
        }
    }
}
