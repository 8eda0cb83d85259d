' Builds BayTag96 tags for the non-EPC tag factory, from a Gen2 PC word with EPC words or from a
' tag-encoding URI, and screens AFIs and URIs. One shared instance, made by the shared
' constructor, is what Register hands to NonEPCTagFactory.
Imports NorthernApex.RFID.EPCglobal
Imports System.Text.RegularExpressions
Imports NorthernApex.RFID.EPCglobal.TDS
Public Class BayTag96Factory
    Inherits NonEPCTagSubFactory

#Region "Declare Internal Variable(s)"
    Protected Shared mInstance As BayTag96Factory
#End Region

#Region "Constructor(s)"
    Shared Sub New()
        ' Runs once, before the type's first use, so Instance and Register see the same object.
        mInstance = New BayTag96Factory
    End Sub

    Protected Sub New()
    End Sub
#End Region

#Region "Public Interfaces"
    Public Shared ReadOnly Property Instance As BayTag96Factory
        Get
            Return mInstance
        End Get
    End Property

    Public Shared Sub Register()
        NonEPCTagFactory.Register(mInstance)
    End Sub

    Public Overrides Function IsValidAFI(ByVal AFI As Byte) As Boolean
        ' AFI 9 passes, for example; 7 or 11 falls to Case Else and is refused.
        Select Case AFI
            Case 8, 9, 10
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Overrides Function IsValidTagEncoding(ByVal Uri As String) As Boolean
        Return Regex.IsMatch(Uri, BayTag96.UriRegexPatternTag)
    End Function

    Public Overrides Function Create(ByVal Gen2PC As UShort, ByVal EPCData() As UShort) As TDS.NonEPCTag
        Return Create(-1, Gen2PC, EPCData)
    End Function

    Public Overrides Function Create(ByVal NumBits As Integer, ByVal Gen2PC As UShort, ByVal EPCData() As UShort) As TDS.NonEPCTag
        ' A refused PC returns Nothing before any tag is built, and a built tag failing IsValid
        ' also becomes Nothing, so callers must check for Nothing.
        If BayTag96.IsValidGen2PC(Gen2PC) = False Then
            Return Nothing
        End If

        Dim tag As New BayTag96(Gen2PC, EPCData)
        If tag.IsValid = False Then
            tag = Nothing
        End If
        Return tag
    End Function

    Public Overrides Function ParseTagEncodingUri(ByVal Uri As String) As TDS.NonEPCTag
        Return BayTag96.ParseTagEncodingURI(Uri)
    End Function
#End Region
End Class
