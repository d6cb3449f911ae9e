/*
 * Flattens a dynamically typed permissions object into a string-keyed dictionary that can be sent,
 * with one entry per permission area built by either GetPermissionDictionary or
 * GetPermissionExDictionary.
 */
using System;
using System.Collections.Generic;
namespace LORLEDOR.Communication.Socket
{ 
    public partial class SocketUtility
    { 
        public Dictionary<string, object> GetPermissionsDictionary(dynamic permissions)
        {   
            // A null input yields null rather than an empty dictionary, so callers must check the
            // result.
            if (permissions== null)
                return null;

            // Convert the classes to a Dictionary object we can send
            Dictionary<string, object> d = new Dictionary<string, object>();

            // Members are bound at runtime through dynamic, so a missing property throws when this
            // runs, not at compile time.
            d.Add("authentication", GetPermissionExDictionary(permissions.authentication));
            d.Add("calibration", GetPermissionDictionary(permissions.calibration));
            d.Add("command", GetPermissionExDictionary(permissions.command));
            d.Add("dataRecord", GetPermissionDictionary(permissions.dataRecord));
            d.Add("dataReport", GetPermissionDictionary(permissions.dataReport));
            d.Add("importExport", GetPermissionDictionary(permissions.importExport));
            d.Add("instrument", GetPermissionDictionary(permissions.instrument));
            d.Add("location", GetPermissionDictionary(permissions.location));
            // Authentication, command, realTimeData and status use the Ex conversion; the other
            // areas use the plain one.
            d.Add("realTimeData", GetPermissionExDictionary(permissions.realTimeData));
            d.Add("recipe", GetPermissionDictionary(permissions.recipe));
            d.Add("screen", GetPermissionDictionary(permissions.screen));
            d.Add("setting", GetPermissionDictionary(permissions.setting));
            d.Add("status", GetPermissionExDictionary(permissions.status));
            d.Add("user", GetPermissionDictionary(permissions.user));


            // The dictionary holds fourteen keys, all distinct, so none of the Add calls can fail
            // on a duplicate key.
            return d;
        }

    }  
}
