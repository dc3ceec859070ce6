' A collection of AmsLiteral objects keyed by each object's Index value: Add and Remove use that
' key, and the default Item property reads or replaces an entry by index.
Imports System
<CLSCompliant(True)> Public Class AmsLiterals
    Inherits System.Collections.DictionaryBase
    Public Sub Add(ByVal pLabel As AmsLiteral)
        Me.Dictionary.Add(pLabel.Index, pLabel)
    End Sub

    Public Sub Remove(ByVal plabel As AmsLiteral)
        Me.Dictionary.Remove(plabel.Index)
    End Sub

    Default Public Property Item(ByVal idx As Integer) As AmsLiteral
        Get
            Return CType(Me.Dictionary(idx), AmsLiteral)
        End Get
        Set(ByVal Value As AmsLiteral)
            Me.Dictionary.Item(idx) = Value
        End Set
    End Property
End Class
