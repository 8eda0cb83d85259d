Imports NorthernApex.RFID.EPCglobal.TDS

Namespace NApex

    ''' <summary>
    ''' Base of every NApex tag: a NumBits-bit EPC whose bit NumBits-1 is the first bit of the first
    ''' word. The standard layout starts with the header at bits 95..88 and the user memory indicator
    ''' at bits 87..80; a tag's own fields fill the rest.
    ''' </summary>
    <CLSCompliant(False)>
    Public MustInherit Class NApexTag
        Inherits NonEPCTag

        ''' <summary>
        ''' The header value that the LicensePlateTag96 constructor writes into bits 95..88.
        ''' </summary>
        Public Const HeaderStandard As Byte = 4

        ''' <summary>
        ''' Held only in memory and not in the EPC words, so a tag built from a PC and EPC words
        ''' leaves it Nothing unless it is set.
        ''' </summary>
        Private mSubHeader As String

        ''' <summary>
        ''' An encoder turns field text into one byte per BitsPerChar-bit slot, and a decoder turns
        ''' those bytes back into text.
        ''' </summary>
        Public Delegate Function FieldEncoder(Value As String) As Byte()
        Public Delegate Function FieldDecoder(Encoded As Byte()) As String

        Protected Sub New()
        End Sub

        ''' <summary>A blank tag whose PC announces NumBits, with the NSI toggle and the given AFI.</summary>
        Protected Sub New(NumBits As Integer, AFI As Byte, Header As Byte, SubHeader As Byte)
            InitNApexTag(NumBits, EncodeProtocolControl(WordsForNumBits(NumBits), True, AFI), New UInt16(WordsForNumBits(NumBits) - 1) {})
            ' This runs after InitNApexTag, because SetEPCField writes into the EPC words that
            ' call creates.
            Me.Header = Header
            Me.SubHeader = SubHeader
        End Sub

        Protected Sub InitNApexTag(NumBits As Integer, Gen2PC As UInt16, EPCData As UInt16())
            ' A Nothing array or one whose word count does not fit NumBits is refused before any
            ' state is set.
            If EPCData Is Nothing OrElse EPCData.Length <> WordsForNumBits(NumBits) Then
                Throw New ArgumentException(String.Format("{0} bits take {1} words", NumBits, WordsForNumBits(NumBits)), "EPCData")
            End If
            mProtocolControl = Gen2PC
            ' The array is cloned, so later changes by the caller to its own array do not reach
            ' the tag.
            mData = CType(EPCData.Clone(), UInt16())
        End Sub

        Protected MustOverride ReadOnly Property _EncodingScheme As String
        Protected MustOverride ReadOnly Property _UriTagType As String

        Public MustOverride Overrides Function GetEncodingString() As String

        ''' <summary>The AFI is the low byte of the PC.</summary>
        Public Property AFI As Byte
            Get
                Return GetAFIFromPC(mProtocolControl)
            End Get
            Set(value As Byte)
                ' Only the low byte is replaced and the high byte of the PC is kept; for example,
                ' &H3108 with AFI 10 becomes &H310A.
                mProtocolControl = (mProtocolControl And &HFF00US) Or value
            End Set
        End Property

        Public Property Header As Byte
            Get
                ' An 8-bit field always lies within 0 to 255, so this range check cannot fail.
                Return CByte(GetEPCField("Header", 95, 88, Byte.MinValue, Byte.MaxValue))
            End Get
            Set(value As Byte)
                SetEPCField("Header", 95, 88, Byte.MinValue, Byte.MaxValue, value)
            End Set
        End Property

        ''' <summary>The sub-header of the tag's URI; the EPC does not hold it.</summary>
        Public Property SubHeader As String
            Get
                Return mSubHeader
            End Get
            Set(value As String)
                mSubHeader = value
            End Set
        End Property

        Public Property UserMemoryIndicator As String
            Get
                ' The value is shown as decimal text, and the setter parses it back with CULng, so
                ' "255" round-trips; text that is not a number makes CULng throw.
                Return CStr(GetEPCField("User Memory Indicator", 87, 80, Byte.MinValue, Byte.MaxValue))
            End Get
            Set(value As String)
                SetEPCField("User Memory Indicator", 87, 80, Byte.MinValue, Byte.MaxValue, CULng(value))
            End Set
        End Property

        ''' <summary>The format of the tag's URI: {2} and {3} are its two fields.</summary>
        Protected ReadOnly Property FormatRawURIHeader As String
            Get
                ' Placeholders {0} and {1} do not appear, so the Header and SubHeader arguments
                ' are ignored; for example, "daltanor-lptag" with IL and 0123456789 gives
                ' "urn:napex:tag:daltanor-lptag:IL.0123456789".
                Return "urn:napex:tag:" & _UriTagType & ":{2}.{3}"
            End Get
        End Property

        ''' <summary>The bits StartBit down to EndBit, BitsPerChar bits to a byte.</summary>
        Protected Function GetEPCField(Field As Object, StartBit As Integer, EndBit As Integer, BitsPerChar As Integer) As Byte()
            ' Integer division drops any leftover low bits; bits 95..80 at 8 bits per character
            ' give 2 bytes, and bits 79..0 give 10.
            Dim Count As Integer = (StartBit - EndBit + 1) \ BitsPerChar
            Dim Result(Count - 1) As Byte
            For i As Integer = 0 To Count - 1
                ' Byte i takes the bits from StartBit-8i down to StartBit-8i-7, so the first byte
                ' comes from the highest bits; with BitsPerChar above 8, a value over 255 makes
                ' CByte throw.
                Result(i) = CByte(GetBits(StartBit - i * BitsPerChar, StartBit - (i + 1) * BitsPerChar + 1))
            Next
            Return Result
        End Function

        Protected Function GetEPCField(Field As Object, StartBit As Integer, EndBit As Integer, BitsPerChar As Integer, Decoder As FieldDecoder) As String
            ' The decoder alone decides whether the raw bytes are acceptable and what to do on
            ' failure.
            Return Decoder(GetEPCField(Field, StartBit, EndBit, BitsPerChar))
        End Function

        ''' <summary>The bits as a number; one outside MinValue to MaxValue throws.</summary>
        Protected Function GetEPCField(Field As Object, StartBit As Integer, EndBit As Integer, MinValue As ULong, MaxValue As ULong) As ULong
            Dim Value As ULong = GetBits(StartBit, EndBit)
            If Value < MinValue OrElse Value > MaxValue Then
                Throw New EPCFieldOutOfRangeException(_EncodingScheme, Field, Value, MinValue, MaxValue)
            End If
            Return Value
        End Function

        ''' <summary>The encoded bytes from StartBit down, zero-filled; more than the field holds throws.</summary>
        Protected Sub SetEPCField(Field As Object, StartBit As Integer, EndBit As Integer, BitsPerChar As Integer, Encoder As FieldEncoder, Value As String)
            ' Encoding runs before any bits are written, so an encoder exception or an over-long
            ' result leaves the field unchanged.
            Dim Count As Integer = (StartBit - EndBit + 1) \ BitsPerChar
            Dim Encoded As Byte() = Encoder(Value)
            If Encoded.Length > Count Then
                Throw New EPCFieldOutOfRangeException(_EncodingScheme, Field, Value, 0, Count)
            End If
            For i As Integer = 0 To Count - 1
                ' Slots past the encoded length are written as zero; a one-byte value in a
                ' two-byte field leaves the second byte 0.
                SetBits(StartBit - i * BitsPerChar, StartBit - (i + 1) * BitsPerChar + 1, If(i < Encoded.Length, Encoded(i), 0UL))
            Next
        End Sub

        Protected Sub SetEPCField(Field As Object, StartBit As Integer, EndBit As Integer, MinValue As ULong, MaxValue As ULong, Value As ULong)
            If Value < MinValue OrElse Value > MaxValue Then
                Throw New EPCFieldOutOfRangeException(_EncodingScheme, Field, Value, MinValue, MaxValue)
            End If
            ' SetBits keeps only the StartBit-EndBit+1 lowest bits of Value, so the range check is
            ' what stops a value wider than the field.
            SetBits(StartBit, EndBit, Value)
        End Sub

        ''' <summary>
        ''' This is the non-throwing counterpart of the ranged GetEPCField.
        ''' </summary>
        Protected Function IsEPCFieldInRange(Field As Object, StartBit As Integer, EndBit As Integer, MinValue As ULong, MaxValue As ULong) As Boolean
            Dim Value As ULong = GetBits(StartBit, EndBit)
            Return Value >= MinValue AndAlso Value <= MaxValue
        End Function

        Private Function GetBits(StartBit As Integer, EndBit As Integer) As ULong
            Dim Value As ULong = 0
            For Bit As Integer = StartBit To EndBit Step -1
                ' Bit NumBits-1 maps to index 0, the top bit of word 0; with 96 bits and 16-bit
                ' words, bit 95 is word 0 shift 15 and bit 80 is word 0 shift 0.
                Dim Index As Integer = NumBits - 1 - Bit
                ' Bits are shifted in from StartBit downwards, so StartBit becomes the highest bit
                ' of the result; a field wider than 64 bits would lose its top bits.
                Value = (Value << 1) Or CULng((mData(Index \ NumBitsPerWord) >> (NumBitsPerWord - 1 - Index Mod NumBitsPerWord)) And 1)
            Next
            Return Value
        End Function

        Private Sub SetBits(StartBit As Integer, EndBit As Integer, Value As ULong)
            ' Walking up from EndBit while taking the lowest bit of Value each step puts Value's
            ' low bit at EndBit, which mirrors GetBits.
            For Bit As Integer = EndBit To StartBit
                Dim Index As Integer = NumBits - 1 - Bit
                Dim Mask As UInt16 = CUShort(1 << (NumBitsPerWord - 1 - Index Mod NumBitsPerWord))
                ' Only the masked bit is set or cleared, so neighbouring fields in the same word
                ' are kept.
                mData(Index \ NumBitsPerWord) = If((Value And 1UL) = 1UL, mData(Index \ NumBitsPerWord) Or Mask, mData(Index \ NumBitsPerWord) And Not Mask)
                Value >>= 1
            Next
        End Sub
    End Class

End Namespace
