using System;
using System.Linq;
using System.Net.Sockets;
using Communication.TCP;
using Xunit;

/// <summary>
/// Modbus TCP against the device stand-in on 127.0.0.1:502, with the same tables as the serial
/// tests. Replies are the 7-byte header, function, byte count and data.
/// </summary>
public class TcpModbusTests : IDisposable
{
    const int Timeout = 1000;
    readonly TCPModbus modbus = new TCPModbus();
    TcpClient client = new TcpClient();

    public TcpModbusTests()
    {
        Assert.True(modbus.OpenTCPPort(ref client, "127.0.0.1", 502));
    }

    public void Dispose()
    {
        modbus.CloseTCPPort(ref client);
    }

    ushort[] ReadRegisters(ushort address, ushort count)
    {
        // Register data starts at byte 9, after the 7-byte header, the function and the byte
        // count. Each register is high byte first.
        byte[] reply = modbus.ReadRegisterAndCoils(client, 9, 1, address, count, Timeout);
        return Enumerable.Range(0, count).Select(i => (ushort)(reply[9 + 2 * i] << 8 | reply[10 + 2 * i])).ToArray();
    }

    [Fact]
    public void OpenTcpPortConnectsWhereADeviceListensAndCloseTcpPortCloses()
    {
        Assert.True(client.Connected);
        Assert.True(modbus.CloseTCPPort(ref client));
        // Closing the client leaves its Client socket null.
        Assert.Null(client.Client);

        var nobody = new TcpClient();
        // Nothing listens on port 1, so the connect fails and OpenTCPPort returns false.
        Assert.False(modbus.OpenTCPPort(ref nobody, "127.0.0.1", 1));
    }

    [Fact]
    public void ReadRegisterAndCoilsReadsTheTableThatTheAddressNames()
    {
        // Skip(6) drops the transaction id, protocol id and length, leaving the unit id, function
        // code, byte count and data.
        Assert.Equal(new byte[] { 1, 4, 6, 0, 200, 0, 201, 0, 202 }, modbus.ReadRegisterAndCoils(client, 1, 1, 30201, 3, Timeout).Skip(6));
        Assert.Equal(new byte[] { 1, 2, 2, 0xAA, 0x02 }, modbus.ReadRegisterAndCoils(client, 2, 1, 10001, 10, Timeout).Skip(6));

        byte[] holding = modbus.ReadRegisterAndCoils(client, 3, 1, 40201, 2, Timeout);
        Assert.Equal(new byte[] { 1, 3, 4 }, holding.Skip(6).Take(3));
        // 7 header bytes, the function, the byte count and four data bytes make 13, with no CRC
        // after them.
        Assert.Equal(13, holding.Length);

        byte[] coils = modbus.ReadRegisterAndCoils(client, 4, 1, 201, 10, Timeout);
        Assert.Equal(new byte[] { 1, 1, 2 }, coils.Skip(6).Take(3));
        // Ten coils need two data bytes: 9 + 2 = 11.
        Assert.Equal(11, coils.Length);
    }

    [Fact]
    public void WriteSingleRegisterAndCoilChangeWhatIsReadBack()
    {
        modbus.WriteSingleRegister(client, 5, 1, 40211, 0xBEEF, Timeout);
        Assert.Equal(new ushort[] { 0xBEEF }, ReadRegisters(40211, 1));

        modbus.WriteSingleCoils(client, 6, 1, 211, true, Timeout);
        // Byte 9 is the first data byte, and a single coil shows in its low bit.
        Assert.Equal(1, modbus.ReadRegisterAndCoils(client, 7, 1, 211, 1, Timeout)[9]);
        modbus.WriteSingleCoils(client, 8, 1, 211, false, Timeout);
        Assert.Equal(0, modbus.ReadRegisterAndCoils(client, 9, 1, 211, 1, Timeout)[9]);
    }

    [Fact]
    public void WriteMultipleRegistersAndCoilsChangeWhatIsReadBack()
    {
        modbus.WriteMultipleRegister(client, 10, 1, 40221, 3, 6, new ushort[] { 1, 0x2345, 0xFFFF }, Timeout);
        Assert.Equal(new ushort[] { 1, 0x2345, 0xFFFF }, ReadRegisters(40221, 3));

        // -2.25 is C0100000, sent low word first.
        modbus.WriteMultipleRegister(client, 11, 1, 40231, 2, 4, new[] { -2.25f }, Timeout);
        Assert.Equal(new ushort[] { 0, 0xC010 }, ReadRegisters(40231, 2));

        modbus.WriteMultipleCoils(client, 12, 1, 221, 4, 1, new[] { true, false, true, true }, Timeout);
        // True, false, true, true set bits 0, 2 and 3, which give 0x0D.
        Assert.Equal(0x0D, modbus.ReadRegisterAndCoils(client, 13, 1, 221, 4, Timeout)[9]);
    }
}
