Imports NorthernApex.RFID.EPCglobal.TDS
Imports Xunit

Public Class BayTag96Tests
    Private Const TagHex As String = "3108040257303141303242330007"

    ''' <summary>
    ''' Registering in the shared constructor runs before any test in this class, which the generic
    ''' hex parsing at 830 depends on.
    ''' </summary>
    Shared Sub New()
        BayTag96Factory.Register()
    End Sub

    ''' <summary>
    ''' Every field except Bay is fixed, so two calls with the same Bay are expected to compare
    ''' equal.
    ''' </summary>
    Private Shared Function NewTag(Optional Bay As String = "B3") As BayTag96
        Return New BayTag96(BayTag96.FilterValues.SingleItem, "w01", "A02", Bay, 7)
    End Function

    <Fact>
    Public Sub BuildsTheTagAndReadsItsFieldsBack()
        Dim Tag = NewTag()
        Assert.True(Tag.IsValid())
        ' The lower-case warehouse passed in by NewTag is expected to read back in upper case.
        Assert.Equal("W01", Tag.Warehouse)
        Assert.Equal("A02", Tag.Aisle)
        Assert.Equal("B3", Tag.Bay)
        Assert.Equal(7US, Tag.AntennaConfig)
        Assert.Equal("W01A02B3", Tag.SectionId)
        Assert.Equal(BayTag96.FilterValues.SingleItem, Tag.FilterValue)
        Assert.Equal(TagHex, Tag.GetHexStringFull())

        ' Changing only the filter is expected to change only the PC's low byte, from 08 to 0A.
        Tag.FilterValue = BayTag96.FilterValues.Pallet
        Assert.Equal(&H310AUS, Tag.ProtocolControl)
        Assert.Equal(BayTag96.FilterValues.Pallet, Tag.FilterValue)
    End Sub

    <Theory>
    <InlineData("W1")>
    <InlineData("W001")>
    <InlineData("W-1")>
    Public Sub RefusesABadWarehouse(Warehouse As String)
        ' The three cases are too short, too long and a character outside letters and digits.
        Assert.Throws(Of EPCFieldInvalidException)(Function() New BayTag96(BayTag96.FilterValues.SingleItem, Warehouse, "A02", "B3", 7))
    End Sub

    <Fact>
    Public Sub ComparesByValue()
        Assert.True(NewTag().Equals(NewTag()))
        Assert.Equal(0, NewTag().CompareTo(NewTag()))
        Assert.True(NewTag("B3").CompareTo(NewTag("B4")) < 0)
        Assert.False(NewTag("B3").Equals(NewTag("B4")))
        ' A non-tag argument is expected to sort before any tag, so the result is positive.
        Assert.True(NewTag().CompareTo(CObj("not a tag")) > 0)
    End Sub

    <Fact>
    Public Sub ConvertsItsHexBackAndRefusesOtherHex()
        Assert.True(NewTag().Equals(BayTag96.TryConvertTagHexToBayTag96(TagHex)))
        ' The same words with dot separators are expected to parse to the same tag.
        Assert.True(NewTag().Equals(BayTag96.TryConvertTagHexToBayTag96("3108.0402.5730.3141.3032.4233.0007")))
        ' Hex that parses as a plate tag must give Nothing rather than an exception.
        Assert.Null(BayTag96.TryConvertTagHexToBayTag96(New LicensePlateTag96("IL", "0123456789").GetHexStringFull()))
        Assert.Null(BayTag96.TryConvertTagHexToBayTag96("3108050257303141303242330007")) ' header 5
        Assert.Null(BayTag96.TryConvertTagHexToBayTag96("310B040257303141303242330007")) ' AFI of a reserved filter
        Assert.Null(BayTag96.TryConvertTagHexToBayTag96("3108040257303141303242"))       ' too short for the PC
        Assert.Null(BayTag96.TryConvertTagHexToBayTag96("zz"))
        Assert.Null(BayTag96.TryConvertTagHexToBayTag96(""))
    End Sub

    <Fact>
    Public Sub ConvertsTagDataOnceTheFactoryIsRegistered()
        Dim Tag = NewTag()
        Assert.True(Tag.Equals(BayTag96.TryConvertTagDataToBayTag96(Tag.ProtocolControl, Tag.GetEPCData())))
        Assert.True(Tag.Equals(BayTag96.TryConvertTagDataToBayTag96(Tag.GetFullData())))
        ' The EPC words without the PC, and a PC followed by the full data, both have the wrong
        ' length and are refused.
        Assert.Null(BayTag96.TryConvertTagDataToBayTag96(Tag.GetEPCData()))
        Assert.Null(BayTag96.TryConvertTagDataToBayTag96(Tag.ProtocolControl, Tag.GetFullData()))
        Assert.Null(BayTag96.TryConvertTagDataToBayTag96(Nothing))

        Dim Parsed As EPCEncoding = Nothing
        Assert.True(EPCEncodingFactory.TryParseHex(TagHex, Parsed))
        Assert.IsType(Of BayTag96)(Parsed)
    End Sub

    <Fact>
    Public Sub ParsesBothUriFormsAndItsOwnEncodingString()
        ' The short form without the URN lead, and at 837 an upper-case URN lead, are both
        ' expected to parse.
        Assert.True(NewTag().Equals(BayTag96.ParseTagEncodingURI("pridanor-baytag:1.2.W01.A02.B3..007")))
        Assert.True(NewTag().Equals(BayTag96.ParseTagEncodingURI("URN:NAPEX:TAG:pridanor-baytag:1.2.W01.A02.B3..007")))
        Assert.True(NewTag().Equals(BayTag96.TryConvertRawURItoBayTag96("urn:napex:tag:pridanor-baytag:1.2.W01.A02.B3..007")))

        Dim Tag As New BayTag96(BayTag96.FilterValues.SingleItem, "ZZ9", "000", "A1", 999)
        ' The encoding string is expected in the short form, with the antenna configuration as
        ' three digits, like the "007" at 836.
        Assert.Equal("pridanor-baytag:1.2.ZZ9.000.A1..999", Tag.GetEncodingString())
        Assert.True(Tag.Equals(BayTag96.ParseTagEncodingURI(Tag.GetEncodingString())))
        ' The tag is round-tripped through its hex, then its URI, and must come back equal.
        Assert.True(Tag.Equals(BayTag96.ParseTagEncodingURI(BayTag96.TryConvertTagHexToBayTag96(Tag.GetHexStringFull()).GetEncodingString())))
    End Sub

    <Fact>
    Public Sub RefusesAUriThatIsNoBayTag()
        ' A lower-case warehouse in a URI is rejected with an exception, although the constructor
        ' accepted "w01".
        Assert.Throws(Of EPCUriInvalidException)(Function() BayTag96.ParseTagEncodingURI("pridanor-baytag:1.2.w01.A02.B3..007"))
        Dim Tag As BayTag96 = NewTag()
        ' The Try form must reset the ByRef tag to Nothing even when it already held a tag.
        Assert.False(BayTag96.TryParseTagEncodingURI("pridanor-baytag:4.2.W01.A02.B3..007", Tag))
        Assert.Null(Tag)
        Assert.Null(BayTag96.TryConvertRawURItoBayTag96("urn:napex:tag:daltanor-lptag:IL.0123456789"))
    End Sub

    <Fact>
    Public Sub ChecksTheGen2PC()
        Assert.True(BayTag96.IsValidGen2PC(&H3108US))
        Assert.False(BayTag96.IsValidGen2PC(&H2908US)) ' five words
        Assert.False(BayTag96.IsValidGen2PC(&H3008US)) ' no NSI toggle
        Assert.False(BayTag96.IsValidGen2PC(&H3120US)) ' AFI far above the filter values
    End Sub
End Class

Public Class LicensePlateTag96Tests
    Shared Sub New()
        LicensePlateTagFactory.Register()
    End Sub

    <Fact>
    Public Sub BuildsParsesAndConvertsAPlate()
        Dim Tag As New LicensePlateTag96("IL", "0123456789")
        ' The full plate is the prefix followed by the ten-character plate.
        Assert.Equal("IL0123456789", Tag.LicensePlateFull)
        Assert.Equal("IL0123456789", LicensePlateTag96.ParseTagEncodingURI("daltanor-lptag:IL.0123456789").LicensePlateFull)
        Assert.Equal("IL0123456789", LicensePlateTag96.ParseTagEncodingURI(Tag.GetEncodingString()).LicensePlateFull)
        Assert.Equal("IL0123456789", LicensePlateTag96.TryConvertTagHexToLicensePlateTag96(Tag.GetHexStringFull()).LicensePlateFull)
        Assert.Equal("IL0123456789", LicensePlateTag96.TryConvertTagDataToLicensePlateTag96(Tag.GetFullData()).LicensePlateFull)
        Assert.Equal("IL0123456789", LicensePlateTag96.TryConvertRawURItoLicensePlateTag96(Tag.GetEncodingString()).LicensePlateFull)
        Assert.True(LicensePlateTag96.IsValidGen2PC(Tag.ProtocolControl))
        ' The PC is still valid after the hex round trip, because the PC and EPC constructor
        ' stores DefaultPC.
        Assert.True(LicensePlateTag96.IsValidGen2PC(LicensePlateTag96.TryConvertTagHexToLicensePlateTag96(Tag.GetHexStringFull()).ProtocolControl))
        ' AFI 8 is refused here, since IsValidGen2PC accepts only 7.
        Assert.False(LicensePlateTag96.IsValidGen2PC(&H3108US))
    End Sub

    <Fact>
    Public Sub RefusesABadPrefixOrPlate()
        Assert.Throws(Of EPCFieldInvalidException)(Function() New LicensePlateTag96("XX", "0123456789"))
        Assert.Throws(Of EPCFieldInvalidException)(Function() New LicensePlateTag96("IL", "012345678"))
        ' The prefix and plate in a URI are case-sensitive, so a lower-case prefix is refused.
        Assert.Throws(Of EPCUriInvalidException)(Function() LicensePlateTag96.ParseTagEncodingURI("daltanor-lptag:il.0123456789"))
        ' A plate that decodes without ten upper-case letters or digits fails IsValid, so the
        ' result is Nothing.
        Assert.Null(LicensePlateTag96.TryConvertTagHexToLicensePlateTag96("3507494C3031323334353637382D")) ' plate ends in "-"
        ' If the generic parser yields a tag, its AFI 9 makes the constructor throw
        ' ArgumentException, which is caught and gives Nothing.
        Assert.Null(LicensePlateTag96.TryConvertTagHexToLicensePlateTag96("3109040257303141303242330007")) ' a bay tag's AFI
    End Sub
End Class
