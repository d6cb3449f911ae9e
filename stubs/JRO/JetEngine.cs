// Stand-in for the JRO (Microsoft Jet and Replication Objects 2.6) COM interop assembly, written
// from its one caller (004 DatabaseConnectionAccess.Compact). It hands the call on to the
// registered "JRO.JetEngine" COM object by late binding; where Jet is not installed (any system
// but Windows with the Jet 4.0 engine) creating the engine throws, as the COM interop would.
using System;
using System.Reflection;
using System.Runtime.InteropServices;

namespace JRO
{
    /// <summary>The Jet engine: compacts an Access database into a new file.</summary>
    public interface JetEngine
    {
        void CompactDatabase(string SourceConnection, string Destconnection);
    }

    /// <summary>The creatable class behind JetEngine.</summary>
    public class JetEngineClass : JetEngine
    {
        const string ProgID = "JRO.JetEngine";

        /// <summary>
        /// Compacts the database named by the source connection string into the file named by
        /// the destination connection string, which must not exist yet.
        /// </summary>
        public virtual void CompactDatabase(string SourceConnection, string Destconnection)
        {
            Type typeEngine = Type.GetTypeFromProgID(ProgID, false);
            if (typeEngine == null)
            {
                throw new COMException("The Jet engine (" + ProgID + ") is not registered on this system.");
            }

            object oEngine = Activator.CreateInstance(typeEngine);
            try
            {
                typeEngine.InvokeMember("CompactDatabase", BindingFlags.InvokeMethod, null, oEngine,
                    new object[] { SourceConnection, Destconnection });
            }
            catch (TargetInvocationException ex) when (ex.InnerException != null)
            {
                throw ex.InnerException;
            }
            finally
            {
                if (Marshal.IsComObject(oEngine))
                {
                    Marshal.ReleaseComObject(oEngine);
                }
            }
        }
    }
}
