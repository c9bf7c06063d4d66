/*
 * Runs each job of the library once, in order, and prints each result: a Modbus CRC over a fixed
 * six-byte frame, then a serial Modbus RTU session, a Modbus TCP session and an OPC DA session.
 * Each Modbus session opens its connection, writes registers, a float and coils, and reads back
 * from one address in each of the four address ranges before closing. The OPC part subscribes to
 * data changes, adds items, changes their values through SimulatedServer and removes them. It
 * sleeps between these steps so that data changes can arrive before the next step runs.
 */
using System;
using System.IO.Ports;
using System.Net.Sockets;
using System.Threading;
using Communication;
using Communication.OPC;
using Communication.Serial;
using Communication.TCP;
using OPCDA.NET;

/// <summary>
/// The library's example: calls each of its jobs once and prints what comes back. It runs against
/// the stand-ins, through stubs/devices (see README.md).
/// </summary>
static class Program
{
    /// <summary>
    /// Passed as the last argument of every Modbus read and write.
    /// </summary>
    const int Timeout = 1000;

    static void Main()
    {
        byte crcLow = 0, crcHigh = 0;
        // The low and high CRC bytes come back through the ref arguments. For this frame they are
        // C5 and CD, which a Modbus RTU frame appends in that order.
        new CRC().mbus_CalcCRCBytes(new byte[] { 1, 3, 0, 0, 0, 10 }, 6, ref crcLow, ref crcHigh);
        Console.WriteLine("CRC of 01 03 00 00 00 0A: {0:X2} {1:X2}", crcLow, crcHigh);

        var modbus = new Modbus();
        var port = new SerialPort();
        Console.WriteLine("serial open: " + modbus.OpenPort(ref port, "/dev/ttyUSB0", 9600, "None", 8, 1, 0, false, false, 4096, 4096, Timeout));
        Print("serial write register 40001 = 1234", modbus.WriteSingleRegister(port, 1, 40001, 1234, Timeout));
        Print("serial write registers 40002, 40003 = 5, 6", modbus.WriteMultipleRegister(port, 1, 40002, 2, 4, new ushort[] { 5, 6 }, Timeout));
        // One float fills two registers, so the count is 2 and the byte count is 4, the same as
        // for two ushort values.
        Print("serial write float 40004 = 1.5", modbus.WriteMultipleRegister(port, 1, 40004, 2, 4, new[] { 1.5f }, Timeout));
        Print("serial write coil 1 on", modbus.WriteSingleCoils(port, 1, 1, true, Timeout));
        // Three coils fit in one byte, so the byte count is 1.
        Print("serial write coils 2 to 4 off, on, on", modbus.WriteMultipleCoils(port, 1, 2, 3, 1, new[] { false, true, true }, Timeout));
        // The leading digit of each address picks the table: 4xxxx for holding registers, 3xxxx
        // for input registers, 0xxxx for coils and 1xxxx for discrete inputs.
        foreach (ushort address in new ushort[] { 40001, 30001, 1, 10001 })
            Print("serial read 5 from " + address, modbus.ReadRegisterAndCoils(port, 1, address, 5, Timeout));
        Console.WriteLine("serial close: " + modbus.ClosePort(ref port));

        var tcp = new TCPModbus();
        var client = new TcpClient();
        Console.WriteLine("TCP open: " + tcp.OpenTCPPort(ref client, "127.0.0.1", 502));
        // Unlike the serial calls, each TCP call takes a transaction number before the unit id 1.
        // Here the number rises by one per request.
        Print("TCP write register 40011 = 4321", tcp.WriteSingleRegister(client, 1, 1, 40011, 4321, Timeout));
        Print("TCP write registers 40012, 40013 = 7, 8", tcp.WriteMultipleRegister(client, 2, 1, 40012, 2, 4, new ushort[] { 7, 8 }, Timeout));
        Print("TCP write float 40014 = -2.25", tcp.WriteMultipleRegister(client, 3, 1, 40014, 2, 4, new[] { -2.25f }, Timeout));
        Print("TCP write coil 11 on", tcp.WriteSingleCoils(client, 4, 1, 11, true, Timeout));
        Print("TCP write coils 12 to 14 on, off, on", tcp.WriteMultipleCoils(client, 5, 1, 12, 3, 1, new[] { true, false, true }, Timeout));
        foreach (ushort address in new ushort[] { 40011, 30011, 11, 10011 })
            Print("TCP read 5 from " + address, tcp.ReadRegisterAndCoils(client, 6, 1, address, 5, Timeout));
        Console.WriteLine("TCP close: " + tcp.CloseTCPPort(ref client));

        var opc = new OPCDAClient();
        string[] servers = null;
        opc.GetOPCServerList(ref servers, "localhost");
        Console.WriteLine("OPC servers on localhost: " + string.Join(", ", servers));
        OpcServer server = null;
        // Connects to the first server that the list gave. The three empty strings are the account
        // fields, left blank.
        Console.WriteLine("OPC connect: " + opc.ConnectOPCServer(ref server, "localhost", "", "", "", servers[0], 100));
        Console.WriteLine("OPC status: " + opc.GetOPCStatus(ref server));
        // Subscribes before adding items, because the added items' first values arrive as a data
        // change of their own.
        opc.OnDataChange += states =>
        {
            foreach (OPCItemStateList state in states)
                Console.WriteLine("OPC data change: {0} = {1}", state.ItemID, state.DataValue);
        };
        opc.AddItemToOPC("Tank.Level");
        opc.AddItemToOPC(new[] { "Pump.Speed", "Valve.Open" });
        // Waits for the data change that reports the newly added items.
        Thread.Sleep(300);
        SimulatedServer.Write("Tank.Level", 42.5);
        SimulatedServer.Write("Pump.Speed", 1450);
        // Gives the two writes time to arrive as data changes.
        Thread.Sleep(300);
        opc.RemoveItemFromOPC("Tank.Level");
        opc.RemoveItemFromOPC(new[] { "Pump.Speed", "Valve.Open" });
        Console.WriteLine("OPC items removed");
        // Tank.Level was removed, so no data change line should follow for this write.
        SimulatedServer.Write("Tank.Level", 43.0);
        Thread.Sleep(300);
        Console.WriteLine("OPC disconnect: " + opc.DisconnectOPCServer(ref server));
        // After disconnecting, the status reads "Disconnected".
        Console.WriteLine("OPC status: " + opc.GetOPCStatus(ref server));
    }

    static void Print(string what, byte[] reply)
    {
        // A null reply prints as null; otherwise the bytes print as dash-separated hex pairs such
        // as 01-03-04.
        Console.WriteLine(what + ": " + (reply == null ? "null" : BitConverter.ToString(reply)));
    }
}
