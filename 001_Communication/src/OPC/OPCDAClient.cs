/*
 * Manages a connection to an OPC DA server through the OPCDA.NET library, with one synchronous
 * group and one refresh group per instance. ConnectOPCServer must run first. It connects the
 * caller's OpcServer and creates both groups, binding the refresh group's data-change callback to
 * DataChangeHandler. The item add and remove calls then act on both groups. While OnDataChange has
 * subscribers, each refresh callback is copied into a list of OPCItemStateList and raised through
 * it. DisconnectOPCServer disposes both groups and drops all subscribers.
 */
using System;
using System.Collections.Generic;
using OPC.Common;
using OPCDA;
using OPCDA.NET;

namespace Communication.OPC
{
    public class OPCDAClient
    {
        /// <summary>
        /// Used to look up items by tag name; it is null until a connect and again after a
        /// disconnect.
        /// </summary>
        OPCDA.NET.SyncIOGroup ReadWriteGroup;
        /// <summary>
        /// Receives data changes and calls DataChangeHandler; it is built with the refresh rate
        /// passed at connect.
        /// </summary>
        OPCDA.NET.RefreshGroup AsyncRefrGroup;

        /// <summary>
        /// Gets one list per callback, in the order the server reported the items.
        /// DisconnectOPCServer sets it to null, so subscribers must attach again after
        /// reconnecting.
        /// </summary>
        public event System.Action<List<OPCItemStateList>> OnDataChange;
        /// <summary>
        /// Holds the browser from the most recent GetOPCServerList call.
        /// </summary>
        global::OPC.OpcServerBrowser AnOPCServerBrowser;


        #region Public

        /// <summary>
        /// Connects only when pobjOPCServer is null or not connected. It then replaces the caller's
        /// reference with a new OpcServer and returns the LCID from Connect. If the server is
        /// already connected, nothing changes and -1 is returned, so -1 alone does not mean
        /// failure. A pintRate of 0 uses the RefreshGroup constructor without a rate. Exceptions
        /// are rethrown.
        /// </summary>
        public int ConnectOPCServer(ref OpcServer pobjOPCServer, string pstrHostName,
                                   string pstrDomainName, string pstrUserName,
                                   string pstrPassword, string pstrServerName,  int pintRate = 0)
        {
            int ServerLCID = -1;
            try
            {
                if (pobjOPCServer == null || !pobjOPCServer.isConnectedDA)
                {
                    pobjOPCServer = new OpcServer();

                    var host = new Host
                    {
                        HostName = pstrHostName,
                        Domain = pstrDomainName,
                        UserName = pstrUserName,
                        Password = pstrPassword
                    };
                    ServerLCID = pobjOPCServer.Connect(host, pstrServerName);

                    // Both groups must be created after Connect succeeds, because they bind to the
                    // connected server. If either is missing, AddItemToOPC fails with a
                    // NullReferenceException. The groups of a connection that dropped without a
                    // disconnect are released first.
                    ReadWriteGroup?.Dispose();
                    AsyncRefrGroup?.Dispose();
                    ReadWriteGroup = new SyncIOGroup(pobjOPCServer);

                    var handler = new DataChangeEventHandler(DataChangeHandler);
                    
                    if (pintRate == 0)
                    {
                        AsyncRefrGroup = new RefreshGroup(pobjOPCServer, handler);
                    }
                    else
                    {
                        AsyncRefrGroup = new RefreshGroup(pobjOPCServer, handler, pintRate);
                    }


                    return ServerLCID;
                }
                else
                {
                    return ServerLCID;
                }
                
                

            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Works like the overload above but connects with the host name alone, without domain,
        /// user name or password.
        /// </summary>
        public int ConnectOPCServer(ref OpcServer pobjOPCServer, string pstrHostName, string pstrServerName,  int pintRate = 0)
        {
            int ServerLCID = -1;
            try
            {
                if (pobjOPCServer == null || !pobjOPCServer.isConnectedDA)
                {
                    pobjOPCServer = new OpcServer();

                    var host = new Host { HostName = pstrHostName };
                    ServerLCID = pobjOPCServer.Connect(host, pstrServerName);

                    ReadWriteGroup?.Dispose();
                    AsyncRefrGroup?.Dispose();
                    ReadWriteGroup = new SyncIOGroup(pobjOPCServer);

                    var handler = new DataChangeEventHandler(DataChangeHandler);
                    
                    if (pintRate == 0)
                    {
                        AsyncRefrGroup = new RefreshGroup(pobjOPCServer, handler);
                    }
                    else
                    {
                        AsyncRefrGroup = new RefreshGroup(pobjOPCServer, handler, pintRate);
                    }

                    return ServerLCID;
                }
                else
                {
                    return ServerLCID;
                }
                

            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns true only after disconnecting a connected server. The caller's reference is then
        /// replaced by a new unconnected OpcServer, so a later ConnectOPCServer call connects
        /// again. A null server, or any exception from Disconnect or Dispose, yields false. If
        /// Disconnect throws, the groups stay in place.
        /// </summary>
        public bool DisconnectOPCServer(ref OpcServer pobjOPCServer)
        {
            try
            {
                if (pobjOPCServer.isConnectedDA)
                {
                    pobjOPCServer.Disconnect();
                    ReadWriteGroup.Dispose();
                    AsyncRefrGroup.Dispose();
                    ReadWriteGroup = null;
                    AsyncRefrGroup = null;
                    pobjOPCServer = new OpcServer();
                    OnDataChange = null;
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary>
        /// Looks up the tag in the synchronous group first, so it is added there only once. The
        /// refresh group then gets the ItemID from the item definition, whether or not the tag was
        /// already present.
        /// </summary>
        public void AddItemToOPC(string pstrTagName)
        {
            try
            {
                ItemDef curItem =ReadWriteGroup.Item(pstrTagName);
                if (curItem == null)
                {
                    ReadWriteGroup.Add(pstrTagName);
                    curItem = ReadWriteGroup.Item(pstrTagName);
                }

                if (curItem != null)
                {
                    AsyncRefrGroup.Add(curItem.OpcIDef.ItemID);
                }


            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Creates a new browser for pHostName on each call and writes the server names into
        /// pstrOPCServerList.
        /// </summary>
        public void GetOPCServerList(ref string[] pstrOPCServerList, string pHostName)
        {
            try
            {
                AnOPCServerBrowser = new global::OPC.OpcServerBrowser(pHostName);
                AnOPCServerBrowser.GetServerList(out pstrOPCServerList);
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the name of the server state reported by GetStatus, or "Disconnected" when the
        /// server is not connected. A null server throws, and the exception is rethrown.
        /// </summary>
        public string GetOPCStatus(ref OpcServer pobjOPCServer)
        {
            try
            {
                if (pobjOPCServer.isConnectedDA)
                {
                    SERVERSTATUS stat;
                    pobjOPCServer.GetStatus(out stat);
                    return stat.eServerState.ToString();
                }
                else
                {
                    return "Disconnected";
                }

            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// A tag not found in the synchronous group is ignored.
        /// </summary>
        public void RemoveItemFromOPC(string pstrTagName)
        {
            try
            {
                ItemDef curItem = ReadWriteGroup.Item(pstrTagName);
                // An existing item is removed from the refresh group, using its ItemID, and then
                // from the synchronous group.
                if (curItem != null)
                {
                    AsyncRefrGroup.Remove(curItem.OpcIDef.ItemID);
                    ReadWriteGroup.Remove(pstrTagName);
                }


            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Adds all tag names to both groups with one call each, with no check for items already
        /// present.
        /// </summary>
        public void AddItemToOPC(string[] parrstrTagName)
        {
            try
            {
                int[] arrErrors=new int[parrstrTagName.Length];
                ReadWriteGroup.Add(parrstrTagName, out arrErrors);
                AsyncRefrGroup.Add(parrstrTagName, out arrErrors);
                
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Removes each tag by name from both groups. The refresh group also gets the tag name,
        /// whereas the single-tag overload passes the ItemID. An exception stops the loop and
        /// leaves the remaining tags in place.
        /// </summary>
        public void RemoveItemFromOPC(string[] parrstrTagName)
        {
            try
            {
                foreach (string curItem in parrstrTagName)
                {
                    ReadWriteGroup.Remove(curItem);
                    AsyncRefrGroup.Remove(curItem);
                }
            }
            catch (Exception ex)
            {
                throw;
            }
        }
        #endregion

        /// <summary>
        /// This callback is registered with the refresh group at connect. When OnDataChange has no
        /// subscribers, the incoming states are ignored. Otherwise each state is copied field by
        /// field, in the order of e.sts.
        /// </summary>
        internal void DataChangeHandler(object sender, DataChangeEventArgs e)
        {
            try
            {
                if(OnDataChange != null)
                {
                    var data=new List<OPCItemStateList>();

                    for (var index = 0; index < e.sts.Length; index++)
                    {
                        var state = new OPCItemStateList
                        {
                            HandleClient = e.sts[index].HandleClient,
                            DataValue = e.sts[index].DataValue,
                            TimeStampNet = e.sts[index].TimeStampNet,
                            Error = e.sts[index].Error,
                            TimeStamp = e.sts[index].TimeStamp,
                            Quality = e.sts[index].Quality
                        };

                        try
                        {
                            // The ItemID is found through the client handle. If the lookup or
                            // member access throws, the exception is dropped and ItemID stays
                            // null, while the other fields are still delivered.
                            state.ItemID = ((SyncIOGroup) AsyncRefrGroup).FindClientHandle(e.sts[index].HandleClient).OpcIDef.ItemID;
                        }
                        catch (Exception)
                        {
                        }

                        data.Add(state);
                    }

                    OnDataChange(data);
                }
            }
            catch (Exception ex)
            {
                throw;
            }
        }

    }

    /// <summary>
    /// Represents one changed item from a refresh callback, as copied by DataChangeHandler; ItemID
    /// is null when the handle lookup failed.
    /// </summary>
    public class OPCItemStateList
    {
        public int HandleClient { get; set; }
        public object DataValue { get; set; }
        public DateTime TimeStampNet { get; set; }
        public short Quality { get; set; }
        public int Error { get; set; }
        public long TimeStamp { get; set; }
        public string ItemID { get; set; }
    }
}
