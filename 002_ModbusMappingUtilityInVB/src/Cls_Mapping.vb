''' <summary>
''' One row for a received byte position and value, together with the same data read as 16-, 32- and
''' 64-bit values in several byte orders. The digit suffix of each name gives the byte order, with 1
''' as the first byte. Every property stores whatever is assigned, with no range check or
''' conversion.
''' </summary>
Public Class Cls_Mapping

    ''' <summary>
    ''' Nothing in the class assigns or checks this number, so two rows can carry the same Id unless
    ''' the code that builds them keeps the values distinct.
    ''' </summary>
    Public Property Id As Integer
        Get
            Return m_Id
        End Get
        Set(value As Integer)
            m_Id = value
        End Set
    End Property
    Private m_Id As Integer

    ''' <summary>
    ''' Until assigned, this reads as Date.MinValue, the default of the Date type, and nothing in
    ''' the class records when the row was actually filled.
    ''' </summary>
    Public Property DateAndTime As Date
        Get
            Return m_DateAndTime
        End Get
        Set(value As Date)
            m_DateAndTime = value
        End Set
    End Property
    Private m_DateAndTime As Date

    ''' <summary>
    ''' Position of the received byte this row describes.
    ''' </summary>
    Public Property ByteNumber As Integer
        Get
            Return m_ByteNumber
        End Get
        Set(value As Integer)
            m_ByteNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing ties this position to ByteValue or to the byte orders below, so the row is only
    ''' consistent if the code that fills it sets all of them from the same received bytes.
    ''' </summary>
    Private m_ByteNumber As Integer

    ''' <summary>
    ''' Declared as Integer, so nothing here limits the value to 0 through 255.
    ''' </summary>
    Public Property ByteValue As Integer
        Get
            Return m_ByteValue
        End Get
        Set(value As Integer)
            m_ByteValue = value
        End Set
    End Property
    Private m_ByteValue As Integer


    '1 Pair
    Public Property Word12Direct As Double
        Get
            Return m_Word12Direct
        End Get
        Set(value As Double)
            m_Word12Direct = value
        End Set
    End Property
    ''' <summary>
    ''' Every Double backing field here starts at 0, so a row whose properties were never set looks
    ''' the same as one built from bytes that really were zero.
    ''' </summary>
    Private m_Word12Direct As Double

    ''' <summary>
    ''' The two-byte forms come in orders 12 and 21, each as Word and as Signed16. Double holds
    ''' every 16-bit value exactly.
    ''' </summary>
    Public Property Signed16_12 As Double
        Get
            Return m_Signed16_12
        End Get
        Set(value As Double)
            m_Signed16_12 = value
        End Set
    End Property
    ''' <summary>
    ''' Following the naming rule, byte 1 is the high byte: bytes FF FE hex give FFFE hex, which is
    ''' -2 as a two's complement signed 16-bit value, within -32768 to 32767.
    ''' </summary>
    Private m_Signed16_12 As Double

    ''' <summary>
    ''' Byte 2 is the high byte here, so bytes 12 34 hex assemble as 3412 hex (13330) rather than
    ''' 1234 hex (4660).
    ''' </summary>
    Public Property Word21 As Double
        Get
            Return m_Word21
        End Get
        Set(value As Double)
            m_Word21 = value
        End Set
    End Property
    Private m_Word21 As Double

    ''' <summary>
    ''' The same bytes FF FE read in order 21 give FEFF hex, which is 65279 unsigned and -257 as a
    ''' signed value, a difference of 65536.
    ''' </summary>
    Public Property Signed16_21 As Double
        Get
            Return m_Signed16_21
        End Get
        Set(value As Double)
            m_Signed16_21 = value
        End Set
    End Property
    Private m_Signed16_21 As Double

    '2 pairs
    Public Property Float1234 As Double
        Get
            ' If a Single is assigned, it widens to Double without any change in value, but the
            ' extra digits then show up; for example 0.1F reads back as about 0.100000001490116. A
            ' Double can also hold NaN, and NaN = NaN is False, so equality checks on this
            ' property can fail even for identical bytes.
            Return m_Float1234
        End Get
        Set(value As Double)
            m_Float1234 = value
        End Set
    End Property
    Private m_Float1234 As Double
    ''' <summary>
    ''' The four-byte forms use 1234 (as received), 2143 (bytes swapped within each pair), 3412
    ''' (pairs swapped) and 4321 (fully reversed). Double holds every 32-bit integer exactly, so the
    ''' Long and Signed32 values keep all their digits.
    ''' </summary>
    Public Property Long1234 As Double
        Get
            Return m_Long1234
        End Get
        Set(value As Double)
            m_Long1234 = value
        End Set
    End Property
    Private m_Long1234 As Double
    ''' <summary>
    ''' With bytes 01 02 03 04 hex in order, the assembled value is 01020304 hex, which is 16909060.
    ''' </summary>
    Public Property Signed32_1234 As Double
        Get
            Return m_Signed32_1234
        End Get
        Set(value As Double)
            m_Signed32_1234 = value
        End Set
    End Property
    Private m_Signed32_1234 As Double

    Public Property Float2143 As Double
        Get
            Return m_Float2143
        End Get
        Set(value As Double)
            m_Float2143 = value
        End Set
    End Property
    Private m_Float2143 As Double
    ''' <summary>
    ''' The same bytes 01 02 03 04 in order 2143 become 02 01 04 03, which is 02010403 hex, or
    ''' 33620995.
    ''' </summary>
    Public Property Long2143 As Double
        Get
            Return m_Long2143
        End Get
        Set(value As Double)
            m_Long2143 = value
        End Set
    End Property
    Private m_Long2143 As Double
    Public Property Signed32_2143 As Double
        Get
            Return m_Signed32_2143
        End Get
        Set(value As Double)
            m_Signed32_2143 = value
        End Set
    End Property
    Private m_Signed32_2143 As Double

    Public Property Float3412 As Double
        Get
            Return m_Float3412
        End Get
        Set(value As Double)
            m_Float3412 = value
        End Set
    End Property
    Private m_Float3412 As Double
    ''' <summary>
    ''' In order 3412 the bytes 01 02 03 04 become 03 04 01 02, which is 03040102 hex, or 50594050.
    ''' </summary>
    Public Property Long3412 As Double
        Get
            Return m_Long3412
        End Get
        Set(value As Double)
            m_Long3412 = value
        End Set
    End Property
    Private m_Long3412 As Double
    Public Property Signed32_3412 As Double
        Get
            Return m_Signed32_3412
        End Get
        Set(value As Double)
            m_Signed32_3412 = value
        End Set
    End Property
    Private m_Signed32_3412 As Double

    Public Property Float4321 As Double
        Get
            Return m_Float4321
        End Get
        Set(value As Double)
            m_Float4321 = value
        End Set
    End Property
    Private m_Float4321 As Double
    ''' <summary>
    ''' Fully reversed, the bytes 01 02 03 04 give 04030201 hex, which is 67305985.
    ''' </summary>
    Public Property Long4321 As Double
        Get
            Return m_Long4321
        End Get
        Set(value As Double)
            m_Long4321 = value
        End Set
    End Property
    Private m_Long4321 As Double
    ''' <summary>
    ''' The sign comes from the top bit of the reordered value. For example, bytes 01 00 00 80 in
    ''' order 4321 give 80000001 hex, which is -2147483647 as a two's complement value.
    ''' </summary>
    Public Property Signed32_4321 As Double
        Get
            Return m_Signed32_4321
        End Get
        Set(value As Double)
            m_Signed32_4321 = value
        End Set
    End Property
    Private m_Signed32_4321 As Double

    '4 pair
    Public Property Double_12345678 As Double
        Get
            ' Because the property is itself a Double, any 64-bit floating-point value assigned
            ' here is stored without rounding.
            Return m_Double_12345678
        End Get
        Set(value As Double)
            m_Double_12345678 = value
        End Set
    End Property
    Private m_Double_12345678 As Double
    ''' <summary>
    ''' The eight-byte orders include 21436587 (bytes swapped within each pair), 34127856 (pairs
    ''' swapped within each half), 87654321 (fully reversed) and 56781234 (halves swapped).
    ''' </summary>
    Public Property Double_21436587 As Double
        Get
            Return m_Double_21436587
        End Get
        Set(value As Double)
            m_Double_21436587 = value
        End Set
    End Property
    Private m_Double_21436587 As Double
    Public Property Double_34127856 As Double
        Get
            Return m_Double_34127856
        End Get
        Set(value As Double)
            m_Double_34127856 = value
        End Set
    End Property
    Private m_Double_34127856 As Double
    ''' <summary>
    ''' Each half is reversed on its own, so bytes 1 to 4 come out as 4 3 2 1 and bytes 5 to 8 as 8
    ''' 7 6 5.
    ''' </summary>
    Public Property Double_43218765 As Double
        Get
            Return m_Double_43218765
        End Get
        Set(value As Double)
            m_Double_43218765 = value
        End Set
    End Property
    Private m_Double_43218765 As Double
    Public Property Double_87654321 As Double
        Get
            Return m_Double_87654321
        End Get
        Set(value As Double)
            m_Double_87654321 = value
        End Set
    End Property
    Private m_Double_87654321 As Double
    ''' <summary>
    ''' The four pairs appear in reverse order, but the two bytes within each pair keep their
    ''' received order.
    ''' </summary>
    Public Property Double_78563412 As Double
        Get
            Return m_Double_78563412
        End Get
        Set(value As Double)
            m_Double_78563412 = value
        End Set
    End Property
    Private m_Double_78563412 As Double
    ''' <summary>
    ''' The halves are swapped and the bytes within each pair are swapped too. This is the order
    ''' 21436587 with its two halves exchanged.
    ''' </summary>
    Public Property Double_65872143 As Double
        Get
            Return m_Double_65872143
        End Get
        Set(value As Double)
            m_Double_65872143 = value
        End Set
    End Property
    Private m_Double_65872143 As Double
    Public Property Double_56781234 As Double
        Get
            Return m_Double_56781234
        End Get
        Set(value As Double)
            m_Double_56781234 = value
        End Set
    End Property
    Private m_Double_56781234 As Double

    ''' <summary>
    ''' A Double holds 64-bit integers exactly only up to 2^53 (9007199254740992). Larger values
    ''' lose their low digits; for example, 18446744073709551615 is stored as 18446744073709551616.
    ''' </summary>
    Public Property Signed64_12345678 As Double
        Get
            ' Above 2^53 a value is rounded to the nearest Double. For example, 9007199254740993
            ' lies exactly between two representable values and is stored as 9007199254740992.
            Return m_Signed64_12345678
        End Get
        Set(value As Double)
            m_Signed64_12345678 = value
        End Set
    End Property
    Private m_Signed64_12345678 As Double
    ''' <summary>
    ''' When read from the same eight bytes, this value and Signed64_12345678 differ only when the
    ''' top bit of the assembled value is set, and then by exactly 2^64.
    ''' </summary>
    Public Property UnSigned64_12345678 As Double
        Get
            Return m_UnSigned64_12345678
        End Get
        Set(value As Double)
            m_UnSigned64_12345678 = value
        End Set
    End Property
    Private m_UnSigned64_12345678 As Double
    Public Property Signed64_21436587 As Double
        Get
            Return m_Signed64_21436587
        End Get
        Set(value As Double)
            m_Signed64_21436587 = value
        End Set
    End Property
    Private m_Signed64_21436587 As Double
    Public Property UnSigned64_21436587 As Double
        Get
            Return m_UnSigned64_21436587
        End Get
        Set(value As Double)
            m_UnSigned64_21436587 = value
        End Set
    End Property
    Private m_UnSigned64_21436587 As Double
    Public Property Signed64_34127856 As Double
        Get
            Return m_Signed64_34127856
        End Get
        Set(value As Double)
            m_Signed64_34127856 = value
        End Set
    End Property
    Private m_Signed64_34127856 As Double
    Public Property UnSigned64_34127856 As Double
        Get
            Return m_UnSigned64_34127856
        End Get
        Set(value As Double)
            m_UnSigned64_34127856 = value
        End Set
    End Property
    Private m_UnSigned64_34127856 As Double
    Public Property Signed64_43218765 As Double
        Get
            Return m_Signed64_43218765
        End Get
        Set(value As Double)
            m_Signed64_43218765 = value
        End Set
    End Property
    Private m_Signed64_43218765 As Double
    Public Property UnSigned64_43218765 As Double
        Get
            Return m_UnSigned64_43218765
        End Get
        Set(value As Double)
            m_UnSigned64_43218765 = value
        End Set
    End Property
    Private m_UnSigned64_43218765 As Double
    ''' <summary>
    ''' Byte 8 comes first and byte 1 last. Bytes 01 00 00 00 00 00 00 00 hex therefore give 1,
    ''' while in order 12345678 the same bytes give 0100000000000000 hex.
    ''' </summary>
    Public Property Signed64_87654321 As Double
        Get
            Return m_Signed64_87654321
        End Get
        Set(value As Double)
            m_Signed64_87654321 = value
        End Set
    End Property
    Private m_Signed64_87654321 As Double
    Public Property UnSigned64_87654321 As Double
        Get
            Return m_UnSigned64_87654321
        End Get
        Set(value As Double)
            m_UnSigned64_87654321 = value
        End Set
    End Property
    Private m_UnSigned64_87654321 As Double
    Public Property Signed64_78563412 As Double
        Get
            Return m_Signed64_78563412
        End Get
        Set(value As Double)
            m_Signed64_78563412 = value
        End Set
    End Property
    Private m_Signed64_78563412 As Double
    Public Property UnSigned64_78563412 As Double
        Get
            Return m_UnSigned64_78563412
        End Get
        Set(value As Double)
            m_UnSigned64_78563412 = value
        End Set
    End Property
    Private m_UnSigned64_78563412 As Double
    Public Property Signed64_65872143 As Double
        Get
            Return m_Signed64_65872143
        End Get
        Set(value As Double)
            m_Signed64_65872143 = value
        End Set
    End Property
    Private m_Signed64_65872143 As Double
    Public Property UnSigned64_65872143 As Double
        Get
            Return m_UnSigned64_65872143
        End Get
        Set(value As Double)
            m_UnSigned64_65872143 = value
        End Set
    End Property
    Private m_UnSigned64_65872143 As Double
    Public Property Signed64_56781234 As Double
        Get
            Return m_Signed64_56781234
        End Get
        Set(value As Double)
            m_Signed64_56781234 = value
        End Set
    End Property
    Private m_Signed64_56781234 As Double
    ''' <summary>
    ''' Bytes 5 to 8 come first and then bytes 1 to 4. So bytes 00 00 00 01 00 00 00 00 hex give 1
    ''' here, and 4294967296 in order 12345678.
    ''' </summary>
    Public Property UnSigned64_56781234 As Double
        Get
            Return m_UnSigned64_56781234
        End Get
        Set(value As Double)
            m_UnSigned64_56781234 = value
        End Set
    End Property
    Private m_UnSigned64_56781234 As Double

End Class
