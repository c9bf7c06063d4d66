/*
 * Tests OPCDAClient against the simulated OPC DA server in SimulatedServer. The cases cover
 * listing servers, connecting with two overloads, reading status, disconnecting, failing on an
 * unknown server name, and data changes for added and removed items. Data changes arrive on
 * another thread, so the change test gathers them in a BlockingCollection and waits with a time
 * limit instead of sleeping.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Runtime.InteropServices;
using Communication.OPC;
using OPCDA.NET;
using Xunit;

/// <summary>
/// OPCDAClient against the simulated OPC DA server of the stand-in (stubs/OPCDA.NET).
/// </summary>
public class OpcDaClientTests
{
    /// <summary>
    /// xUnit makes a new instance per test, so each test gets its own client and its own event
    /// subscriptions.
    /// </summary>
    readonly OPCDAClient client = new OPCDAClient();

    [Fact]
    public void ListsConnectsWithBothOverloadsReadsTheStatusAndDisconnects()
    {
        string[] servers = null;
        client.GetOPCServerList(ref servers, "localhost");
        Assert.Equal(new[] { SimulatedServer.Name }, servers);

        OpcServer server = null;
        client.ConnectOPCServer(ref server, "localhost", SimulatedServer.Name);
        Assert.Equal("Running", client.GetOPCStatus(ref server));
        Assert.True(client.DisconnectOPCServer(ref server));
        Assert.Equal("Disconnected", client.GetOPCStatus(ref server));

        // The longer overload takes a host, three account strings, the server name and a number.
        // The host may also be the machine name.
        client.ConnectOPCServer(ref server, Environment.MachineName, "", "operator", "secret", SimulatedServer.Name, 100);
        Assert.Equal("Running", client.GetOPCStatus(ref server));
        Assert.True(client.DisconnectOPCServer(ref server));
    }

    [Fact]
    public void ConnectingToAServerThatIsNotThereThrows()
    {
        OpcServer server = null;
        // ConnectOPCServer lets the COMException for an unknown server name reach the caller.
        Assert.Throws<COMException>(() => client.ConnectOPCServer(ref server, "localhost", "No.Such.Server.1"));
    }

    [Fact]
    public void AddedItemsReportTheirChangesUntilRemoved()
    {
        OpcServer server = null;
        client.ConnectOPCServer(ref server, "localhost", SimulatedServer.Name, 50);
        var changes = new BlockingCollection<OPCItemStateList>();
        client.OnDataChange += states => states.ForEach(changes.Add);
        // Takes the next change or fails the test after 2000 ms, so a missing change fails the
        // test instead of hanging it.
        Func<OPCItemStateList> next = () =>
        {
            OPCItemStateList state;
            Assert.True(changes.TryTake(out state, 2000), "no data change came");
            return state;
        };

        // Added items come first with their current values.
        client.AddItemToOPC("Test.Level");
        client.AddItemToOPC(new[] { "Test.Speed", "Test.Valve" });
        // The three first changes may come in any order, so their ids are sorted before comparing.
        Assert.Equal(new[] { "Test.Level", "Test.Speed", "Test.Valve" }, new[] { next(), next(), next() }.Select(s => s.ItemID).OrderBy(id => id));

        SimulatedServer.Write("Test.Speed", 1450);
        OPCItemStateList speed = next();
        Assert.Equal("Test.Speed", speed.ItemID);
        Assert.Equal(1450, speed.DataValue);

        client.RemoveItemFromOPC("Test.Level");
        client.RemoveItemFromOPC(new[] { "Test.Speed" });
        SimulatedServer.Write("Test.Level", 1.5);
        SimulatedServer.Write("Test.Speed", 0);
        SimulatedServer.Write("Test.Valve", true);
        Assert.Equal("Test.Valve", next().ItemID);
        // Test.Level and Test.Speed are no longer in the group, so their writes send nothing, and
        // nothing more arrives within 300 ms.
        Assert.False(changes.TryTake(out speed, 300));

        Assert.True(client.DisconnectOPCServer(ref server));
    }
}
