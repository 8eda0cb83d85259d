' Reads and writes a 96-bit RFID tag whose EPC memory holds a two-letter prefix (IL, PL or CS) and
' a ten-character license plate, at one 8-bit character per byte. It also converts the tag to and
' from a tag URI, raw hex and Gen2 word data. LicensePlateTagFactory is a single shared instance
' handed to NonEPCTagFactory. It accepts only AFI 7, checks the Gen2 PC, builds a tag from words
' and returns Nothing when the fields fail IsValid. The Prefix and LicensePlate properties go
' through the base class's GetEPCField and SetEPCField with the Encode and Decode delegates below.
' The Try functions turn failures into Nothing, while ParseTagEncodingURI throws.
Imports NorthernApex.RFID.EPCglobal
Imports System.Text.RegularExpressions
Imports NorthernApex.RFID.EPCglobal.TDS
Public Class LicensePlateTagFactory
    Inherits NonEPCTagSubFactory

#Region "Declare Internal Variable(s)"
    ''' <summary>
    ''' Created once by the shared constructor and handed out by both Instance and Register, so
    ''' every caller gets the same object.
    ''' </summary>
    Protected Shared mInstance As LicensePlateTagFactory
#End Region

#Region "Constructor(s)"
    Shared Sub New()
        mInstance = New LicensePlateTagFactory
    End Sub

    Protected Sub New()
    End Sub
#End Region

#Region "Public Interfaces"
    Public Shared ReadOnly Property Instance As LicensePlateTagFactory
        Get
            Return mInstance
        End Get
    End Property

    Public Shared Sub Register()
        NonEPCTagFactory.Register(mInstance)
    End Sub

    ''' <summary>
    ''' Only application family identifier 7 passes, the same AFI that IsValidGen2PC requires.
    ''' </summary>
    Public Overrides Function IsValidAFI(ByVal AFI As Byte) As Boolean
        Select Case AFI
            Case 7
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The scheme part matches in any case but the body must be uppercase, so "...:il.ABCDE12345"
    ''' fails; a Nothing Uri makes Regex.IsMatch throw ArgumentNullException.
    ''' </summary>
    Public Overrides Function IsValidTagEncoding(ByVal Uri As String) As Boolean
        Return Regex.IsMatch(Uri, LicensePlateTag96.UriRegexPatternTag)
    End Function

    Public Overrides Function Create(ByVal Gen2PC As UShort, ByVal EPCData() As UShort) As TDS.NonEPCTag
        ' The other overload does not read the bit count; the tag's size always comes from
        ' LicensePlateTag96.NumBits.
        Return Create(-1, Gen2PC, EPCData)
    End Function

    Public Overrides Function Create(ByVal NumBits As Integer, ByVal Gen2PC As UShort, ByVal EPCData() As UShort) As TDS.NonEPCTag
        ' Checked before construction because the constructor alone would also accept AFI 0 and 8.
        If LicensePlateTag96.IsValidGen2PC(Gen2PC) = False Then
            Return Nothing
        End If

        Dim tag As New LicensePlateTag96(Gen2PC, EPCData)
        ' A valid PC can still carry bytes that fail decoding, such as a plate with lowercase
        ' letters, and that gives Nothing.
        If tag.IsValid = False Then
            tag = Nothing
        End If
        Return tag
    End Function

    Public Overrides Function ParseTagEncodingUri(ByVal Uri As String) As TDS.NonEPCTag
        Return LicensePlateTag96.ParseTagEncodingURI(Uri)
    End Function
#End Region
End Class

<CLSCompliant(False)>
Public Class LicensePlateTag96
    Inherits NApex.NApexTag
    Implements IComparable(Of LicensePlateTag96), IEquatable(Of LicensePlateTag96)

#Region "Declare Constant Variable(s)"
    ''' <summary>
    ''' Under the Gen2 PC layout, 0x3507 carries 6 in its top five length bits, the toggle bit (bit
    ''' 8) set and AFI 0x07 in the low byte, so it passes IsValidGen2PC.
    ''' </summary>
    Public Const DefaultPC As UShort = &H3507
    ''' <summary>
    ''' 96 bits make 6 sixteen-bit words: bits 95–80 hold the 2-byte prefix and bits 79–0 the
    ''' 10-byte plate.
    ''' </summary>
    Public Const NumBits As Integer = 96
    Public Const EncodingScheme As String = "Daltanor-LicensePlateTag"
    Public Const UriTagType As String = "daltanor-lptag"
    Public Const UriRegexPatternPrefix As String = "urn:napex:tag:" & UriTagType & ":"
    Private Const UriRegexPatternPrefixBody As String = "(IL|PL|CS)"
    Private Const UriRegexPatternTagSerialBody As String = "[0-9A-Z]{10}"
    Public Const UriRegexPatternTagBody As String = UriRegexPatternPrefixBody & "\.[0-9A-Z]{10}"
    ''' <summary>
    ''' (?i) makes the scheme part case-insensitive and (?-i) ends that, and the anchors require the
    ''' whole string to match.
    ''' </summary>
    Public Const UriRegexPatternTag As String = "^(?i)" & UriRegexPatternPrefix & "(?-i)" & UriRegexPatternTagBody & "$"
    ''' <summary>
    ''' The same body without "urn:napex:tag:", for example "daltanor-lptag:CS.0123456789".
    ''' </summary>
    Public Const UriRegexPatternTagShort As String = "^(?i)" & UriTagType & ":(?-i)" & UriRegexPatternTagBody & "$"
    ''' <summary>
    ''' Minimum equals maximum because each field has a fixed width: 16 bits / 8 = 2 characters and
    ''' 80 bits / 8 = 10.
    ''' </summary>
    Public Const MinPrefixRefLength As Integer = 2
    Public Const MaxPrefixRefLength As Integer = 2
    Public Const MinLicensePlateRefLength As Integer = 10
    Public Const MaxLicensePlateRefLength As Integer = 10
#End Region

#Region "Constructor(s)"
    Public Sub New(ByVal Prefix As String, ByVal LicensePlate As String)
        ' Prefix is set before LicensePlate, and either setter's encoder throws
        ' EPCFieldInvalidException on bad text, so bad input makes the constructor throw.
        MyBase.New(NumBits, 7UI, HeaderStandard, 2UI)
        Me.Prefix = Prefix
        Me.LicensePlate = LicensePlate
    End Sub
#End Region

#Region "Public Interfaces"
    Public ReadOnly Property LicensePlateFull As String
        Get
            Dim res As String
            Try
                Dim licensePlatePrefix As String
                Dim licensePlateDevice As String
                licensePlatePrefix = GetEPCField(EPCFieldID.GS1_LicensePlate_PrefixReference, 95UI, 80UI, 8UI, AddressOf DecodePrefix)
                licensePlateDevice = GetEPCField(EPCFieldID.GS1_LicensePlate_LicensePlateReference, 79UI, 0UI, 8UI, AddressOf DecodeLicensePlate)
                ' Joined without a separator: "PL" and "ABCDE12345" give "PLABCDE12345". Any
                ' exception in either read gives "".
                res = licensePlatePrefix & licensePlateDevice
            Catch ex As Exception
                res = ""
            End Try
            Return res
        End Get
    End Property

    Public Property Prefix As String
        Get
            Return GetEPCField(EPCFieldID.GS1_LicensePlate_PrefixReference, 95UI, 80UI, 8UI, AddressOf DecodePrefix)
        End Get
        Set(value As String)
            SetEPCField(EPCFieldID.GS1_LicensePlate_PrefixReference, 95UI, 80UI, 8UI, AddressOf EncodePrefix, value)
        End Set
    End Property

    Public Property LicensePlate As String
        Get
            ' Gives "" rather than throwing when the stored bytes are not ten characters from 0-9
            ' and A-Z.
            Return GetEPCField(EPCFieldID.GS1_LicensePlate_LicensePlateReference, 79UI, 0UI, 8UI, AddressOf DecodeLicensePlate)
        End Get
        Set(value As String)
            SetEPCField(EPCFieldID.GS1_LicensePlate_LicensePlateReference, 79UI, 0UI, 8UI, AddressOf EncodeLicensePlate, value)
        End Set
    End Property

    Public Overrides Function GetEncodingString() As String
        Return String.Format(FormatRawURIHeader, Header, SubHeader, Prefix, LicensePlate)
    End Function

    Public Overloads Function CompareTo(ByVal obj As Object) As Integer
        ' An object that is not an NApexTag reaches Compare as Nothing.
        Return Compare(Me, TryCast(obj, NApex.NApexTag))
    End Function

    Public Overloads Function CompareTo(ByVal other As LicensePlateTag96) As Integer Implements IComparable(Of LicensePlateTag96).CompareTo
        Return LicensePlateTag96.Compare(Me, other)
    End Function

    Public Overloads Function Equals(ByVal other As LicensePlateTag96) As Boolean Implements IEquatable(Of LicensePlateTag96).Equals
        Return Compare(Me, other) = 0
    End Function

    Public Shared Shadows Function Compare(ByVal v1 As NApex.NApexTag, ByVal v2 As NApex.NApexTag) As Integer
        Return EPCMemory.Compare(v1, v2)
    End Function

    ''' <summary>
    ''' The prefix is checked first, and the plate is read only if the prefix passes. Any exception
    ''' from the reads counts as invalid.
    ''' </summary>
    Public Overloads Function IsValid() As Boolean
        Dim retval As Boolean = True
        Try
            ' DecodePrefix tests no character range, so this step fails only when decoding throws,
            ' for example on Nothing.
            retval = IsPrefixValid(GetEPCField(EPCFieldID.GS1_LicensePlate_PrefixReference, 95UI, 80UI, 8UI))
            If retval = True Then
                retval = IsLicensePlateValid(GetEPCField(EPCFieldID.GS1_LicensePlate_LicensePlateReference, 79UI, 0UI, 8UI))
            End If
        Catch ex As Exception
            retval = False
        End Try
        Return retval
    End Function

    Public Shared Function TryConvertTagDataToLicensePlateTag96(ByVal Data() As UShort) As LicensePlateTag96
        If Data Is Nothing Then
            Return Nothing
        End If
        ' Seven words: word 0 is the Gen2 PC and the remaining six are the 96-bit EPC.
        If Data.Length <> 6 + 1 Then
            Return Nothing
        End If
        Return TryConvertTagDataToLicensePlateTag96(Data(0), NorthernApex.Utility.ArrayEx.GetSubset(Data, 1, 6))
    End Function

    Public Shared Function TryConvertTagDataToLicensePlateTag96(ByVal Gen2PC As UShort, ByVal EPCData() As UShort) As LicensePlateTag96
        If EPCData Is Nothing Then
            Return Nothing
        End If
        If EPCData.Length <> 6 Then
            Return Nothing
        End If
        ' Gives Nothing both when parsing fails and when the factory returns another encoding
        ' type.
        Return TryCast(TryConvertTagDataToEPCEncoding(Gen2PC, EPCData), LicensePlateTag96)
    End Function

    Public Shared Function TryConvertRawURItoLicensePlateTag96(ByVal RawURI As String) As LicensePlateTag96
        If String.IsNullOrEmpty(RawURI) Then
            Return Nothing
        End If
        Return TryCast(TryConvertRawURIToEPCEncoding(RawURI), LicensePlateTag96)
    End Function

    Public Shared Function TryConvertTagHexToLicensePlateTag96(ByVal HexString As String) As LicensePlateTag96
        If String.IsNullOrEmpty(HexString) Then
            Return Nothing
        End If

        Dim Enc As EPCEncoding = Nothing
        Dim res As LicensePlateTag96 = Nothing

        Enc = TryConvertTagHexToEPCEncoding(HexString)

        ' The constructor throws ArgumentException for an identifier other than 0, 7 or 8, and
        ' that gives Nothing.
        If Enc IsNot Nothing Then
            Try
                ' The tag is built from the parsed PC and words rather than cast. A hex string the
                ' factory maps to another type can therefore still give a LicensePlateTag96.
                res = New LicensePlateTag96(Enc.ProtocolControl, Enc.GetEPCData)
            Catch ex As Exception
                Return Nothing
            End Try
        End If

        ' The friend constructor does not check field contents, so IsValid is what rejects bad
        ' prefix or plate bytes here.
        If res IsNot Nothing AndAlso res.IsValid = True Then
            Return res
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function TryConvertTagDataToEPCEncoding(ByVal Gen2PC As UShort, ByVal EPCData() As UShort) As EPCEncoding
        Try
            ' Each word becomes four uppercase hex digits, with a space only after the PC. A PC of
            ' 0x3507 with six words gives "3507 " followed by 24 digits.
            Dim RawHexWithPC As String = String.Concat(Gen2PC.ToString("X4"), " ", NorthernApex.Utility.ArrayEx.AsString(EPCData, "X4", ""))
            Dim res As EPCEncoding = Nothing
            ' The Boolean result is ignored, and the caller gets whatever res holds afterwards,
            ' which is Nothing if it was never set.
            EPCEncodingFactory.TryParseHex(RawHexWithPC, res)
            Return res
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function TryConvertTagHexToEPCEncoding(ByVal TagHex As String) As EPCEncoding
        Try
            Dim res As EPCEncoding = Nothing
            EPCEncodingFactory.TryParseHex(TagHex, res)
            Return res
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function TryConvertRawURIToEPCEncoding(ByVal RawURI As String) As EPCEncoding
        Try
            Dim res As EPCEncoding = Nothing
            EPCEncodingFactory.TryParseRawUri(RawURI, res)
            Return res
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function ParseTagEncodingURI(ByVal Uri As String) As LicensePlateTag96
        ' A short form is completed to the full URN so that one pattern and one split layout serve
        ' both forms.
        If Regex.IsMatch(Uri, UriRegexPatternTagShort) = True Then
            Uri = "urn:napex:tag:" & Uri
        End If

        If Regex.Match(Uri, UriRegexPatternTag).Success Then
            ' For "urn:napex:tag:daltanor-lptag:IL.ABCDE12345", part 4 is "IL.ABCDE12345" and the
            ' dot split gives "IL" and "ABCDE12345". The pattern guarantees these counts.
            Dim UriParts() As String = Uri.Split(":"c)
            Dim UriDotParts() As String = UriParts(4).Split("."c)

            Dim PrefixReference As String = UriDotParts(0)
            Dim LicensePlateReference As String = UriDotParts(1)

            Try
                Dim tag As New LicensePlateTag96(PrefixReference, LicensePlateReference)
                Return tag
            Catch ex As Exception
                Throw ex
            End Try
        Else
            Throw New EPCUriInvalidException(
                LicensePlateTag96.EncodingScheme,
                Uri
                )
        End If
    End Function

    ''' <summary>
    ''' Any exception, including one from a Nothing input, sets Tag to Nothing and returns False.
    ''' </summary>
    Public Shared Function TryParseTagEncodingURI(ByVal Str As String, ByRef Tag As LicensePlateTag96) As Boolean
        Try
            Tag = LicensePlateTag96.ParseTagEncodingURI(Str)
            Return True
        Catch ex As Exception
            Tag = Nothing
            Return False
        End Try
    End Function

    Public Shared Function IsValidGen2PC(ByVal Gen2PC As UShort) As Boolean
        'Ensure that the Num Words matches
        If Functions.GetNumWordsFromPC(Gen2PC) <> Functions.WordsForNumBits(LicensePlateTag96.NumBits) Then
            Return False
        End If

        'Ensure that the NSI Toggle bit is correct
        If Functions.GetNSIToggleBitFromPC(Gen2PC) = False Then
            Return False
        End If

        Const NumberFormatSystemIdentifier As Byte = 7UI
        If Functions.GetAFIFromPC(Gen2PC) <> NumberFormatSystemIdentifier Then
            Return False
        End If

        Return True
    End Function
#End Region

#Region "Protected Methods"
    ''' <summary>
    ''' Lets the base class report this tag's scheme name and URI tag type from the constants above.
    ''' </summary>
    Protected Overrides ReadOnly Property _EncodingScheme As String
        Get
            Return LicensePlateTag96.EncodingScheme
        End Get
    End Property

    Protected Overrides ReadOnly Property _UriTagType As String
        Get
            Return LicensePlateTag96.UriTagType
        End Get
    End Property

    Protected Shared Function IsPrefixValid(ByVal EncodedPrefix() As Byte) As Boolean
        Try
            Call DecodePrefix(EncodedPrefix)
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    Protected Shared Function EncodePrefix(ByVal Prefix As String) As Byte()
        ' A Nothing Prefix fails at Length with NullReferenceException, not
        ' EPCFieldInvalidException.
        If Prefix.Length < LicensePlateTag96.MinPrefixRefLength Then Throw New EPCFieldInvalidException(LicensePlateTag96.EncodingScheme, EPCFieldID.GS1_LicensePlate_PrefixReference, Prefix, "Not long enough")
        If Prefix.Length > LicensePlateTag96.MaxPrefixRefLength Then Throw New EPCFieldInvalidException(LicensePlateTag96.EncodingScheme, EPCFieldID.GS1_LicensePlate_PrefixReference, Prefix, "Too long")
        ' The pattern is unanchored, but with the length fixed at 2 it matches only IL, PL or CS
        ' exactly.
        If Regex.IsMatch(Prefix, UriRegexPatternPrefixBody) = False Then Throw New EPCFieldInvalidException(LicensePlateTag96.EncodingScheme, EPCFieldID.GS1_LicensePlate_PrefixReference, Prefix, "Invalid contents")

        ' ASCII gives one byte per character, so "IL" becomes 0x49 0x4C, filling the 16-bit field.
        Return System.Text.Encoding.ASCII.GetBytes(Prefix)
    End Function

    Protected Shared Function DecodePrefix(ByVal EncodedPrefix() As Byte) As String
        If EncodedPrefix Is Nothing Then Throw New EPCFieldOutOfRangeException(LicensePlateTag96.EncodingScheme, EPCFieldID.GS1_LicensePlate_PrefixReference, EncodedPrefix, 1, 2)
        Dim res As String = String.Empty

        Try
            For Each b As Byte In EncodedPrefix
                ' ChrW maps each byte to the character with that code, so 0x49 0x4C gives back
                ' "IL".
                res &= ChrW(b)
            Next
        Catch ex As Exception
            Throw New EPCFieldInvalidException(LicensePlateTag96.EncodingScheme, EPCFieldID.GS1_LicensePlate_PrefixReference, EncodedPrefix, "Failed parsing each byte as a character")
        End Try
        Return res
    End Function

    Protected Shared Function IsLicensePlateValid(ByVal EncodedLicensePlate() As Byte) As Boolean
        Try
            ' Every failure case of DecodeLicensePlate returns "", and each of them becomes False
            ' here.
            If DecodeLicensePlate(EncodedLicensePlate) <> String.Empty Then Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    Protected Shared Function EncodeLicensePlate(ByVal LicensePlate As String) As Byte()
        If LicensePlate.Length < LicensePlateTag96.MinLicensePlateRefLength Then Throw New EPCFieldInvalidException(LicensePlateTag96.EncodingScheme, EPCFieldID.GS1_LicensePlate_LicensePlateReference, LicensePlate, "Not long enough")
        If LicensePlate.Length > LicensePlateTag96.MaxLicensePlateRefLength Then Throw New EPCFieldInvalidException(LicensePlateTag96.EncodingScheme, EPCFieldID.GS1_LicensePlate_LicensePlateReference, LicensePlate, "Too long")
        ' With the length fixed at 10, this unanchored pattern covers the whole value, so
        ' lowercase letters and symbols fail.
        If Regex.IsMatch(LicensePlate, UriRegexPatternTagSerialBody) = False Then Throw New EPCFieldInvalidException(LicensePlateTag96.EncodingScheme, EPCFieldID.GS1_LicensePlate_LicensePlateReference, LicensePlate, "Invalid contents")

        ' All allowed characters are ones where UTF-8 and ASCII agree, so the result is always 10
        ' bytes for the 80-bit field.
        Return System.Text.Encoding.UTF8.GetBytes(LicensePlate)
    End Function

    Protected Shared Function DecodeLicensePlate(ByVal EncodedLicensePlate() As Byte) As String
        Dim res As String = String.Empty
        ' Nothing gives "" here, whereas DecodePrefix throws on Nothing.
        If EncodedLicensePlate Is Nothing Then Return res

        Try
            For Each b As Byte In EncodedLicensePlate
                res &= ChrW(b)
            Next
        Catch ex As Exception
            res = String.Empty
            Return res
        End Try
        ' The pattern is unanchored, so any run of ten allowed characters inside res lets the
        ' whole string through.
        If Regex.IsMatch(res, UriRegexPatternTagSerialBody) = False Then
            res = String.Empty
        End If
        Return res
    End Function
#End Region

#Region "Friend Interfaces"
    Protected Friend Sub New(ByVal Gen2PC As UShort, ByVal EPCData() As UShort)
        MyBase.New()
        'Ensure that the Number Format Identifier is something we recognize so that we know what to expect in the EPC Data
        Dim numberFormatSystemIdentifier As Byte = Functions.GetAFIFromPC(Gen2PC)
        Select Case numberFormatSystemIdentifier
            Case 0UI, 7UI
                'These are what we expect
            Case 8UI
                'Legacy, but compatible
            Case Else
                Throw New ArgumentException(String.Format("Gen2PC = 0x{0:X4}; Invalid NumberFormatSystemIdentifier: {1}", Gen2PC, numberFormatSystemIdentifier), "Gen2PC")
        End Select

        ' The stored PC is DefaultPC, not the Gen2PC argument, which is only inspected above.
        InitNApexTag(NumBits, DefaultPC, EPCData)
    End Sub
#End Region
End Class
