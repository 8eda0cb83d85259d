Imports NorthernApex.RFID.EPCglobal.TDS
Imports RenroVo.Pridanor.TagStructure

''' <summary>
''' Prints the decoded fields of each tag hex string (PC and EPC words) or tag URI on the command line.
''' </summary>
Module Program
    ''' <summary>
    ''' Returns how many arguments could not be parsed, so the exit code is zero only when every
    ''' argument was read as a tag.
    ''' </summary>
    Function Main(Args As String()) As Integer
        ' Both sub-factories are registered before any parsing, so the generic hex and raw-URI
        ' parsers below can recognise these tag types, as the tests rely on.
        BayTag96Factory.Register()
        LicensePlateTagFactory.Register()

        Dim Failed As Integer = 0
        For Each Arg As String In Args
            Dim BayTag As BayTag96 = Nothing
            Dim Plate As LicensePlateTag96 = Nothing
            Dim Tag As EPCEncoding = Nothing
            ' The URI forms are tried first, bay tag before plate; OrElse stops at the first
            ' success, so at most one of BayTag and Plate is set.
            If BayTag96.TryParseTagEncodingURI(Arg, BayTag) OrElse LicensePlateTag96.TryParseTagEncodingURI(Arg, Plate) Then
                ' Casting BayTag to EPCEncoding gives If a common type; the result is BayTag when
                ' it was parsed, otherwise Plate.
                Tag = If(CType(BayTag, EPCEncoding), Plate)
            ElseIf Not EPCEncodingFactory.TryParseRawUri(Arg, Tag) AndAlso Not EPCEncodingFactory.TryParseHex(Arg, Tag) Then
                Console.WriteLine("{0}: neither tag hex nor a tag URI", Arg)
                Failed += 1
                Continue For
            End If

            ' The generic parsers can also produce these types, so the result is re-cast whichever
            ' branch set Tag.
            BayTag = TryCast(Tag, BayTag96)
            Plate = TryCast(Tag, LicensePlateTag96)
            If BayTag IsNot Nothing Then
                Console.WriteLine("{0}: bay tag, filter {1}, warehouse {2}, aisle {3}, bay {4}, antenna configuration {5}, section {6}",
                                  Arg, BayTag.FilterValue, BayTag.Warehouse, BayTag.Aisle, BayTag.Bay, BayTag.AntennaConfig, BayTag.SectionId)
            ElseIf Plate IsNot Nothing Then
                Console.WriteLine("{0}: license plate tag, prefix {1}, plate {2}", Arg, Plate.Prefix, Plate.LicensePlate)
            Else
                Console.WriteLine("{0}: other tag", Arg)
            End If
            Console.WriteLine("  hex {0}, URI {1}", Tag.GetHexStringFull(), Tag.GetEncodingString())
        Next
        Return Failed
    End Function
End Module
