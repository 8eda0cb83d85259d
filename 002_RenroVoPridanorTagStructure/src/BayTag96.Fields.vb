Partial Public Class BayTag96

    ''' <summary>The names the fields go by in exceptions.</summary>
    Public NotInheritable Class Fields
        Public NotInheritable Class Header
            Public Const Name As String = "Header"
        End Class
        Public NotInheritable Class FilterValue
            Public Const Name As String = "Filter Value"
        End Class
        Public NotInheritable Class Warehouse
            Public Const Name As String = "Warehouse"
        End Class
        Public NotInheritable Class Aisle
            Public Const Name As String = "Aisle"
        End Class
        Public NotInheritable Class Bay
            Public Const Name As String = "Bay"
        End Class
        Public NotInheritable Class AntennaConfig
            Public Const Name As String = "Antenna Configuration"
        End Class
    End Class

    ''' <summary>A blank 96-bit tag with the default PC, for the constructor to fill.</summary>
    Private Sub New()
        MyBase.New()
        InitNApexTag(NumBits, DefaultPC, New UInt16(NumBits \ NumBitsPerWord - 1) {})
    End Sub
End Class
