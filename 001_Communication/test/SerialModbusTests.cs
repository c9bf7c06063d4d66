/*
 * Tests the serial Modbus class against a device on /dev/ttyUSB0. The cases cover opening and
 * closing, reading each of the four tables, and writing registers, floats and coils, then reading
 * them back. xUnit builds a new instance per test, so the constructor opens the port for every
 * test and Dispose closes it afterwards. Each test uses its own addresses, so writes in one test
 * do not change what another reads.
 */
using System;
using System.IO.Ports;
using System.Linq;
using Communication.Serial;
using Xunit;

/// <summary>
/// Modbus RTU against the device stand-in on /dev/ttyUSB0: input registers hold their own
/// address, discrete inputs at odd addresses are on. Replies are slave, function, byte count, data
/// and CRC.
/// </summary>
public class SerialModbusTests : IDisposable
{
    const int Timeout = 1000;
    readonly Modbus modbus = new Modbus();
    SerialPort port = new SerialPort();

    public SerialModbusTests()
    {
        Assert.True(modbus.OpenPort(ref port, "/dev/ttyUSB0", 9600, "None", 8, 1, 0, false, false, 4096, 4096, Timeout));
    }

    public void Dispose()
    {
        modbus.ClosePort(ref port);
    }

    /// <summary>
    /// Decodes the registers of a read reply. Data starts after the slave, function and byte count
    /// bytes, and each register is high byte first. For example, one register holding 0xBEEF sits
    /// at bytes 3 and 4 as BE EF.
    /// </summary>
    ushort[] ReadRegisters(ushort address, ushort count)
    {
        byte[] reply = modbus.ReadRegisterAndCoils(port, 1, address, count, Timeout);
        return Enumerable.Range(0, count).Select(i => (ushort)(reply[3 + 2 * i] << 8 | reply[4 + 2 * i])).ToArray();
    }

    [Fact]
    public void OpenPortOpensAnExistingPortAndClosePortClosesIt()
    {
        Assert.True(port.IsOpen);
        Assert.True(modbus.ClosePort(ref port));
        Assert.False(port.IsOpen);

        var missing = new SerialPort();
        // A port that does not exist makes OpenPort return false rather than throw.
        Assert.False(modbus.OpenPort(ref missing, "/dev/ttyUSB9", 9600, "None", 8, 1, 0, false, false, 4096, 4096, Timeout));
    }

    [Fact]
    public void ReadRegisterAndCoilsReadsTheTableThatTheAddressNames()
    {
        Assert.Equal(new byte[] { 1, 4, 6, 0, 100, 0, 101, 0, 102 }, modbus.ReadRegisterAndCoils(port, 1, 30101, 3, Timeout).Take(9));
        // Ten discrete inputs need two bytes, low bit first. 0xAA sets bits 1, 3, 5 and 7, and
        // 0x02 sets bit 9: the odd offsets.
        Assert.Equal(new byte[] { 1, 2, 2, 0xAA, 0x02 }, modbus.ReadRegisterAndCoils(port, 1, 10001, 10, Timeout).Take(5));

        byte[] holding = modbus.ReadRegisterAndCoils(port, 1, 40101, 2, Timeout);
        Assert.Equal(new byte[] { 1, 3, 4 }, holding.Take(3));
        // Three header bytes, four data bytes and two CRC bytes make 9.
        Assert.Equal(9, holding.Length);

        byte[] coils = modbus.ReadRegisterAndCoils(port, 1, 101, 10, Timeout);
        Assert.Equal(new byte[] { 1, 1, 2 }, coils.Take(3));
        // Ten coils pack into two data bytes, so 3 header bytes, 2 data bytes and 2 CRC bytes make
        // 7.
        Assert.Equal(7, coils.Length);
    }

    [Fact]
    public void WriteSingleRegisterAndCoilChangeWhatIsReadBack()
    {
        modbus.WriteSingleRegister(port, 1, 40111, 0xBEEF, Timeout);
        Assert.Equal(new ushort[] { 0xBEEF }, ReadRegisters(40111, 1));

        modbus.WriteSingleCoils(port, 1, 111, true, Timeout);
        // Byte 3 is the first data byte; a single-coil read shows the coil in its low bit.
        Assert.Equal(1, modbus.ReadRegisterAndCoils(port, 1, 111, 1, Timeout)[3]);
        modbus.WriteSingleCoils(port, 1, 111, false, Timeout);
        Assert.Equal(0, modbus.ReadRegisterAndCoils(port, 1, 111, 1, Timeout)[3]);
    }

    [Fact]
    public void WriteMultipleRegistersAndCoilsChangeWhatIsReadBack()
    {
        modbus.WriteMultipleRegister(port, 1, 40121, 3, 6, new ushort[] { 1, 0x2345, 0xFFFF }, Timeout);
        Assert.Equal(new ushort[] { 1, 0x2345, 0xFFFF }, ReadRegisters(40121, 3));

        // A float goes out low word first, so 1.5 (3FC00000) lands as 0000, 3FC0.
        modbus.WriteMultipleRegister(port, 1, 40131, 2, 4, new[] { 1.5f }, Timeout);
        Assert.Equal(new ushort[] { 0, 0x3FC0 }, ReadRegisters(40131, 2));

        modbus.WriteMultipleCoils(port, 1, 121, 4, 1, new[] { true, false, true, true }, Timeout);
        // Coils 121 to 124 set to true, false, true, true give bits 0, 2 and 3, and 1 + 4 + 8 =
        // 0x0D.
        Assert.Equal(0x0D, modbus.ReadRegisterAndCoils(port, 1, 121, 4, Timeout)[3]);
    }
}
