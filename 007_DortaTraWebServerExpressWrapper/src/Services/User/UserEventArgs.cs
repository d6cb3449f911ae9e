/*
 * Event arguments that carry an ILorledorUser, which can also be replaced after construction
 * through its public setter.
 */
using System;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using Security;

namespace DortaTra.WebServer.ExpressWrapper.Services.User
{
    public class UserEventArgs : EventArgs
    {
        public ILorledorUser User { get; set; }

        public UserEventArgs(ILorledorUser user)
        {
            User = user;
        }
    }
}
