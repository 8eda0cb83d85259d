' Represents a 128-bit tag whose memory holds a header at bits 95 to 88, a sub-header at 87 to 80,
' a prefix at 79 to 76 and a license plate at 75 to 72. The two text fields are read and written
' through GetEPCField and SetEPCField, with this class's encoder and decoder delegates. Setters
' check length and pattern before encoding, and getters check the pattern again after decoding;
' both throw EPCFieldInvalidException when a check fails. The TryConvert functions pass PC and EPC
' words, hex or raw URIs to EPCEncodingFactory and keep the result only when it is a
' LicensePlateTag128. The URI parsers build an instance through the public constructor, while
' IsValid and IsValidGen2PC check the header values and the PC separately from field content.
Imports RenroVo.Pridanor.TagStructure.NApex
Imports NorthernApex.RFID.EPCglobal.TDS
Imports NorthernApex.RFID.EPCglobal.TDS.EPCEncoding

Imports NorthernApex.Utility

Imports System.Text.RegularExpressions

''' <summary>
''' Marked not CLS-compliant because public members use unsigned types such as UShort and UInt64.
''' </summary>
<CLSCompliant(False)> _
Public Class LicensePlateTag128
    Inherits NApexTag
    Implements IComparable(Of LicensePlateTag128), IEquatable(Of LicensePlateTag128)

#Region "Constants"

    Public Const DefaultPC As UShort = 16647 '0x4107

    Public Const NumBits As Integer = 128

    ''' <summary>
    ''' Every EPCFieldInvalidException and EPCUriInvalidException this class throws carries this
    ''' scheme name, and _EncodingScheme returns it.
    ''' </summary>
    Public Const EncodingScheme As String = "Daltanor-LicensePlateTag"
    ''' <summary>
    ''' Returned by _UriTagType, and the same text appears as the tag-type segment in the URI
    ''' patterns.
    ''' </summary>
    Public Const UriTagType As String = "daltanor-lptag"

    Public Const UriRegexPatternPrefix As String = "urn:napex:tag:daltanor-lptag:"

    ''' <summary>
    ''' These groups have no anchors. Inside UriRegexPatternTag, between ^ and $, each must be
    ''' exactly its digit. EncodePrefix and DecodePrefix use PrefixRefPattern on its own, and there
    ''' it matches any string containing a 1, such as "1A" or "X1".
    ''' </summary>
    Const PrefixRefPattern As String = "(1)"
    Const LicensePlateRei As String = "(2)"
    'IL|PL|CS
    Const CodeType As String = "(IL|PL|CS)"
    ''' <summary>
    ''' Ten digits or uppercase letters. With no anchors it matches any string that contains such a
    ''' run, so exact-length checks are what hold input to ten characters.
    ''' </summary>
    Const LicensePlateRef As String = "[0-9A-Z]{10}"

    'format specifyer regex pattern for the tag body (without the URI prefix)
    Public Const UriRegexPatternTagBody As String = PrefixRefPattern & "\." & LicensePlateRei & "\." & CodeType & "\." & LicensePlateRef
    'format specifyer regex pattern (URI form)
    Public Const UriRegexPatternTag As String = "^(?i)urn:napex:tag:daltanor-lptag:(?-i)" & UriRegexPatternTagBody & "$"
    'format specifyer regex pattern (short URI form)
    Public Const UriRegexPatternTagShort As String = "^(?i)daltanor-lptag:(?-i)" & UriRegexPatternTagBody & "$"

    'Header values, 8 bits
    Public Const MinHeaderValue As Byte = &H4
    ''' <summary>
    ''' Min and max are equal, so IsValid accepts only a header of &amp;H4.
    ''' </summary>
    Public Const MaxHeaderValue As Byte = &H4
    'SubHeader values, 8 bits
    Public Const MinSubHeaderValue As Byte = &H3
    ''' <summary>
    ''' Likewise, only a sub-header of &amp;H3 passes IsValid.
    ''' </summary>
    Public Const MaxSubHeaderValue As Byte = &H3
    'PrefixRef length in bytes
    Public Const MinPrefixRefLength As Integer = 2
    ''' <summary>
    ''' Equal bounds mean EncodePrefix accepts exactly two characters; one or three throw.
    ''' </summary>
    Public Const MaxPrefixRefLength As Integer = 2
    'LicensePlateRef length in bytes
    Public Const MinLicensePlateRefLength As Integer = 10
    ''' <summary>
    ''' Equal bounds mean EncodeLicensePlate accepts exactly ten characters.
    ''' </summary>
    Public Const MaxLicensePlateRefLength As Integer = 10


#End Region

#Region "New"

    ''' <summary>
    ''' Each setter validates its value and throws EPCFieldInvalidException on bad input. Prefix is
    ''' set first, so a bad prefix throws before the plate is examined.
    ''' </summary>
    Public Sub New(ByVal Prefix As String, ByVal LicensePlate As String)
        MyBase.New(NumBits, CByte(7), CByte(1), CByte(2))

        Me.Prefix = Prefix
        Me.LicensePlate = LicensePlate
    End Sub

#End Region

    Public Property Prefix As String
        Get
            ' Reads the field named PrefixRef at bits 79 down to 76, just below the sub-header,
            ' and decodes it with DecodePrefix, which throws when the text does not match
            ' PrefixRefPattern.
            Return GetEPCField(Of String)("PrefixRef", 79, 76, AddressOf DecodePrefix)
        End Get
        Set(value As String)
            ' Passes the same name and bit range as the getter, with EncodePrefix as the encoder,
            ' so any layout change must be made on both sides.
            SetEPCField(Of String)("PrefixRef", 79, 76, AddressOf EncodePrefix, value)
        End Set
    End Property

    Public Property LicensePlate As String
        Get
            ' The plate field follows the prefix at bits 75 down to 72; its name and range must
            ' stay identical to the setter's.
            Return GetEPCField(Of String)("LicensePlateRef", 75, 72, AddressOf DecodeLicensePlate)
        End Get
        Set(value As String)
            SetEPCField(Of String)("LicensePlateRef", 75, 72, AddressOf EncodeLicensePlate, value)
        End Set
    End Property

    Public Overrides Function GetEncodingString() As String
        ' The first two parts are the digits of PrefixRefPattern and LicensePlateRei, as the
        ' URI pattern takes them. Reading Prefix and LicensePlate decodes the stored bits, so this
        ' can throw EPCFieldInvalidException when they do not match their patterns.
        Return String.Format("urn:napex:tag:daltanor-lptag:{0}.{1}.{2}.{3}", _
                             PrefixRefPattern.Chars(1), _
                             LicensePlateRei.Chars(1), _
                             Me.Prefix, _
                             Me.LicensePlate _
                            )
    End Function

#Region "Comparson/equality"

    ''' <summary>
    ''' TryCast turns any argument that is not an NApexTag into Nothing before EPCMemory.Compare
    ''' sees it.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer
        Return Compare(Me, TryCast(obj, NApexTag))
    End Function

    Public Function CompareTo(ByVal other As LicensePlateTag128) As Integer Implements System.IComparable(Of LicensePlateTag128).CompareTo
        Return Compare(Me, other)
    End Function

    ''' <summary>
    ''' Equality is defined as Compare returning zero, so it always agrees with CompareTo.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As LicensePlateTag128) As Boolean Implements System.IEquatable(Of LicensePlateTag128).Equals
        Return Compare(Me, other) = 0
    End Function

    ''' <summary>
    ''' Typed on NApexTag, so it can compare any two tags, not only LicensePlateTag128 instances.
    ''' </summary>
    Public Overloads Shared Function Compare(ByVal v1 As NApexTag, ByVal v2 As NApexTag) As Integer
        Return EPCMemory.Compare(v1, v2)
    End Function

#End Region

#Region "Validation"

    ''' <summary>
    ''' Checks that the tag's header and sub-header are set to the values specified for this tag type.
    ''' </summary>
    ''' <returns>True if header and sub-header are valid
    ''' <para>-Or-</para>
    ''' False if either of them is set to an invalid value.
    ''' </returns>
    Public Function IsValid() As Boolean
        'Check that header and sub-header are as specified
        Dim result As Boolean = Me.IsEPCFieldInRange("Header", 95, 88, MinHeaderValue, MaxHeaderValue)
        ' The sub-header is checked only when the header has already passed, so the result is
        ' False as soon as one field is out of range.
        If result Then
            result = Me.IsEPCFieldInRange("SubHeader", 87, 80, MinSubHeaderValue, MaxSubHeaderValue)
        End If
        Return result
    End Function

#End Region

#Region "TryConvert_To_LicensePlateTag"

    Public Shared Function TryConvertTagDataToLicensePlateTag128(ByVal Data As UShort()) As LicensePlateTag128
        If Data Is Nothing Then Return Nothing
        ' The full tag memory is one PC word followed by eight EPC words. Any other length returns
        ' Nothing instead of throwing.
        If Data.Length <> 9 Then Return Nothing
        Dim PC As UShort = Data(0%)
        ' Takes the eight words that follow the PC word.
        Dim EPCData As UShort() = ArrayEx.GetSubset(Of UShort)(Data, 1%, 8%)

        ' The overload checks again that there are eight words before parsing.
        Return TryConvertTagDataToLicensePlateTag128(PC, EPCData)
    End Function

    Public Shared Function TryConvertTagDataToLicensePlateTag128(ByVal Gen2PC As UShort, ByVal EPCData As UShort()) As LicensePlateTag128
        If EPCData Is Nothing Then Return Nothing
        ' Only eight-word EPC data is passed on; anything else returns Nothing.
        If EPCData.Length <> 8 Then Return Nothing

        ' The factory picks the encoding type from the data; if it builds a different type,
        ' TryCast below gives Nothing rather than throwing.
        Dim en As EPCEncoding = TryConvertTagDataToEPCEncoding(Gen2PC, EPCData)
        Return TryCast(en, LicensePlateTag128)
    End Function

    Public Shared Function TryConvertRawURItoLicensePlateTag128(ByVal RawURI As String) As LicensePlateTag128
        ' Null or empty input returns Nothing without calling the factory.
        If String.IsNullOrEmpty(RawURI) Then Return Nothing

        Dim en As EPCEncoding = TryConvertRawURIToEPCEncoding(RawURI)
        Return TryCast(en, LicensePlateTag128)
    End Function

    Public Shared Function TryConvertTagHexToLicensePlateTag128(HexString As String) As LicensePlateTag128
        ' Null or empty input returns Nothing without calling the factory.
        If String.IsNullOrEmpty(HexString) Then Return Nothing

        Dim en As EPCEncoding = TryConvertTagHexToEPCEncoding(HexString)
        Return TryCast(en, LicensePlateTag128)
    End Function

    Public Overloads Shared Function TryConvertTagDataToEPCEncoding(ByVal Gen2PC As UShort, ByVal EPCData As UShort()) As EPCEncoding
        Try

            'Build TDP full tag memory hex string
            Dim hex As String = _
                String.Concat( _
                    Gen2PC.ToString("X4"), "", _
                    ArrayEx.AsString(EPCData, "X4", "") _
                    )

            ' For a PC of 16647 and eight EPC words, the string is "4107" followed by 32 hex digits,
            ' 36 characters in all.
            Dim tagenc As EPCEncoding = Nothing
            ' The Boolean returned by TryParseHex is not checked; whatever tagenc holds afterward
            ' is returned.
            EPCEncodingFactory.TryParseHex(hex, tagenc)

            Return tagenc
        Catch

            ' Any exception becomes Nothing, so callers see failure only as a null result.
            Return Nothing
        End Try
    End Function

    Public Overloads Shared Function TryConvertTagHexToEPCEncoding(ByVal TagHex As String) As EPCEncoding
        Try
            Dim en As EPCEncoding = Nothing
            ' The Boolean from TryParseHex is ignored, as in TryConvertTagDataToEPCEncoding.
            EPCEncodingFactory.TryParseHex(TagHex, en)
            Return en
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Overloads Shared Function TryConvertRawURIToEPCEncoding(ByVal RawURI As String) As EPCEncoding
        Try
            Dim en As EPCEncoding = Nothing
            ' The Boolean from TryParseRawUri is ignored, and any exception below returns Nothing.
            EPCEncodingFactory.TryParseRawUri(RawURI, en)
            Return en
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region "ParseTagEncodingURI"

    Public Overloads Shared Function ParseTagEncodingURI(ByVal Uri As String) As LicensePlateTag128
        ' The short form lacks "urn:napex:tag:", so it is prepended and both forms go through the
        ' full pattern below. A Nothing argument makes Regex.IsMatch throw ArgumentNullException.
        If Regex.IsMatch(Uri, UriRegexPatternTagShort) Then
            Uri = "urn:napex:tag:" & Uri
        End If

        ' (?i) makes the URI prefix case-insensitive while (?-i) keeps the body case-sensitive.
        ' "URN:NAPEX:TAG:DALTANOR-LPTAG:1.2.IL.AB12345678" matches, but the same URI with a
        ' lowercase plate does not.
        Dim match = Regex.Match(Uri, UriRegexPatternTag)
        If match.Success Then
            ' Splitting on colons gives "urn", "napex", "tag", the tag type and the body at index
            ' 4. Splitting the body "1.2.IL.AB12345678" on dots then gives "1", "2", "IL" and
            ' "AB12345678".
            Dim items As String() = Uri.Split(New Char() {":"c})(4).Split(New Char() {"."c})
            Dim headerBlock As Byte = CType(items(0), Byte)
            Dim subHeaderBlock As Byte = CType(items(1), Byte)
            Dim prefix As String = items(2)
            Dim licensePlate As String = items(3)
            ' The body has four parts; the first, as in the header, names the format.
            Dim epcFormatInt As UInt16 = CType(items(0), UInt16)

            Try
                ' The third and fourth parts go to the public constructor, whose setters check
                ' them and throw EPCFieldInvalidException when they do not fit.
                Return New LicensePlateTag128(prefix, licensePlate)
            Catch ex As Exception
                Throw ex
            End Try
        Else
            ' The message carries the URI as it stands after any short-form prefixing.
            Throw New EPCUriInvalidException(LicensePlateTag128.EncodingScheme, Uri)
        End If

    End Function

    ''' <summary>
    ''' Wraps ParseTagEncodingURI, turning any exception, including the one for a null string, into
    ''' False with Tag set to Nothing.
    ''' </summary>
    Public Overloads Shared Function TryParseTagEncodingURI(ByVal Str As String, ByRef Tag As LicensePlateTag128) As Boolean
        Try
            Tag = LicensePlateTag128.ParseTagEncodingURI(Str)
            Return True
        Catch
            Tag = Nothing
            Return False
        End Try
    End Function

#End Region

#Region "IsValidGen2PC"

    ''' <summary>
    ''' The checks run in order: the word count for 128 bits, then the NSI toggle bit, then the AFI.
    ''' The first failure returns False.
    ''' </summary>
    Public Overloads Shared Function IsValidGen2PC(ByVal Gen2PC As UShort) As Boolean
        'the number of words in the PC must match the tag's size
        If Functions.GetNumWordsFromPC(Gen2PC) <> Functions.WordsForNumBits(LicensePlateTag128.NumBits) Then
            Return False
        End If

        'check the NSI toggle bit in the PC is 1
        If Functions.GetNSIToggleBitFromPC(Gen2PC) = False Then
            Return False
        End If

        'check AFI matches this tag type's
        Return Functions.GetAFIFromPC(Gen2PC) = 7

    End Function

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Both overrides return the class constants, so changing EncodingScheme or UriTagType changes
    ''' what they report.
    ''' </summary>
    Protected Overrides ReadOnly Property _EncodingScheme() As String
        Get
            Return LicensePlateTag128.EncodingScheme
        End Get
    End Property
    Protected Overrides ReadOnly Property _UriTagType() As String
        Get
            Return LicensePlateTag128.UriTagType
        End Get
    End Property

    ''' <summary>
    ''' Does the same decoding as DecodePrefix but returns False instead of throwing. Only the low 8
    ''' bits are kept, so &amp;H131 reduces to &amp;H31, the ASCII code for "1", which matches
    ''' PrefixRefPattern.
    ''' </summary>
    Protected Shared Function IsPrefixValid(ByVal EncodedPrefix As UInt64) As Boolean
        Dim ValueIsValid As Boolean = True

        Dim writer As New ByteWriter
        writer.Write(CType((EncodedPrefix And &HFFUL), Byte))
        ' After Trim and the removal of null characters, a zero byte yields an empty string, which
        ' fails the pattern.
        Dim AsciiValueONLY As String = System.Text.Encoding.UTF8.GetString(writer.Data, 0, writer.Data.Length).Trim().Replace(vbNullChar, "")

        If Not System.Text.RegularExpressions.Regex.IsMatch(AsciiValueONLY, PrefixRefPattern) Then
            ValueIsValid = False
        End If

        Return ValueIsValid

    End Function

    ''' <summary>
    ''' Length is checked before the pattern, so "1" fails as too short and "123" as too long, even
    ''' though both contain a 1.
    ''' </summary>
    Protected Shared Function EncodePrefix(ByVal Prefix As String) As Byte

        If Prefix.Length < LicensePlateTag128.MinPrefixRefLength Then
            Throw New EPCFieldInvalidException(LicensePlateTag128.EncodingScheme, _
                                                "PrefixRef", _
                                                Prefix, _
                                                "Value is shorter than the required number of ASCII characters" _
                                                )
        End If
        If Prefix.Length > LicensePlateTag128.MaxPrefixRefLength Then
            Throw New EPCFieldInvalidException(LicensePlateTag128.EncodingScheme, _
                                               "PrefixRef", _
                                               Prefix, _
                                               "Value is longer than the required number of ASCII characters" _
                                               )
        End If

        If Not System.Text.RegularExpressions.Regex.IsMatch(Prefix, PrefixRefPattern) Then
            Throw New EPCFieldInvalidException(LicensePlateTag128.EncodingScheme, _
                                                "PrefixRef", _
                                                Prefix, _
                                                "Value must be a string as specified in the standard" _
                                                )
        End If



        ' Only the first byte of the ASCII encoding is returned, so "1A" gives &H31.
        Dim bytes As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(Prefix)

        Dim reader As New ByteReader(bytes)
        Return reader.ReadByte

    End Function

    ''' <summary>
    ''' Decodes only the low byte of the field as UTF-8. The trimmed text must match
    ''' PrefixRefPattern, otherwise EPCFieldInvalidException is thrown with the raw encoded value.
    ''' </summary>
    Protected Shared Function DecodePrefix(ByVal EncodedPrefix As UInt64) As String
        Dim writer As New ByteWriter
        writer.Write(CType((EncodedPrefix And &HFFUL), Byte))
        Dim AsciiValueONLY As String = System.Text.Encoding.UTF8.GetString(writer.Data, 0, writer.Data.Length).Trim().Replace(vbNullChar, "")

        If Not System.Text.RegularExpressions.Regex.IsMatch(AsciiValueONLY, PrefixRefPattern) Then
            Throw New EPCFieldInvalidException(LicensePlateTag128.EncodingScheme, _
                                                "EncodedPrefix", _
                                                EncodedPrefix, _
                                                "Encoded value does not decode to a string as specified in the standard" _
                                                )
        End If

        Return AsciiValueONLY

    End Function


    ''' <summary>
    ''' Uses the same checks as DecodeLicensePlate but returns False instead of throwing.
    ''' </summary>
    Protected Shared Function IsLicensePlateValid(ByVal EncodedLicensePlate As UInt64) As Boolean
        Dim ValueIsValid As Boolean = True

        Dim writer As New ByteWriter
        writer.Write(CType((EncodedLicensePlate And &HFFUL), Byte))
        Dim AsciiValueONLY As String = System.Text.Encoding.UTF8.GetString(writer.Data, 0, writer.Data.Length).Trim().Replace(vbNullChar, "")

        If Not System.Text.RegularExpressions.Regex.IsMatch(AsciiValueONLY, LicensePlateRef) Then
            ValueIsValid = False
        End If

        Return ValueIsValid

    End Function

    ''' <summary>
    ''' At exactly ten characters, the unanchored pattern must cover the whole string, so every
    ''' character has to be a digit or an uppercase letter: "AB12345678" passes and "ab12345678"
    ''' throws.
    ''' </summary>
    Protected Shared Function EncodeLicensePlate(ByVal LicensePlate As String) As Byte

        If LicensePlate.Length < LicensePlateTag128.MinLicensePlateRefLength Then
            Throw New EPCFieldInvalidException(LicensePlateTag128.EncodingScheme, _
                                                "LicensePlateRef", _
                                                LicensePlate, _
                                                "Value is shorter than the required number of ASCII characters" _
                                                )
        End If
        If LicensePlate.Length > LicensePlateTag128.MaxLicensePlateRefLength Then
            Throw New EPCFieldInvalidException(LicensePlateTag128.EncodingScheme, _
                                               "LicensePlateRef", _
                                               LicensePlate, _
                                               "Value is longer than the required number of ASCII characters" _
                                               )
        End If

        If Not System.Text.RegularExpressions.Regex.IsMatch(LicensePlate, LicensePlateRef) Then
            Throw New EPCFieldInvalidException(LicensePlateTag128.EncodingScheme, _
                                                "LicensePlateRef", _
                                                LicensePlate, _
                                                "Value must be a string as specified in the standard" _
                                                )
        End If


        ' As in EncodePrefix, the first ASCII byte is returned, which is &H41 for "AB12345678".
        Dim bytes As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(LicensePlate)

        Dim reader As New ByteReader(bytes)
        Return reader.ReadByte

    End Function

    ''' <summary>
    ''' Decodes the low byte of the field in the same way as DecodePrefix, then checks it against
    ''' LicensePlateRef instead.
    ''' </summary>
    Protected Shared Function DecodeLicensePlate(ByVal EncodedLicensePlate As UInt64) As String
        Dim writer As New ByteWriter
        writer.Write(CType((EncodedLicensePlate And &HFFUL), Byte))
        Dim AsciiValueONLY As String = System.Text.Encoding.UTF8.GetString(writer.Data, 0, writer.Data.Length).Trim().Replace(vbNullChar, "")

        If Not System.Text.RegularExpressions.Regex.IsMatch(AsciiValueONLY, LicensePlateRef) Then
            Throw New EPCFieldInvalidException(LicensePlateTag128.EncodingScheme, _
                                               "EncodedLicensePlate", _
                                               EncodedLicensePlate, _
                                               "Encoded value does not decode to a string as specified in the standard" _
                                               )
        End If

        Return AsciiValueONLY

    End Function


#End Region

#Region "Internal methods only for use by NApexTagFactory"

    ''' <summary>
    ''' The AFI is checked before InitNApexTag, so a PC from another tag type throws
    ''' ArgumentException and InitNApexTag never runs with that data.
    ''' </summary>
    Protected Friend Sub New(ByVal Gen2PC As UShort, ByVal EPCData As UShort())
        MyBase.New()

        Dim AFI As Byte = Functions.GetAFIFromPC(Gen2PC)
        If AFI <> 7 Then
            Throw New ArgumentException(String.Format("Gen2PC ({0}) has an AFI value of {1} which does not match the value of 7 for this tag type", Gen2PC, AFI), "Gen2PC")
        End If


        MyBase.InitNApexTag(LicensePlateTag128.NumBits, Gen2PC, EPCData)

    End Sub

#End Region

End Class
