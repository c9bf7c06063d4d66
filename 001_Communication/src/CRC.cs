/*
 * Computes a 16-bit table-driven checksum over strings, integer arrays or byte arrays, or advances
 * it one byte at a time. All entry points share the per-instance lookup table usCRC, which
 * mbus_FillCRCTable fills on first use. Each runs the same step: start at 0xFFFF, pick a table
 * entry with the low byte of (crc XOR data byte), then shift crc right by 8 bits and XOR in that
 * entry. The methods differ only in how they read input bytes and how they return the result: as a
 * number, as two characters with the low byte first, or as separate low and high byte values.
 */
using System;
using Microsoft.VisualBasic;

namespace Communication
{
    /// <summary>
    /// Each instance keeps and fills its own table, so the fill runs once per instance.
    /// </summary>
    public class CRC
    {
        /// <summary>
        /// Takes each character's code from Strings.Asc and returns the checksum as a two-character
        /// string, low byte first. A null argument throws at pstrBuf.Length. An empty one returns
        /// the characters for 0xFF and 0xFF, because the seed 0xFFFF is never changed.
        /// </summary>
        public string mbus_CalcCRCString(string pstrBuf)
        {

            long lngD = 0;
            long lngCRC = 0;

            int i = 0;


            // Entry 1 still holding zero means the table has not been filled; the fill writes
            // 0xC0C1 there, so this test makes the fill run only once.
            if (usCRC[1] != 0xC0C1) this.mbus_FillCRCTable();


            lngCRC = 0xFFFF;

            // Strings.Mid is 1-based, so i runs from 1 to Length inclusive.
            for (i = 1; i <= pstrBuf.Length; i++)
            {
                lngD = Strings.Asc(Strings.Mid(pstrBuf, i, 1));

                // Masking with 0xFF keeps the index within 0..255. Example with the single byte
                // 0xFF: (0xFFFF ^ 0xFF) & 0xFF = 0x00, usCRC[0] is 0, and the shift then gives
                // 0xFFFF / 0x100 = 0x00FF.
                lngD = (lngCRC ^ lngD) & 0xFF;
                lngD = usCRC[lngD] & 0xFFFF ;

                // Integer division by 0x100 is a right shift by 8. Since crc starts at 0xFFFF and
                // table entries fit in 16 bits, crc stays within 0..0xFFFF.
                lngCRC = (lngCRC / 0x100) ^ lngD;


            }


            // The remainder is the low byte and the quotient the high byte, so crc 0x00FF becomes
            // Chr(0xFF) followed by Chr(0x00).
            return Convert.ToString(Strings.Chr(Convert.ToInt32(lngCRC % 0x100))) + Convert.ToString(Strings.Chr(Convert.ToInt32(lngCRC / 0x100)));
        }

        /// <summary>
        /// Computes the same checksum, but Convert.ToByte parses each one-character substring as
        /// numeric text. Each character must therefore be a digit, contributing its value 0–9; any
        /// other character throws. Strings.Len treats null as empty, which gives 0xFFFF. The low
        /// and high bytes also come back as decimal text, so crc 0x00FF yields "255" in pstrByte1
        /// and "0" in pstrByte2.
        /// </summary>
        public string mbus_CalcCRCByte(string pstrBuf, ref string pstrByte1, ref string pstrByte2)
        {

            string str = null;
            long b = 0;
            int crc = 0;
            int i = 0;

            if (usCRC[1] != 0xC0C1)this.mbus_FillCRCTable();

            crc = 0xFFFF;
            for(i = 1; i <= Strings.Len(pstrBuf); i++)
            {
                b = Convert.ToByte(Strings.Mid(pstrBuf, i, 1));

                b = (crc ^ b) & 0xFF;
                b = usCRC[b] & 0xFFFF;

                crc = Convert.ToInt32((crc / 0x100) ^ b);
            }

            str = Convert.ToString(Strings.Chr(crc % 0x100)) + Convert.ToString(Strings.Chr(crc / 0x100));
            pstrByte1 = (crc % 0x100).ToString();
            // Math.Floor of the double quotient equals the integer quotient because crc is never
            // negative.
            pstrByte2 = Math.Floor(Convert.ToDouble(crc) / 0x100).ToString();
            return str;
        }



        /// <summary>
        /// Returns the checksum as a number in 0..0xFFFF. The loop reads iBuf[1] through
        /// iBuf[nSize], so element 0 is skipped and the array must hold at least nSize + 1 elements
        /// or indexing throws. Only the low 8 bits of each element affect the result. An nSize of 0
        /// or less returns 0xFFFF.
        /// </summary>
        public long mbus_CalcCRC(int[] iBuf, int nSize)
        {

            long lngD = 0;
            long lngCRC = 0;
            int i = 0;

            if (usCRC[1] != 0xC0C1) this.mbus_FillCRCTable();

            lngCRC = 0xFFFF;


             for (i=1; i <= nSize; i++) {

                 lngD = iBuf[i];

                 lngD = (lngCRC ^ lngD) & 0xFF;
                 lngD = usCRC[lngD] & 0xFFFF ;


                 lngCRC = (lngCRC / 0x100) ^ lngD;

             }

            return (lngCRC);
        }


        /// <summary>
        /// Performs one checksum step for a single byte. A caller can seed lCRC with 0xFFFF and
        /// feed each result back in; over iBuf[1..n] this gives the same value as mbus_CalcCRC.
        /// Only the low 8 bits of iByte count. Bits of lCRC above 16 are shifted down rather than
        /// dropped, so the running value must stay within 0..0xFFFF.
        /// </summary>
        public long mbus_CalcOneCRC(int iByte, long lCRC)
        {
            long lngD = 0;

            if (usCRC[1] != 0xC0C1) this.mbus_FillCRCTable(); 

            lngD = iByte;

            lngD = (lCRC ^ lngD) & 0xFF;
            lngD = usCRC[lngD] & 0xFFFF ;
            

            return (lCRC / 0x100) ^ lngD;
        }

        
        /// <summary>
        /// Checksums the first pintLen bytes of byteBuf, indexed from 0. It returns the
        /// two-character string, the low byte in pbyte1 and the high byte in pbyte2. If an
        /// exception occurs in the loop, for example because pintLen exceeds the array length or
        /// the array is null, it is swallowed. The method then returns an empty string and leaves
        /// the ref bytes as the caller passed them.
        /// </summary>
        public string mbus_CalcCRCBytes(byte[] byteBuf, int pintLen, ref byte pbyte1, ref byte pbyte2)
        {
            string strCRCBytes = null;
            long b = 0;
            int crc = 0;

            int i = 0;

            strCRCBytes = "";

            try
            {

            if (usCRC[1] != 0xC0C1)this.mbus_FillCRCTable();


            crc = 0xFFFF;

            for (i = 0;i<= pintLen - 1; i++)
            {

                b = byteBuf[i];
                b = (crc ^ b) & 0xFF;
                b = (usCRC[b] & 0xFFFF);

                crc = Convert.ToInt32((crc / 0x100) ^ b);

            }


            strCRCBytes = Convert.ToString(Strings.Chr(crc % 0x100)) + Convert.ToString(Strings.Chr(crc / 0x100));
            // The fractional part of crc / 256, times 256, is the low byte. For crc 0x1234: 4660 /
            // 256 = 18.203125, and 0.203125 × 256 = 52 = 0x34, while the floor, 18 = 0x12, becomes
            // pbyte2.
            pbyte1 = Convert.ToByte((Convert.ToDouble(crc) / 0x100 - Math.Floor(Convert.ToDouble(crc) / 0x100)) * 0x100);
            pbyte2 = Convert.ToByte(Math.Floor(Convert.ToDouble(crc) / 0x100));

            return strCRCBytes;
            }
            catch (Exception ex)
            {
            }
            return strCRCBytes;
        }

        /// <summary>
        /// Holds one 16-bit value per index byte, stored as long like the callers' arithmetic. It
        /// is all zeros until mbus_FillCRCTable runs.
        /// </summary>
        private long[] usCRC = new long[256];
        /// <summary>
        /// Writes all 256 entries from fixed constants; calling it again only rewrites the same
        /// values.
        /// </summary>
        private void mbus_FillCRCTable()
        {
            usCRC[0] = (long)0x0;
            usCRC[1] = (long)0xC0C1;
            usCRC[2] = (long)0xC181;
            usCRC[3] = (long)0x140;
            usCRC[4] = (long)0xC301;
            usCRC[5] = (long)0x3C0;
            usCRC[6] = (long)0x280;
            usCRC[7] = (long)0xC241;
            usCRC[8] = (long)0xC601;
            usCRC[9] = (long)0x6C0;
            usCRC[10] = (long)0x780;
            usCRC[11] = (long)0xC741;
            usCRC[12] = (long)0x500;
            usCRC[13] = (long)0xC5C1;
            usCRC[14] = (long)0xC481;
            usCRC[15] = (long)0x440;
            usCRC[16] = (long)0xCC01;
            usCRC[17] = (long)0xCC0;
            usCRC[18] = (long)0xD80;
            usCRC[19] = (long)0xCD41;
            usCRC[20] = (long)0xF00;
            usCRC[21] = (long)0xCFC1;
            usCRC[22] = (long)0xCE81;
            usCRC[23] = (long)0xE40;
            usCRC[24] = (long)0xA00;
            usCRC[25] = (long)0xCAC1;
            usCRC[26] = (long)0xCB81;
            usCRC[27] = (long)0xB40;
            usCRC[28] = (long)0xC901;
            usCRC[29] = (long)0x9C0;
            usCRC[30] = (long)0x880;
            usCRC[31] = (long)0xC841;
            usCRC[32] = (long)0xD801;
            usCRC[33] = (long)0x18C0;
            usCRC[34] = (long)0x1980;
            usCRC[35] = (long)0xD941;
            usCRC[36] = (long)0x1B00;
            usCRC[37] = (long)0xDBC1;
            usCRC[38] = (long)0xDA81;
            usCRC[39] = (long)0x1A40;
            usCRC[40] = (long)0x1E00;
            usCRC[41] = (long)0xDEC1;
            usCRC[42] = (long)0xDF81;
            usCRC[43] = (long)0x1F40;
            usCRC[44] = (long)0xDD01;
            usCRC[45] = (long)0x1DC0;
            usCRC[46] = (long)0x1C80;
            usCRC[47] = (long)0xDC41;
            usCRC[48] = (long)0x1400;
            usCRC[49] = (long)0xD4C1;
            usCRC[50] = (long)0xD581;
            usCRC[51] = (long)0x1540;
            usCRC[52] = (long)0xD701;
            usCRC[53] = (long)0x17C0;
            usCRC[54] = (long)0x1680;
            usCRC[55] = (long)0xD641;
            usCRC[56] = (long)0xD201;
            usCRC[57] = (long)0x12C0;
            usCRC[58] = (long)0x1380;
            usCRC[59] = (long)0xD341;
            usCRC[60] = (long)0x1100;
            usCRC[61] = (long)0xD1C1;
            usCRC[62] = (long)0xD081;
            usCRC[63] = (long)0x1040;
            usCRC[64] = (long)0xF001;
            usCRC[65] = (long)0x30C0;
            usCRC[66] = (long)0x3180;
            usCRC[67] = (long)0xF141;
            usCRC[68] = (long)0x3300;
            usCRC[69] = (long)0xF3C1;
            usCRC[70] = (long)0xF281;
            usCRC[71] = (long)0x3240;
            usCRC[72] = (long)0x3600;
            usCRC[73] = (long)0xF6C1;
            usCRC[74] = (long)0xF781;
            usCRC[75] = (long)0x3740;
            usCRC[76] = (long)0xF501;
            usCRC[77] = (long)0x35C0;
            usCRC[78] = (long)0x3480;
            usCRC[79] = (long)0xF441;
            usCRC[80] = (long)0x3C00;
            usCRC[81] = (long)0xFCC1;
            usCRC[82] = (long)0xFD81;
            usCRC[83] = (long)0x3D40;
            usCRC[84] = (long)0xFF01;
            usCRC[85] = (long)0x3FC0;
            usCRC[86] = (long)0x3E80;
            usCRC[87] = (long)0xFE41;
            usCRC[88] = (long)0xFA01;
            usCRC[89] = (long)0x3AC0;
            usCRC[90] = (long)0x3B80;
            usCRC[91] = (long)0xFB41;
            usCRC[92] = (long)0x3900;
            usCRC[93] = (long)0xF9C1;
            usCRC[94] = (long)0xF881;
            usCRC[95] = (long)0x3840;
            usCRC[96] = (long)0x2800;
            usCRC[97] = (long)0xE8C1;
            usCRC[98] = (long)0xE981;
            usCRC[99] = (long)0x2940;
            usCRC[100] = (long)0xEB01;
            usCRC[101] = (long)0x2BC0;
            usCRC[102] = (long)0x2A80;
            usCRC[103] = (long)0xEA41;
            usCRC[104] = (long)0xEE01;
            usCRC[105] = (long)0x2EC0;
            usCRC[106] = (long)0x2F80;
            usCRC[107] = (long)0xEF41;
            usCRC[108] = (long)0x2D00;
            usCRC[109] = (long)0xEDC1;
            usCRC[110] = (long)0xEC81;
            usCRC[111] = (long)0x2C40;
            usCRC[112] = (long)0xE401;
            usCRC[113] = (long)0x24C0;
            usCRC[114] = (long)0x2580;
            usCRC[115] = (long)0xE541;
            usCRC[116] = (long)0x2700;
            usCRC[117] = (long)0xE7C1;
            usCRC[118] = (long)0xE681;
            usCRC[119] = (long)0x2640;
            usCRC[120] = (long)0x2200;
            usCRC[121] = (long)0xE2C1;
            usCRC[122] = (long)0xE381;
            usCRC[123] = (long)0x2340;
            usCRC[124] = (long)0xE101;
            usCRC[125] = (long)0x21C0;
            usCRC[126] = (long)0x2080;
            usCRC[127] = (long)0xE041;
            usCRC[128] = (long)0xA001;
            usCRC[129] = (long)0x60C0;
            usCRC[130] = (long)0x6180;
            usCRC[131] = (long)0xA141;
            usCRC[132] = (long)0x6300;
            usCRC[133] = (long)0xA3C1;
            usCRC[134] = (long)0xA281;
            usCRC[135] = (long)0x6240;
            usCRC[136] = (long)0x6600;
            usCRC[137] = (long)0xA6C1;
            usCRC[138] = (long)0xA781;
            usCRC[139] = (long)0x6740;
            usCRC[140] = (long)0xA501;
            usCRC[141] = (long)0x65C0;
            usCRC[142] = (long)0x6480;
            usCRC[143] = (long)0xA441;
            usCRC[144] = (long)0x6C00;
            usCRC[145] = (long)0xACC1;
            usCRC[146] = (long)0xAD81;
            usCRC[147] = (long)0x6D40;
            usCRC[148] = (long)0xAF01;
            usCRC[149] = (long)0x6FC0;
            usCRC[150] = (long)0x6E80;
            usCRC[151] = (long)0xAE41;
            usCRC[152] = (long)0xAA01;
            usCRC[153] = (long)0x6AC0;
            usCRC[154] = (long)0x6B80;
            usCRC[155] = (long)0xAB41;
            usCRC[156] = (long)0x6900;
            usCRC[157] = (long)0xA9C1;
            usCRC[158] = (long)0xA881;
            usCRC[159] = (long)0x6840;
            usCRC[160] = (long)0x7800;
            usCRC[161] = (long)0xB8C1;
            usCRC[162] = (long)0xB981;
            usCRC[163] = (long)0x7940;
            usCRC[164] = (long)0xBB01;
            usCRC[165] = (long)0x7BC0;
            usCRC[166] = (long)0x7A80;
            usCRC[167] = (long)0xBA41;
            usCRC[168] = (long)0xBE01;
            usCRC[169] = (long)0x7EC0;
            usCRC[170] = (long)0x7F80;
            usCRC[171] = (long)0xBF41;
            usCRC[172] = (long)0x7D00;
            usCRC[173] = (long)0xBDC1;
            usCRC[174] = (long)0xBC81;
            usCRC[175] = (long)0x7C40;
            usCRC[176] = (long)0xB401;
            usCRC[177] = (long)0x74C0;
            usCRC[178] = (long)0x7580;
            usCRC[179] = (long)0xB541;
            usCRC[180] = (long)0x7700;
            usCRC[181] = (long)0xB7C1;
            usCRC[182] = (long)0xB681;
            usCRC[183] = (long)0x7640;
            usCRC[184] = (long)0x7200;
            usCRC[185] = (long)0xB2C1;
            usCRC[186] = (long)0xB381;
            usCRC[187] = (long)0x7340;
            usCRC[188] = (long)0xB101;
            usCRC[189] = (long)0x71C0;
            usCRC[190] = (long)0x7080;
            usCRC[191] = (long)0xB041;
            usCRC[192] = (long)0x5000;
            usCRC[193] = (long)0x90C1;
            usCRC[194] = (long)0x9181;
            usCRC[195] = (long)0x5140;
            usCRC[196] = (long)0x9301;
            usCRC[197] = (long)0x53C0;
            usCRC[198] = (long)0x5280;
            usCRC[199] = (long)0x9241;
            usCRC[200] = (long)0x9601;
            usCRC[201] = (long)0x56C0;
            usCRC[202] = (long)0x5780;
            usCRC[203] = (long)0x9741;
            usCRC[204] = (long)0x5500;
            usCRC[205] = (long)0x95C1;
            usCRC[206] = (long)0x9481;
            usCRC[207] = (long)0x5440;
            usCRC[208] = (long)0x9C01;
            usCRC[209] = (long)0x5CC0;
            usCRC[210] = (long)0x5D80;
            usCRC[211] = (long)0x9D41;
            usCRC[212] = (long)0x5F00;
            usCRC[213] = (long)0x9FC1;
            usCRC[214] = (long)0x9E81;
            usCRC[215] = (long)0x5E40;
            usCRC[216] = (long)0x5A00;
            usCRC[217] = (long)0x9AC1;
            usCRC[218] = (long)0x9B81;
            usCRC[219] = (long)0x5B40;
            usCRC[220] = (long)0x9901;
            usCRC[221] = (long)0x59C0;
            usCRC[222] = (long)0x5880;
            usCRC[223] = (long)0x9841;
            usCRC[224] = (long)0x8801;
            usCRC[225] = (long)0x48C0;
            usCRC[226] = (long)0x4980;
            usCRC[227] = (long)0x8941;
            usCRC[228] = (long)0x4B00;
            usCRC[229] = (long)0x8BC1;
            usCRC[230] = (long)0x8A81;
            usCRC[231] = (long)0x4A40;
            usCRC[232] = (long)0x4E00;
            usCRC[233] = (long)0x8EC1;
            usCRC[234] = (long)0x8F81;
            usCRC[235] = (long)0x4F40;
            usCRC[236] = (long)0x8D01;
            usCRC[237] = (long)0x4DC0;
            usCRC[238] = (long)0x4C80;
            usCRC[239] = (long)0x8C41;
            usCRC[240] = (long)0x4400;
            usCRC[241] = (long)0x84C1;
            usCRC[242] = (long)0x8581;
            usCRC[243] = (long)0x4540;
            usCRC[244] = (long)0x8701;
            usCRC[245] = (long)0x47C0;
            usCRC[246] = (long)0x4680;
            usCRC[247] = (long)0x8641;
            usCRC[248] = (long)0x8201;
            usCRC[249] = (long)0x42C0;
            usCRC[250] = (long)0x4380;
            usCRC[251] = (long)0x8341;
            usCRC[252] = (long)0x4100;
            usCRC[253] = (long)0x81C1;
            usCRC[254] = (long)0x8081;
            usCRC[255] = (long)0x4040;

        }

    }
}
