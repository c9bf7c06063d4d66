using Communication;
using Xunit;

public class CrcTests
{
    // 01 03 00 00 00 0A, a read of ten holding registers, ends in the CRC bytes C5 CD.
    static readonly byte[] Frame = { 1, 3, 0, 0, 0, 10 };

    [Fact]
    public void EveryFormGivesTheModbusCrcOfAFrame()
    {
        var crc = new CRC();

        byte low = 0, high = 0;
        Assert.Equal("\u00C5\u00CD", crc.mbus_CalcCRCBytes(Frame, Frame.Length, ref low, ref high));
        Assert.Equal(new byte[] { 0xC5, 0xCD }, new[] { low, high });

        Assert.Equal("\u00C5\u00CD", crc.mbus_CalcCRCString("\u0001\u0003\0\0\0\n"));

        // The array form reads from index 1.
        Assert.Equal(0xCDC5, crc.mbus_CalcCRC(new[] { -1, 1, 3, 0, 0, 0, 10 }, Frame.Length));

        long running = 0xFFFF;
        foreach (byte b in Frame)
            running = crc.mbus_CalcOneCRC(b, running);
        Assert.Equal(0xCDC5, running);

        // The digit form takes each character as a byte value from 0 to 9.
        string byte1 = null, byte2 = null;
        byte[] digits = { 0, 1, 0, 3, 9 };
        crc.mbus_CalcCRCByte("01039", ref byte1, ref byte2);
        crc.mbus_CalcCRCBytes(digits, digits.Length, ref low, ref high);
        Assert.Equal(new[] { low.ToString(), high.ToString() }, new[] { byte1, byte2 });
    }
}
