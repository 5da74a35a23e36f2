' Reads one table's group of query texts from XML. FromXml takes the TableName attribute to create
' the set. It then wraps the trimmed text of each CreateIndexKeyQuery child in a
' CreateIndexKeyQuery, whose GetQueryText later adapts the table name to the provider. Items hands
' the list out read-only.
Imports System.Xml.Linq

Public Class CreateIndexKeyQuerySet
    Public Const XmlName As String = "CreateIndexKeyQueries"

    Private _tableName As String = ""
    Public Property TableName As String
        Get
            Return _tableName
        End Get
        Private Set(ByVal value As String)
            _tableName = value
        End Set
    End Property

    Private MyList As New List(Of CreateIndexKeyQuery)

    Public ReadOnly Property Items() As System.Collections.ObjectModel.ReadOnlyCollection(Of CreateIndexKeyQuery)
        Get
            Return MyList.AsReadOnly
        End Get
    End Property

    Private Sub New()
        'disable parameterless constructor
    End Sub

    ''' <summary>
    ''' Protected, so from outside this class only FromXml or a derived class can create a set.
    ''' </summary>
    Protected Sub New(ByVal tableName As String)
        Me.TableName = tableName
    End Sub

    Private Enum EElements
        CreateIndexKeyQuery
    End Enum

    Private Enum EAttributes
        TableName
    End Enum

    Friend Shared Function FromXml(ByVal e As XElement) As CreateIndexKeyQuerySet
        If e Is Nothing Then Throw New ArgumentNullException("e", "invalid element reference, cannot deserialize")
        Dim oResult As CreateIndexKeyQuerySet = Nothing
        ' Without a TableName attribute oResult stays Nothing, the children are never read and the
        ' caller gets Nothing. An empty attribute value still yields a set.
        For Each oAttribute As XAttribute In e.Attributes
            With oAttribute
                Select Case .Name
                    Case CType(EAttributes.TableName.ToString, XName)
                        oResult = New CreateIndexKeyQuerySet(.Value)
                End Select
            End With
        Next
        If oResult IsNot Nothing Then
            For Each oElement As XElement In e.Elements
                With oElement
                    Select Case .Name
                        ' Names are compared as exact XNames, so case must match and a namespaced
                        ' element is skipped. Children whose text trims to empty are dropped
                        ' because Create returns Nothing for them.
                        Case CType(EElements.CreateIndexKeyQuery.ToString, XName)
                            Dim ciq As CreateIndexKeyQuery = CreateIndexKeyQuery.Create(.Value)
                            If ciq IsNot Nothing Then
                                oResult.MyList.Add(ciq)
                            End If
                    End Select
                End With
            Next
        End If
        Return oResult
    End Function
End Class
