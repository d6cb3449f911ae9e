// Stand-in for the OPC DA server program DortaTra.OpcServer.exe. It hosts the managed bridge
// (AppWrapper/AppCallback) over the NSPlugin stand-in, offers IOpcServerRemoteController at
// ipc://DortaTra.OpcServer/OpcServerRemoteController.rem, keeps the items it is sent with their
// values, qualities and timestamps in the server cache, and prints every call.
// Commands on standard input: "list" prints the cached items, "quit" shuts the server down.
// Items in a config file DortaTra.OpcServer.OpcConfig beside the program are loaded at start.
using System;
using System.Globalization;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Threading;
using Bribelio.DortaTra.Opc;

namespace DortaTra.OpcServer
{
    /// <summary>The remote controller the client talks to; each call goes on to the plug-in.</summary>
    public class OpcServerRemoteController : MarshalByRefObject, IOpcServerRemoteController
    {
        public DateTime LastHeartbeat { get; private set; }

        public override object InitializeLifetimeService()
        {
            // Lives as long as the program.
            return null;
        }

        public void SendHeartbeat()
        {
            LastHeartbeat = DateTime.Now;
            Program.Print("heartbeat");
        }

        public void DaAddItem(int iHandle, string sName, OpcDaItemData data)
        {
            int ret = AppWrapper.m_drv.CreateItem(iHandle, sName, data.Value, data.Quality.ToInt16(), data.TimeStamp);
            Program.Print("add    " + Program.Describe(iHandle, sName, data.Value, data.Quality.ToInt16(), data.TimeStamp) + Program.Result(ret));
        }

        public void DaUpdateItem(int iHandle, string sName, OpcDaItemData data)
        {
            int ret = AppWrapper.m_drv.UpdateItem(iHandle, data.Value, data.Quality.ToInt16(), data.TimeStamp);
            // The client sends only updates; an item seen for the first time is added.
            if (ret == NSPlugin.AppPlugin.OPC_E_INVALIDHANDLE)
            {
                ret = AppWrapper.m_drv.CreateItem(iHandle, sName, data.Value, data.Quality.ToInt16(), data.TimeStamp);
            }
            Program.Print("update " + Program.Describe(iHandle, sName, data.Value, data.Quality.ToInt16(), data.TimeStamp) + Program.Result(ret));
        }
    }

    public static class Program
    {
        private static readonly object s_printLock = new object();

        public static int Main(string[] args)
        {
            foreach (string arg in args)
            {
                if (arg.Equals("/Service", StringComparison.OrdinalIgnoreCase) || arg.Equals("/UnregServer", StringComparison.OrdinalIgnoreCase))
                {
                    Console.Error.WriteLine("Windows service registration is not available here; run the program without arguments.");
                    return 1;
                }
            }

            AppWrapper.mciInit();
            AppWrapper.mciCreateDelegates();

            ConfigOpcServer cfg = OpcServerConfigReader.Read();
            if (cfg != null)
            {
                int iLoaded = 0;
                foreach (ConfigOpcDaItem cfgItem in cfg.DA.Items)
                {
                    AppWrapper.m_drv.CreateItem(cfgItem.Handle, cfgItem.Name, cfgItem.Data.Value, cfgItem.Data.Quality.ToInt16(), cfgItem.Data.TimeStamp);
                    iLoaded++;
                }
                Print("loaded " + iLoaded + " items from " + Constants.OpcServerConfigFileName);
                cfg.Dispose();
            }

            ChannelServices.RegisterChannel(new IpcServerChannel(Constants.OpcServerRemoteControllerPortName), false);
            RemotingServices.Marshal(new OpcServerRemoteController(), Constants.OpcServerRemoteControllerObjectName);
            AppWrapper.m_drv.ChangeServerState((int)tagOPCSERVERSTATE.OPC_STATUS_RUNNING);
            Print("listening on " + Constants.OpcServerRemoteControllerUrl + " (commands: list, quit)");

            Thread input = new Thread(ReadCommands);
            input.IsBackground = true;
            input.Start();

            OpcServerNative.ShutdownRequested.WaitOne();
            AppWrapper.mciShutdownSignal();
            List();
            Print("shut down: " + OpcServerNative.ShutdownReason);
            return 0;
        }

        private static void ReadCommands()
        {
            string sLine;
            while ((sLine = Console.ReadLine()) != null)
            {
                switch (sLine.Trim().ToLowerInvariant())
                {
                    case "list":
                        List();
                        break;
                    case "quit":
                        AppWrapper.m_drv.RequestShutdown("quit command");
                        break;
                }
            }
            // With no input (started in the background) the server runs until it is killed.
        }

        private static unsafe void List()
        {
            COpcDaCache* cache = OpcServerNative.GetCache();
            OpcCacheItem[] items = OpcServerNative.GetCacheItems(cache);
            Print("state " + cache->State + ", " + items.Length + " items");
            foreach (OpcCacheItem item in items)
            {
                Print("  " + Describe(item.Handle, item.ItemID, item.Value, item.Quality, item.TimeStamp));
            }
        }

        public static string Describe(int iHandle, string sName, object value, short siQuality, DateTime timeStamp)
        {
            OpcDaItemQuality quality = new OpcDaItemQuality(siQuality);
            string sQuality = quality.IsGood() ? "good" : quality.IsBad() ? "bad" : quality.IsUncertain() ? "uncertain" : "?";
            return String.Format(CultureInfo.InvariantCulture, "#{0} {1} = {2} [{3} 0x{4:X2}] @ {5:yyyy-MM-dd HH:mm:ss.fff}",
                                 iHandle, sName, value, sQuality, siQuality, timeStamp);
        }

        public static string Result(int ret)
        {
            return ret < 0 ? String.Format(" (error 0x{0:X8})", ret) : String.Empty;
        }

        public static void Print(string sText)
        {
            lock (s_printLock)
            {
                Console.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff", CultureInfo.InvariantCulture) + " " + sText);
            }
        }
    }
}
