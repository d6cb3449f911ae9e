/*
 * Turns a dynamic permission object into a dictionary keyed by flag name: one method copies the
 * read, write, modify and remove flags, the other the execute flag. Both return null for null
 * input instead of an empty dictionary.
 */
using System.Collections.Generic;

namespace LORLEDOR.Communication.Socket
{
    using Core;

    public partial class SocketUtility
    {
        public Dictionary<string, object> GetPermissionDictionary(dynamic permission)
        {
            if (permission == null)
            {
                return null;
            }
            var result = new Dictionary<string, object>();

            // Members are resolved at runtime, so the argument must expose all four.
            result.Add("read", permission.read);
            result.Add("write", permission.write);
            result.Add("modify", permission.modify);
            result.Add("remove", permission.remove);

            return result;
        }
        public Dictionary<string, object> GetPermissionExDictionary(dynamic permissionEx)
        {
            if (permissionEx == null)
            {
                return null;
            }
            var result = new Dictionary<string, object>();

            // Only the execute flag is copied here.
            result.Add("execute", permissionEx.execute);

            return result;
        }
    }
}
