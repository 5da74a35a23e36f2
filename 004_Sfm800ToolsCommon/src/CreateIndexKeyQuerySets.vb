' Holds the per-table query sets read from one container element. Deserialize replaces the list
' with the sets that CreateIndexKeyQuerySet.FromXml builds from the matching children.
Imports System.Xml.Linq

Public Class CreateIndexKeyQuerySets
    Public Const XmlName As String = "CreateIndexKeyQuerySets"

    Private MyList As New List(Of CreateIndexKeyQuerySet)

    Public ReadOnly Property Items() As System.Collections.ObjectModel.ReadOnlyCollection(Of CreateIndexKeyQuerySet)
        Get
            Return MyList.AsReadOnly
        End Get
    End Property

    Friend Function Deserialize(ByVal e As XElement) As Boolean
        If e Is Nothing Then Throw New ArgumentNullException("e", "invalid element reference, cannot deserialize")

        ' Cleared first, so a call that finds no usable set leaves the list empty. The result is
        ' True only when at least one set was read.
        Me.MyList.Clear()
        For Each x As XElement In e.Elements
            With x
                Select Case .Name
                    Case CType(CreateIndexKeyQuerySet.XmlName, XName)
                        Dim ciqs = CreateIndexKeyQuerySet.FromXml(x)
                        If ciqs IsNot Nothing Then Me.MyList.Add(ciqs)
                End Select
            End With
        Next
        Return Me.MyList.Count > 0
    End Function

End Class
