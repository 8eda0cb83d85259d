' Models a 96-bit location tag. Its EPC bits hold a header byte, a sub-header byte, a
' three-character warehouse code, a three-character aisle code, a two-character bay code and a
' 16-bit antenna configuration. The text properties read and write their bit ranges through the
' inherited GetEPCField and SetEPCField, which call the matching Encode or Decode function; those
' functions store one byte per character and check the same regular expressions the URI form uses.
' Tags arrive as a PC word plus EPC words, as a hex string, or as a URI with a body such as
' 1.2.W01.A02.B3..007, and GetEncodingString writes the short URI form back out. The filter value
' is carried in the AFI of the protocol control word, and IsValid rechecks every field of a loaded
' tag.
Imports System.Runtime.InteropServices
Imports NorthernApex.RFID.EPCglobal.TDS
Imports NorthernApex.Utility
Imports NorthernApex.Utility.Numbers

<CLSCompliant(False)>
Partial Public Class BayTag96
    Inherits RenroVo.Pridanor.TagStructure.NApex.NApexTag
    Implements IComparable(Of BayTag96)
    Implements IEquatable(Of BayTag96)

    ''' <summary>
    ''' Only the first three members fit the AFI range &amp;H08 to &amp;H0A that the Gen2PC
    ''' constructor accepts, although values 3 to 7 still pass ValidateFilterValue.
    ''' </summary>
    Public Enum FilterValues As Byte
        SingleItem = 0
        Grouping
        Pallet
        _Reserved_3
        _Reserved_4
        _Reserved_5
        _Reserved_6
        _Reserved_7
    End Enum

    Public Const DefaultPC As UInt16 = &H3107US
    ''' <summary>
    ''' Fixes the word count that the TryConvertTagData overloads check and that FilterValueToGen2PC
    ''' puts into the protocol control word.
    ''' </summary>
    Public Const NumBits As Integer = 96

    Public Const EncodingScheme As String = "Pridanor-BayTag"
    Public Const UriTagType As String = "pridanor-baytag"
    Public Const UriRegexPatternPrefix As String = "urn:napex:tag:" & UriTagType & ":"

    ''' <summary>
    ''' These constants are written as regex groups, but GetEncodingString and the constructor also
    ''' index them with Chars(1) to get the bare characters 1 and 2.
    ''' </summary>
    Private Const UriRegexSubHeader As String = "(1)"
    Private Const UriRegexUserMemoryIndicator As String = "(2)"

    ' H 4 / SH 2 / L M N / xxx.xxx.xx..xxx
    ' Warehouse: 3 digits alphanumeric
    ' Aisle: 3 digits alphanumeric
    ' Bay: 2 digits alphanumeric
    ' Antenna configuration: 3 digits numeric

    Private Const UriRegexWarehouse As String = "[0-9A-Z]{3}"
    Private Const UriRegexAisle As String = "[0-9A-Z]{3}"
    Private Const UriRegexBay As String = "[0-9A-Z]{2}"
    Private Const UriRegexAntennaConfig As String = "[0-9]{3}"

    ''' <summary>
    ''' Matches a dotted body such as 1.2.W01.A02.B3..007. The doubled dot leaves an empty segment
    ''' between bay and antenna configuration, which is why ParseTagEncodingURI reads the antenna
    ''' value from segment 6 and not 5.
    ''' </summary>
    Public Const UriRegexPatternTagBody As String = UriRegexSubHeader & "\." _
                                                  & UriRegexUserMemoryIndicator & "\." _
                                                  & UriRegexWarehouse & "\." _
                                                  & UriRegexAisle & "\." _
                                                  & UriRegexBay & "\.\." _
                                                  & UriRegexAntennaConfig
    ''' <summary>
    ''' The (?i) and (?-i) pair lets the urn prefix match in any case while the body stays
    ''' case-sensitive, so lower-case warehouse, aisle or bay letters fail here even though the
    ''' public constructor would upper-case them.
    ''' </summary>
    Public Const UriRegexPatternTag As String = "^(?i)" & UriRegexPatternPrefix & "(?-i)" _
                                              & UriRegexPatternTagBody _
                                              & "$"

    Public Const MinFilterValue As Byte = &H0
    Public Const MaxFilterValue As Byte = &H7

    ''' <summary>
    ''' Uses the same body with only the tag type and a colon before it, which is the short form
    ''' GetEncodingString produces and ParseTagEncodingURI recognises.
    ''' </summary>
    Public Const UriRegexPatternTagShort As String = "^(?i)" & UriTagType & ":" & "(?-i)" _
                                                   & UriRegexPatternTagBody _
                                                   & "$"

    ''' <summary>
    ''' Min and max are equal, so IsValid needs a header byte of exactly 4 and a sub-header byte of
    ''' exactly 2.
    ''' </summary>
    Public Const MinHeaderValue As Byte = 4
    Public Const MaxHeaderValue As Byte = 4
    Public Const MinSubHeaderValue As Byte = 2
    Public Const MaxSubHeaderValue As Byte = 2

    ''' <summary>
    ''' These are exact lengths. The Encode functions reject a shorter or longer string before the
    ''' regex runs, and that order matters because the warehouse, aisle and bay patterns have no
    ''' anchors.
    ''' </summary>
    Public Const MinHeaderRefLength As Integer = 1
    Public Const MaxHeaderRefLength As Integer = 1
    Public Const MinSubHeaderRefLength As Integer = 1
    Public Const MaxSubHeaderRefLength As Integer = 1
    Public Const MinWarehouseRefLength As Integer = 3
    Public Const MaxWarehouseRefLength As Integer = 3
    Public Const MinAisleRefLength As Integer = 3
    Public Const MaxAisleRefLength As Integer = 3
    Public Const MinBayRefLength As Integer = 2
    Public Const MaxBayRefLength As Integer = 2

    ''' <summary>
    ''' This range covers every UInt16, so the range checks in AntennaConfig and IsValid accept any
    ''' stored value.
    ''' </summary>
    Public Const MinAntennaConfig As UInt16 = 0
    Public Const MaxAntennaConfig As UInt16 = 65535

    ''' <summary>
    ''' Character codes 48 ('0') through 122 ('z'). The Decode functions keep only bytes in this
    ''' range and silently skip the rest before their regex check.
    ''' </summary>
    Public Const MinChar As Byte = 48
    Public Const MaxChar As Byte = 122

    Public Property FilterValue As BayTag96.FilterValues
        Get
            ' The AFI comes from the protocol control word, and clearing bit 3 recovers the filter
            ' value. For example, AFI &H0A gives 2 (Pallet), while AFI &H10 gives 16, which the
            ' validation rejects by throwing.
            Dim Value = AFIToFilterValue(AFI)
            ValidateFilterValue(Value)
            Return Value
        End Get
        Set(value As BayTag96.FilterValues)
            ValidateFilterValue(value)
            ' The setter rebuilds the whole protocol control word from the filter value rather
            ' than changing only its AFI bits.
            mProtocolControl = FilterValueToGen2PC(value)
        End Set
    End Property

    'Warehouse: 3 digits alphanumeric
    'Bay: 2 digits alphanumeric
    'Section Id Warehouse, Aisle and Bay concatenated (no commas or periods)

    Public Property Warehouse As String
        Get
            ' Bits 79 down to 56 are 24 bits, room for three 8-bit character codes. The full
            ' layout is header 95-88, sub-header 87-80, warehouse 79-56, aisle 55-32, bay 31-16
            ' and antenna configuration 15-0, and IsValid repeats these positions, so a change to
            ' the layout must be made in both places.
            Return GetEPCField(Fields.Warehouse.Name, _
                                    79, _
                                    56, _
                                    8, _
                                    AddressOf DecodeWarehouse)
        End Get
        Set(value As String)
            SetEPCField(Fields.Warehouse.Name, _
                    79, _
                    56, _
                    8, _
                    AddressOf EncodeWarehouse, _
                    value)
        End Set
    End Property

    Public Property Aisle As String
        Get
            ' Bits 55 down to 32, again 24 bits for three characters.
            Return GetEPCField(Fields.Aisle.Name, _
                                    55, _
                                    32, _
                                    8, _
                                    AddressOf DecodeAisle)
        End Get
        Set(value As String)
            SetEPCField(Fields.Aisle.Name, _
                    55, _
                    32, _
                    8, _
                    AddressOf EncodeAisle, _
                    value)
        End Set
    End Property

    Public Property Bay As String
        Get
            ' Bits 31 down to 16 give only 16 bits, so just two characters fit.
            Return GetEPCField(Fields.Bay.Name, _
                                    31, _
                                    16, _
                                    8, _
                                    AddressOf DecodeBay)
        End Get
        Set(value As String)
            SetEPCField(Fields.Bay.Name, _
                    31, _
                    16, _
                    8, _
                    AddressOf EncodeBay, _
                    value)
        End Set
    End Property

    Public ReadOnly Property SectionId As String
        Get
            ' Plain concatenation with no separator, so W01, A02 and B3 give W01A02B3.
            Return Warehouse + Aisle + Bay
        End Get
    End Property

    Public Property AntennaConfig As UInt16
        Get
            ' The low 16 bits are read as a number and narrowed with CUShort, which cannot
            ' overflow because the allowed range is exactly that of UInt16.
            Return CUShort(GetEPCField(Fields.AntennaConfig.Name, _
                                         15, _
                                         0, _
                                         MinAntennaConfig, _
                                         MaxAntennaConfig))
        End Get
        Set(value As UInt16)
            SetEPCField(Fields.AntennaConfig.Name, _
                                    15, _
                                    0, _
                                    MinAntennaConfig, _
                                    MaxAntennaConfig, _
                                    value)
        End Set
    End Property

    Public Overrides Function GetEncodingString() As String
        ' The header bytes (4 and 2) are not the URI's "1.2", so the two digits come from the URI
        ' pattern's constants. d3 pads AntennaConfig to three digits, so 7 prints as 007. The URI
        ' pattern takes exactly three digits, so only values 0 to 999 give a string that
        ' ParseTagEncodingURI accepts.
        Return String.Format(UriTagType & ":" &
                                "{0}" & "." & ' header
                                "{1}" & "." & ' sub-header
                                "{2}" & "." & ' warehouse
                                "{3}" & "." & ' aisle
                                "{4}" & ".." & ' bay
                                "{5:d3}",
                                UriRegexSubHeader(1), UriRegexUserMemoryIndicator(1), Warehouse, Aisle, Bay, AntennaConfig)
    End Function

    ''' <summary>
    ''' An argument that is not an NApexTag becomes Nothing through TryCast and is passed to
    ''' EPCMemory.Compare as Nothing.
    ''' </summary>
    Public Overloads Function CompareTo(obj As Object) As Integer
        Return Compare(Me, TryCast(obj, NApex.NApexTag))
    End Function

    Public Overloads Function CompareTo(other As BayTag96) As Integer Implements IComparable(Of BayTag96).CompareTo
        Return Compare(Me, other)
    End Function

    Public Overloads Function Equals(other As BayTag96) As Boolean Implements IEquatable(Of BayTag96).Equals
        Return Compare(Me, other) = 0
    End Function

    ''' <summary>
    ''' Accepts any NApexTag, so a BayTag96 can be ordered against other tag types; the ordering
    ''' comes entirely from EPCMemory.Compare.
    ''' </summary>
    Public Overloads Shared Function Compare(v1 As NApex.NApexTag, v2 As NApex.NApexTag) As Integer
        Return EPCMemory.Compare(v1, v2)
    End Function

    ''' <summary>
    ''' The checks run from the most significant field down and stop at the first failure. Any
    ''' exception from reading or decoding a field also gives False, so these checks do not throw to
    ''' the caller.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim Valid As Boolean = True

        Try
            Valid = IsEPCFieldInRange(Fields.Header.Name, _
                                      95, _
                                      88, _
                                      MinHeaderValue, _
                                      MaxHeaderValue)

            If Valid Then
                Valid = IsEPCFieldInRange("Sub Header", _
                                  87, _
                                  80, _
                                  MinSubHeaderValue, _
                                  MaxSubHeaderValue)
            End If

            If Valid Then
                ' The field is read without a decoder function and handed to IsWarehouseValid. The
                ' aisle and bay checks below follow the same pattern with their own bit ranges.
                Valid = IsWarehouseValid(GetEPCField(Fields.Warehouse.Name, _
                                     79, _
                                     56, _
                                     8))
            End If

            If Valid Then
                Valid = IsAisleValid(GetEPCField(Fields.Aisle.Name, _
                                     55, _
                                     32, _
                                     8))
            End If

            If Valid Then
                Valid = IsBayValid(GetEPCField(Fields.Bay.Name, _
                                     31, _
                                     16, _
                                     8))
            End If

            If Valid Then
                ' The allowed range spans every 16-bit value.
                Valid = IsEPCFieldInRange(Fields.AntennaConfig.Name, _
                                      15, _
                                      0, _
                                      MinAntennaConfig, _
                                      MaxAntennaConfig)
            End If

        Catch ex As Exception
            Valid = False
        End Try

        Return Valid
    End Function

    ''' <summary>
    ''' Expects the protocol control word first, followed by the words holding the 96 EPC bits.
    ''' Nothing, or an array of any other length, yields Nothing without throwing.
    ''' </summary>
    Public Shared Function TryConvertTagDataToBayTag96(Data As UInt16()) As BayTag96
        Dim Tag As BayTag96 = Nothing
        If Data Is Nothing Then
            Tag = Nothing
        ElseIf Data.Length <> (1 + (NumBits / NumBitsPerWord)) Then
            Tag = Nothing
        Else
            Dim PC As UInt16 = Data(0)
            ' GetSubset takes the EPC words after the PC, and the length check above guarantees
            ' that exactly that many are present.
            Dim Words As UInt16() = Data.GetSubset(1, NumBits \ NumBitsPerWord)
            Tag = TryConvertTagDataToBayTag96(PC, Words)
        End If
        Return Tag
    End Function

    ''' <summary>
    ''' Returns Nothing when the factory fails or decodes the data as a different encoding type.
    ''' Unlike TryConvertTagHexToBayTag96, this path runs no IsValid check.
    ''' </summary>
    Public Shared Function TryConvertTagDataToBayTag96(Gen2PC As UInt16, EPCData As UInt16()) As BayTag96
        Dim Tag As BayTag96 = Nothing
        If EPCData Is Nothing Then
            Tag = Nothing
        ElseIf EPCData.Length <> (NumBits \ NumBitsPerWord) Then
            Tag = Nothing
        Else
            Tag = TryCast(TryConvertTagDataToEPCEncoding(Gen2PC, EPCData), BayTag96)
        End If
        Return Tag
    End Function

    ''' <summary>
    ''' Nothing or an empty string returns Nothing at once. Otherwise the factory's raw-URI parse
    ''' decides, and any other encoding type becomes Nothing through TryCast.
    ''' </summary>
    Public Shared Function TryConvertRawURItoBayTag96(RawURI As String) As BayTag96
        Dim Tag As BayTag96 = Nothing
        If String.IsNullOrEmpty(RawURI) Then
            Tag = Nothing
        Else
            Tag = TryCast(TryConvertRawURIToEPCEncoding(RawURI), BayTag96)
        End If
        Return Tag
    End Function

    Public Shared Function TryConvertTagHexToBayTag96(HexString As String) As BayTag96
        Dim Tag As BayTag96 = Nothing
        If String.IsNullOrEmpty(HexString) Then
            Tag = Nothing
        Else
            Dim EPCEncoding As EPCEncoding = Nothing
            Dim BayTag As BayTag96 = Nothing
            EPCEncoding = TryConvertTagHexToEPCEncoding(HexString)
            If EPCEncoding IsNot Nothing Then
                Try
                    ' The tag is built directly from the parsed words, not taken from the
                    ' factory's result type. The constructor throws for an AFI outside &H08 to
                    ' &H0A, and that gives Nothing.
                    BayTag = New BayTag96(EPCEncoding.ProtocolControl, EPCEncoding.GetEPCData())
                Catch ex As Exception
                    Return Nothing
                End Try
            End If
            ' A tag that builds but fails IsValid, such as one whose header byte is not 4, is
            ' still discarded.
            If BayTag IsNot Nothing AndAlso BayTag.IsValid Then
                Tag = BayTag
            Else
                Tag = Nothing
            End If
        End If
        Return Tag
    End Function

    Public Overloads Shared Function TryConvertTagDataToEPCEncoding(Gen2PC As UInt16, EPCData As UInt16()) As EPCEncoding
        Dim EncodeMe As EPCEncoding
        Try
            ' Gives the factory the same text shape as a hex string: the PC as four hex digits, a
            ' dot, then each EPC word as four hex digits. For example, PC &H1234 with words &H0041
            ' and &H00FF gives 1234.004100FF.
            Dim TheHexString As String = Gen2PC.ToString("X4") & "." & EPCData.AsString("X4", "")

            EncodeMe = Nothing
            ' The Boolean result is not used. The method relies on EncodeMe, which stays Nothing
            ' if the factory does not set it or throws.
            EPCEncodingFactory.TryParseHex(TheHexString, EncodeMe)
        Catch ex As Exception
            EncodeMe = Nothing
        End Try
        Return EncodeMe
    End Function

    ''' <summary>
    ''' Exceptions from the factory become Nothing, so callers only need to check for Nothing.
    ''' </summary>
    Public Overloads Shared Function TryConvertTagHexToEPCEncoding(TagHex As String) As EPCEncoding
        Dim EncodeMe As EPCEncoding
        Try
            EncodeMe = Nothing
            EPCEncodingFactory.TryParseHex(TagHex, EncodeMe)
        Catch ex As Exception
            Return Nothing
        End Try
        Return EncodeMe
    End Function

    Public Overloads Shared Function TryConvertRawURIToEPCEncoding(RawURI As String) As EPCEncoding
        Dim encodeMe As EPCEncoding
        Try
            encodeMe = Nothing
            EPCEncodingFactory.TryParseRawUri(RawURI, encodeMe)
        Catch ex As Exception
            Return Nothing
        End Try
        Return encodeMe
    End Function

    Public Overloads Shared Function ParseTagEncodingURI(Uri As String) As BayTag96
        ' A short form such as pridanor-baytag:1.2.W01.A02.B3..007 gets the prefix added, so one
        ' pattern check and one split serve both forms.
        If Text.RegularExpressions.Regex.IsMatch(Uri, UriRegexPatternTagShort) Then
            Uri = "urn:napex:tag:" & Uri
        End If

        If Text.RegularExpressions.Regex.Match(Uri, UriRegexPatternTag).Success Then
            ' Splitting on ':' gives urn, napex, tag, the tag type and then the body at index 4.
            ' The body then splits into 1, 2, warehouse, aisle, bay, an empty string and the
            ' antenna digits, for example W01, A02, B3, an empty string and 007.
            Dim Words As String() = Uri.Split(":")(4).Split(".")
            Dim Warehouse As String = Words(2)
            Dim Aisle As String = Words(3)
            Dim Bay As String = Words(4)
            ' The pattern allows only three digits, so CUShort receives at most 999 and cannot
            ' overflow; 007 becomes 7.
            Dim AntennaConfig As UInt16 = CUShort(Words(6))

            Try
                ' The URI carries no filter value, so every parsed tag gets SingleItem, which is
                ' AFI &H08.
                Return New BayTag96(BayTag96.FilterValues.SingleItem, _
                                        Warehouse, _
                                        Aisle, _
                                        Bay, _
                                        AntennaConfig)
            Catch ex As Exception
                Throw ex
            End Try
        Else
            ' Raised for any text that matches neither form, including a correct layout written
            ' with lower-case field letters.
            Throw New EPCUriInvalidException(EncodingScheme, Uri)
        End If
    End Function

    ''' <summary>
    ''' Any exception from ParseTagEncodingURI, including the regex's ArgumentNullException for a
    ''' Nothing string, becomes False with Tag set to Nothing.
    ''' </summary>
    Public Overloads Shared Function TryParseTagEncodingURI(Str As String, ByRef Tag As BayTag96) As Boolean
        Try
            Tag = ParseTagEncodingURI(Str)
            Return True
        Catch
            Tag = Nothing
            Return False
        End Try
    End Function

    Public Overloads Shared Function FilterValueToAFI(FilterValue As BayTag96.FilterValues) As Byte
        ' Bit 3 is always set, so the eight filter values map to AFIs &H08 through &H0F; Pallet
        ' (2) gives &H0A.
        Return (&H8 Or CByte(FilterValue))
    End Function

    Public Overloads Shared Function AFIToFilterValue(AFI As Byte) As BayTag96.FilterValues
        ' Only bit 3 is cleared and the other bits are kept, so an AFI above &H0F yields a number
        ' past the enum, which ValidateFilterValue then rejects.
        Return CType((AFI And Not &H8), BayTag96.FilterValues)
    End Function

    Public Overloads Shared Function FilterValueToGen2PC(FilterValue As BayTag96.FilterValues) As UInt16
        Return EncodeProtocolControl(WordsForNumBits(NumBits), True, FilterValueToAFI(FilterValue))
    End Function

    Public Overloads Shared Function Gen2PCToFilterValue(Gen2PC As UInt16) As BayTag96.FilterValues
        Return AFIToFilterValue(GetAFIFromPC(Gen2PC))
    End Function

    Public Overloads Shared Function IsValidGen2PC(Gen2PC As UInt16) As Boolean
        ' A PC passes only with the 96-bit word count, the NSI toggle bit set and an AFI whose
        ' filter value is 0 to 7. This accepts AFIs &H00 to &H07 and &H0B to &H0F, which the
        ' Gen2PC constructor refuses because it allows only &H08 to &H0A.
        If (GetNumWordsFromPC(Gen2PC) <> WordsForNumBits(NumBits)) Then
            Return False
        ElseIf Not GetNSIToggleBitFromPC(Gen2PC) Then
            Return False
        Else
            Dim AFI As Byte = GetAFIFromPC(Gen2PC)
            Try
                ValidateFilterValue(AFIToFilterValue(AFI))
            Catch ex As Exception
                Return False
            End Try
            Return True
        End If
    End Function

#Region "Hide / Show"
    ''' <summary>
    ''' These two overrides return this class's constants to the base class through its protected
    ''' properties.
    ''' </summary>
    Protected Overrides ReadOnly Property _EncodingScheme As String
        Get
            Return EncodingScheme
        End Get
    End Property

    Protected Overrides ReadOnly Property _UriTagType As String
        Get
            Return UriTagType
        End Get
    End Property

    'I'm adding this function to centralize the IsValid logic I'm using in each field, 
    ' a number of fields have the same filter value so why should I code the same test several 
    ' time when I can just code it once. 
    Protected Overloads Shared Sub ValidateFilterValue(FilterValue As BayTag96.FilterValues)

        ' The enum's underlying type is Byte, so the lower bound cannot fail. The check rejects
        ' anything above 7, such as 16 from AFI &H10.
        If (FilterValue < BayTag96.MinFilterValue) Or (FilterValue > BayTag96.MaxFilterValue) Then
            Throw New EPCFieldOutOfRangeException(EncodingScheme, _
                                                  Fields.FilterValue.Name, _
                                                  FilterValue, _
                                                  BayTag96.MinFilterValue, _
                                                  BayTag96.MaxFilterValue)
        End If
    End Sub

    ''' <summary>
    ''' Only a one-character string matching (2) passes, which means exactly 2, and it encodes to
    ''' the single UTF-8 byte 50.
    ''' </summary>
    Protected Shared Function EncodeSubHeader(SubHeader As String) As Byte()
        If String.IsNullOrEmpty(SubHeader) Then
            Throw New EPCFieldInvalidException(EncodingScheme, "Sub Header", SubHeader, "Cannot be Nothing, Null, Empty or White Space.")
        ElseIf SubHeader.Length > MaxSubHeaderRefLength Then
            Throw New EPCFieldOutOfRangeException(EncodingScheme, "Sub Header", SubHeader, MinSubHeaderRefLength, MaxSubHeaderRefLength)
        Else
            If Not Text.RegularExpressions.Regex.IsMatch(SubHeader, UriRegexUserMemoryIndicator) Then
                Throw New EPCFieldInvalidException(EncodingScheme, "Sub Header", SubHeader)
            Else
                Return Text.Encoding.UTF8.GetBytes(SubHeader)
            End If
        End If
    End Function

    ''' <summary>
    ''' Nothing and arrays longer than one byte are rejected. An empty array yields an empty string
    ''' that then fails the regex, and byte 50 decodes to 2.
    ''' </summary>
    Protected Shared Function DecodeSubHeader(EncodedSubHeader As Byte()) As String
        Dim Result As String

        If EncodedSubHeader Is Nothing Then
            Throw New EPCFieldInvalidException(EncodingScheme, "Sub Header", EncodedSubHeader, "Cannot be Nothing, Null, Empty or White Space.")
        ElseIf EncodedSubHeader.Length > MaxSubHeaderRefLength Then
            Throw New EPCFieldOutOfRangeException(EncodingScheme, "Sub Header", EncodedSubHeader, MinSubHeaderRefLength, MaxSubHeaderRefLength)
        Else
            Result = String.Empty

            Try
                For Each Code As Byte In EncodedSubHeader
                    If (Code >= MinChar) AndAlso (Code <= MaxChar) Then
                        Result &= ChrW(Code)
                    End If
                Next
            Catch ex As Exception
                Throw New EPCFieldInvalidException(EncodingScheme, "Sub Header", EncodedSubHeader, "Not a Thing, Works for bytes between 30 and 122")
            End Try

            If Not Text.RegularExpressions.Regex.IsMatch(Result, UriRegexUserMemoryIndicator) Then
                Throw New EPCFieldInvalidException(EncodingScheme, "Sub Header", EncodedSubHeader, "Failed RegEx check")
            End If
        End If

        Return Result
    End Function

    ''' <summary>
    ''' The pattern has no anchors, so a longer string passes if any three characters in a row are
    ''' digits or upper-case letters, as in xW01y.
    ''' </summary>
    Protected Overloads Shared Function IsWarehouseValid(Warehouse As String) As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(Warehouse, UriRegexWarehouse)
    End Function

    ''' <summary>
    ''' Turns any exception from DecodeWarehouse into False, so callers get a Boolean instead of an
    ''' exception.
    ''' </summary>
    Protected Overloads Shared Function IsWarehouseValid(EncodedWarehouse As Byte()) As Boolean
        Try
            DecodeWarehouse(EncodedWarehouse)
            Return True
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' A Nothing string throws on the Length read before any check runs. Length is checked before
    ''' the pattern, so W1 fails as missing digits and w01 fails the regex. W01 becomes bytes 87,
    ''' 48, 49, one byte per character because only ASCII can pass.
    ''' </summary>
    Protected Overloads Shared Function EncodeWarehouse(Warehouse As String) As Byte()
        If (Warehouse.Length < MinWarehouseRefLength) Then
            Throw New EPCFieldInvalidException(EncodingScheme, Fields.Warehouse.Name, Warehouse, "Missing leading digits")
        ElseIf Warehouse.Length > MaxWarehouseRefLength Then
            Throw New EPCFieldInvalidException(EncodingScheme, Fields.Warehouse.Name, Warehouse, "Too many digits")
        Else
            If Not Text.RegularExpressions.Regex.IsMatch(Warehouse, UriRegexWarehouse) Then
                Throw New EPCFieldInvalidException(EncodingScheme, Fields.Warehouse.Name, Warehouse, "Failed RegEx check - expecting only letters A-Z upper case and numbers 0-9")
            Else
                ' Now that we have warehouse as a string of 3 we must turn it into an array of 3
                Return Text.Encoding.UTF8.GetBytes(Warehouse)
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds the text from the kept bytes and checks it against the unanchored pattern. A Nothing
    ''' array throws an out-of-range exception with bounds 1 and 3.
    ''' </summary>
    Protected Overloads Shared Function DecodeWarehouse(EncodedWarehouse As Byte()) As String
        Dim Result As String

        If EncodedWarehouse Is Nothing Then
            Throw New EPCFieldOutOfRangeException(EncodingScheme, Fields.Warehouse.Name, EncodedWarehouse, 1, 3)
        Else
            Result = String.Empty

            Try
                For Each Code As Byte In EncodedWarehouse
                    If (Code >= MinChar) AndAlso (Code <= MaxChar) Then
                        Result &= ChrW(Code)
                    End If
                Next
            Catch ex As Exception
                Throw New EPCFieldInvalidException(EncodingScheme, Fields.Warehouse.Name, EncodedWarehouse, "Not a Thing, Works for bytes between 48 and 122")
            End Try

            If Not Text.RegularExpressions.Regex.IsMatch(Result, UriRegexWarehouse) Then
                Throw New EPCFieldInvalidException(EncodingScheme, Fields.Warehouse.Name, EncodedWarehouse, _
                                                   "Failed RegEx check - expecting only letters A-Z upper case and numbers")
            End If
        End If

        Return Result
    End Function

    Protected Overloads Shared Function IsAisleValid(Aisle As String) As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(Aisle, UriRegexAisle)
    End Function

    Protected Overloads Shared Function IsAisleValid(EncodedAisle As Byte()) As Boolean
        Try
            DecodeAisle(EncodedAisle)
            Return True
        Catch
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Follows the same length-then-pattern order as EncodeWarehouse; A02 becomes bytes 65, 48, 50.
    ''' </summary>
    Protected Overloads Shared Function EncodeAisle(Aisle As String) As Byte()
        If (Aisle.Length < MinAisleRefLength) Then
            Throw New EPCFieldInvalidException(EncodingScheme, Fields.Aisle.Name, Aisle, "Missing leading digits")
        ElseIf Aisle.Length > MaxAisleRefLength Then
            Throw New EPCFieldInvalidException(EncodingScheme, Fields.Aisle.Name, Aisle, "Too many digits")
        Else
            If Not Text.RegularExpressions.Regex.IsMatch(Aisle, UriRegexAisle) Then
                Throw New EPCFieldInvalidException(EncodingScheme, Fields.Aisle.Name, Aisle, "Failed RegEx check - expecting only letters A-Z upper case and numbers 0-9")
            Else
                ' Now that we have Aisle as a string of 3 we must turn it into an array of 3
                Return Text.Encoding.UTF8.GetBytes(Aisle)
            End If
        End If
    End Function


    ''' <summary>
    ''' Checks against the warehouse pattern, which is the same three-character class as the aisle
    ''' pattern.
    ''' </summary>
    Protected Overloads Shared Function DecodeAisle(EncodedAisle As Byte()) As String
        Dim Result As String

        If EncodedAisle Is Nothing Then
            Throw New EPCFieldOutOfRangeException(EncodingScheme, Fields.Aisle.Name, EncodedAisle, 1, 3)
        Else
            Result = String.Empty

            Try

                For Each Code As Byte In EncodedAisle
                    If (Code >= MinChar) AndAlso (Code <= MaxChar) Then
                        Result &= ChrW(Code)
                    End If
                Next
            Catch ex As Exception
                Throw New EPCFieldInvalidException(EncodingScheme, Fields.Aisle.Name, EncodedAisle, "Not a Thing, Works for bytes between 48 and 122")
            End Try

            If Not Text.RegularExpressions.Regex.IsMatch(Result, UriRegexWarehouse) Then
                Throw New EPCFieldInvalidException(EncodingScheme, Fields.Aisle.Name, EncodedAisle, _
                                                   "Failed RegEx check - expecting only letters A-Z upper case and numbers")
            End If
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Because the pattern is unanchored, any two matching characters in a row are enough.
    ''' </summary>
    Protected Overloads Shared Function IsBayValid(Bay As String) As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(Bay, UriRegexBay)
    End Function

    Protected Overloads Shared Function IsBayValid(EncodedBay As Byte()) As Boolean
        Try
            DecodeBay(EncodedBay)
            Return True
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Exactly two characters are needed because the bay field holds 16 bits; B3 becomes bytes 66,
    ''' 51.
    ''' </summary>
    Protected Overloads Shared Function EncodeBay(Bay As String) As Byte()
        If (Bay.Length < MinBayRefLength) Then
            Throw New EPCFieldInvalidException(EncodingScheme, Fields.Bay.Name, Bay, "Missing leading digits")
        ElseIf Bay.Length > MaxBayRefLength Then
            Throw New EPCFieldInvalidException(EncodingScheme, Fields.Bay.Name, Bay, "Too many digits")
        Else
            If Not Text.RegularExpressions.Regex.IsMatch(Bay, UriRegexBay) Then
                Throw New EPCFieldInvalidException(EncodingScheme, Fields.Bay.Name, Bay, _
                                                   "Failed RegEx check - expecting only letters A-Z upper case and numbers 0-9")
            Else
                ' Now that we have Bay as a string of 2 we must turn it into an array of 2
                Return Text.Encoding.UTF8.GetBytes(Bay)
            End If
        End If
    End Function


    ''' <summary>
    ''' Uses the same byte filtering as DecodeWarehouse, then the two-character pattern. A Nothing
    ''' array throws with bounds 1 and 2.
    ''' </summary>
    Protected Overloads Shared Function DecodeBay(EncodedBay As Byte()) As String
        Dim Result As String

        If EncodedBay Is Nothing Then
            Throw New EPCFieldOutOfRangeException(EncodingScheme, Fields.Bay.Name, EncodedBay, 1, 2)
        Else
            Result = String.Empty

            Try

                For Each Code As Byte In EncodedBay
                    If (Code >= MinChar) AndAlso (Code <= MaxChar) Then
                        Result &= ChrW(Code)
                    End If
                Next
            Catch ex As Exception
                Throw New EPCFieldInvalidException(EncodingScheme, Fields.Bay.Name, EncodedBay, "Not a Thing, Works for bytes between 30 and 122")
            End Try


            If Not Text.RegularExpressions.Regex.IsMatch(Result, UriRegexBay) Then
                Throw New EPCFieldInvalidException(EncodingScheme, Fields.Bay.Name, EncodedBay, _
                                                   "Failed RegEx check - expecting only letters A-Z upper case and numbers 0-9")
            End If
        End If

        Return Result
    End Function
#End Region

    ' Constructors

    Protected Friend Sub New(Gen2PC As UInt16, EPCData As UInt16())
        MyBase.New()

        ' Only AFIs &H08 to &H0A, that is filter values SingleItem, Grouping and Pallet, are
        ' accepted. Anything else throws before any EPC data is loaded.
        Dim AFI = GetAFIFromPC(Gen2PC)
        If (AFI < &H8) OrElse (AFI > &HA) Then

            Throw New ArgumentException(String.Format("Unknown AFI from Gen2PC: {0} --  {1}", Gen2PC, AFI), "Gen2PC")
        Else
            InitNApexTag(NumBits, Gen2PC, EPCData)
        End If
    End Sub

    Public Sub New(FilterValue As BayTag96.FilterValues, _
                   Warehouse As String, _
                   Aisle As String, _
                   Bay As String, _
                   AntennaConfig As UInt16)

        Me.New()

        ' AFI is set directly here rather than through the FilterValue setter, and
        ' FilterValueToAFI does no range check of its own.
        AFI = FilterValueToAFI(FilterValue)

        Header = HeaderStandard
        ' Chars(1) skips the opening parenthesis of (1) and (2), giving the characters 1 and 2.
        SubHeader = UriRegexSubHeader.Chars(1)
        Me.UserMemoryIndicator = UriRegexUserMemoryIndicator.Chars(1)

        ' Upper-casing before the setters lets w01 pass the encoders' upper-case-only pattern. A
        ' Nothing argument throws on ToUpper.
        Me.Warehouse = Warehouse.ToUpper()
        Me.Aisle = Aisle.ToUpper()
        Me.Bay = Bay.ToUpper()
        Me.AntennaConfig = AntennaConfig
    End Sub
End Class
