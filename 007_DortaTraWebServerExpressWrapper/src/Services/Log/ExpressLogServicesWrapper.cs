/*
 * Forwards logging calls and event subscriptions to the static db.LogServices and keeps no state
 * of its own, so every instance works on the same log.
 */
using System;
using DortaTra.Database;
using db = DortaTra.Database.Database;

namespace DortaTra.WebServer.ExpressWrapper.Services.Log
{
    public class ExpressLogServicesWrapper : IExpressLogServicesWrapper
    {
        public int MaxLogMessageLength
        {
            // Fixed at 255; nothing in this class shortens messages to that length.
            get { return 255; }
        }
        public event EventHandler<Logging.EventArgsLog> LogEntryAdded
        {
            // Handlers attach directly to db.LogServices, so they stay subscribed until they are
            // removed through this event.
            add {db.LogServices.LogEntryAdded += value;}
            remove {db.LogServices.LogEntryAdded -= value;}
        }

        public event EventHandler<EventArgs> LogEntriesDeleted
        {
            add {db.LogServices.LogEntriesDeleted += value;}
            remove {db.LogServices.LogEntriesDeleted -= value;}
        }

        public void Write(Logging.LogEntryType type, string message)
        {
            db.LogServices.Write(type, message, true);
        }

        public void Write(string username, Logging.LogEntryType type, string message)
        {
            db.LogServices.Write(username, type, message, true); 
        }

        public bool Delete(DateTime endDate)
        {
            return db.LogServices.Delete(endDate);
        }

        public bool DeleteAll()
        {
            return db.LogServices.DeleteAll();
        }

        public string GetLogTypeName(Logging.LogEntryType type)
        {
            return db.LogServices.GetLogTypeName(type);
        }


    }
}
