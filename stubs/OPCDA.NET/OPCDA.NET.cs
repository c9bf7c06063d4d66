// Stand-in for the OPC DA client library that 001_Communication/src/OPC/OPCDAClient.cs is written
// against, and for the OPC DA server that library reaches over COM: neither can be had here. It
// holds one simulated OPC DA server in this process, on this machine, with only the members that
// OPCDAClient.cs calls, plus SimulatedServer.Write, which plays the server's part by changing an
// item's value.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Runtime.InteropServices;
using System.Threading;
using OPC.Common;
using OPCDA;
using OPCDA.NET;

namespace OPC.Common
{
    /// <summary>
    /// The machine that a connection goes to, and the account it uses there. The simulated server
    /// takes any account.
    /// </summary>
    public class Host
    {
        public string HostName { get; set; }
        public string Domain { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
    }
}

namespace OPCDA
{
    /// <summary>
    /// The simulated server runs whenever a client is connected.
    /// </summary>
    public enum OPCSERVERSTATE
    {
        Running = 1
    }

    public struct SERVERSTATUS
    {
        public OPCSERVERSTATE eServerState;
    }

    public class OPCItemDef
    {
        public string ItemID;
    }

    /// <summary>
    /// One item's value as a data change delivers it. TimeStamp is the time as a Windows file
    /// time, TimeStampNet the same time as a DateTime.
    /// </summary>
    public class OPCItemState
    {
        public int HandleClient;
        public object DataValue;
        public DateTime TimeStampNet;
        public int Error;
        public long TimeStamp;
        public short Quality;
    }
}

namespace OPCDA.NET
{
    /// <summary>
    /// The one OPC DA server of this machine. Its items are made when a group first adds them, with
    /// no value; Write gives an item a new value, which refresh groups then deliver.
    /// </summary>
    public static class SimulatedServer
    {
        public const string Name = "Simulated.OPCDA.1";

        /// <summary>
        /// Quality "good" in OPC DA's quality bits.
        /// </summary>
        internal const short QualityGood = 0xC0;

        internal static readonly object Sync = new object();
        static readonly Dictionary<string, ItemValue> values = new Dictionary<string, ItemValue>(StringComparer.OrdinalIgnoreCase);

        internal class ItemValue
        {
            public object Data;
            public DateTime Time = DateTime.Now;
            public long Version;
        }

        public static void Write(string itemID, object value)
        {
            lock (Sync)
            {
                ItemValue item = Item(itemID);
                item.Data = value;
                item.Time = DateTime.Now;
                item.Version++;
            }
        }

        internal static ItemValue Item(string itemID)
        {
            ItemValue item;
            if (!values.TryGetValue(itemID, out item))
            {
                item = new ItemValue();
                values.Add(itemID, item);
            }
            return item;
        }

        internal static bool IsThisHost(string hostName)
        {
            return string.Equals(hostName, "localhost", StringComparison.OrdinalIgnoreCase)
                || string.Equals(hostName, Environment.MachineName, StringComparison.OrdinalIgnoreCase)
                || string.Equals(hostName, Dns.GetHostName(), StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// What a COM connect or browse gives for a server or host that is not there.
        /// </summary>
        internal static COMException NotFound(string what)
        {
            return new COMException(what + " not found", unchecked((int)0x80040154));
        }
    }

    public class OpcServer
    {
        public bool isConnectedDA { get; private set; }

        /// <summary>
        /// Returns 0 on success; a host other than this machine, or a server name other than the
        /// simulated server's, throws a COMException.
        /// </summary>
        public int Connect(Host host, string serverName)
        {
            if (!SimulatedServer.IsThisHost(host.HostName))
                throw SimulatedServer.NotFound("Host " + host.HostName);
            if (!string.Equals(serverName, SimulatedServer.Name, StringComparison.OrdinalIgnoreCase))
                throw SimulatedServer.NotFound("OPC server " + serverName);
            isConnectedDA = true;
            return 0;
        }

        public void Disconnect()
        {
            isConnectedDA = false;
        }

        public void GetStatus(out SERVERSTATUS status)
        {
            status = new SERVERSTATUS { eServerState = OPCSERVERSTATE.Running };
        }
    }

    public class ItemDef
    {
        public OPCItemDef OpcIDef;
        internal int HandleClient;
        internal SimulatedServer.ItemValue Value;
        // The value's version that this group delivered last; -1 until the first delivery.
        internal long SentVersion = -1;
    }

    /// <summary>
    /// A group of items of one connected server, each added with a client handle of its own.
    /// </summary>
    public class SyncIOGroup : IDisposable
    {
        static int lastHandle;
        protected readonly List<ItemDef> items = new List<ItemDef>();

        public SyncIOGroup(OpcServer server)
        {
        }

        public ItemDef Item(string itemID)
        {
            lock (SimulatedServer.Sync)
                return items.FirstOrDefault(d => string.Equals(d.OpcIDef.ItemID, itemID, StringComparison.OrdinalIgnoreCase));
        }

        public void Add(string itemID)
        {
            lock (SimulatedServer.Sync)
            {
                if (Item(itemID) == null)
                    items.Add(new ItemDef
                    {
                        OpcIDef = new OPCItemDef { ItemID = itemID },
                        HandleClient = Interlocked.Increment(ref lastHandle),
                        Value = SimulatedServer.Item(itemID)
                    });
            }
        }

        /// <summary>
        /// Every item is accepted, so every error code is 0.
        /// </summary>
        public void Add(string[] itemIDs, out int[] errors)
        {
            foreach (string itemID in itemIDs)
                Add(itemID);
            errors = new int[itemIDs.Length];
        }

        public void Remove(string itemID)
        {
            lock (SimulatedServer.Sync)
                items.Remove(Item(itemID));
        }

        public ItemDef FindClientHandle(int handleClient)
        {
            lock (SimulatedServer.Sync)
                return items.FirstOrDefault(d => d.HandleClient == handleClient);
        }

        public virtual void Dispose()
        {
        }
    }

    public delegate void DataChangeEventHandler(object sender, DataChangeEventArgs e);

    public class DataChangeEventArgs : EventArgs
    {
        public OPCItemState[] sts;
    }

    /// <summary>
    /// An active group: at its update rate it sends one data change with every item whose value
    /// changed since it last sent it, and with every item added since.
    /// </summary>
    public class RefreshGroup : SyncIOGroup
    {
        readonly DataChangeEventHandler handler;
        readonly Timer timer;

        public RefreshGroup(OpcServer server, DataChangeEventHandler handler) : this(server, handler, 500)
        {
        }

        public RefreshGroup(OpcServer server, DataChangeEventHandler handler, int updateRate) : base(server)
        {
            this.handler = handler;
            timer = new Timer(state => Refresh(), null, updateRate, updateRate);
        }

        void Refresh()
        {
            OPCItemState[] changed;
            lock (SimulatedServer.Sync)
            {
                changed = items.Where(d => d.SentVersion != d.Value.Version).Select(d =>
                {
                    d.SentVersion = d.Value.Version;
                    return new OPCItemState
                    {
                        HandleClient = d.HandleClient,
                        DataValue = d.Value.Data,
                        TimeStampNet = d.Value.Time,
                        TimeStamp = d.Value.Time.ToFileTime(),
                        Quality = SimulatedServer.QualityGood
                    };
                }).ToArray();
            }
            if (changed.Length > 0)
                handler(this, new DataChangeEventArgs { sts = changed });
        }

        public override void Dispose()
        {
            timer.Dispose();
        }
    }
}

namespace OPC
{
    public class OpcServerBrowser
    {
        readonly string hostName;

        public OpcServerBrowser(string hostName)
        {
            this.hostName = hostName;
        }

        public void GetServerList(out string[] serverNames)
        {
            if (!SimulatedServer.IsThisHost(hostName))
                throw SimulatedServer.NotFound("Host " + hostName);
            serverNames = new[] { SimulatedServer.Name };
        }
    }
}
