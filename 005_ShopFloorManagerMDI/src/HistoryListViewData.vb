' Holds a snapshot of one history list view for a machine tool and data item pair. Store copies
' the ListView's HistoryItem rows and its View into private state, and Recover later refills a
' ListView from that state. The pair also yields a string Key that indexes snapshots. ToXML and
' FromXML persist the snapshot as a HistoryData element: its attributes name the pair and its
' children are serialized HistoryItems. FromXML starts from an empty instance and needs each id
' attribute to come before its name attribute, which is the order ToXML writes them.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Xml.Linq
Imports System.Diagnostics

Public Class HistoryListViewData

#Region "Private"
    Private _machineTool As MachineTool
    Private _dataItem As MachineEvent.DataItem
    ''' <summary>
    ''' Kept from the last Store call; it is Nothing until then or after Store(Nothing), and
    ''' IsViewInitialized reports which.
    ''' </summary>
    Private _viewBase As ViewBase
    ''' <summary>
    ''' Snapshot rows in ListView order; Store refills it and EvaluateChildElement appends to it
    ''' during FromXML.
    ''' </summary>
    Private _items As New List(Of HistoryItem)

#End Region 'Private


#Region "Constructors"
    Private Sub New() : End Sub
    Private Sub New(ByVal mt As MachineTool, ByVal di As MachineEvent.DataItem)
        Me.MachineTool = mt
        Me.DataItem = di

    End Sub
#End Region 'Constructors

#Region "Static factory"
    ''' <summary>
    ''' Returns Nothing instead of throwing when either argument is Nothing, so callers must check
    ''' the result.
    ''' </summary>
    Public Shared Function Create(ByVal mt As MachineTool, ByVal di As MachineEvent.DataItem) As HistoryListViewData
        If (mt Is Nothing) Then Return Nothing
        If (di Is Nothing) Then Return Nothing
        Return New HistoryListViewData(mt, di)
    End Function
#End Region 'Static factory


#Region "Properties"
    Public ReadOnly Property Items As ReadOnlyCollection(Of HistoryItem)
        Get
            Return _items.AsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' A linear scan keeps the item with the latest EventTime; on equal times the earlier item
    ''' stays, and an empty list gives Nothing.
    ''' </summary>
    Public Function GetMostRecentItem() As HistoryItem

        Dim result As HistoryItem = Nothing
        Dim tmp As HistoryItem

        For Each tmp In Items
            If result Is Nothing Then
                result = tmp
            ElseIf result.EventTime < tmp.EventTime Then
                result = tmp
            End If
        Next

        Return result

    End Function

    Public Property MachineTool As MachineTool
        Get
            Return _machineTool
        End Get
        Private Set(ByVal value As MachineTool)
            _machineTool = value
        End Set
    End Property

    Public Property DataItem As MachineEvent.DataItem
        Get
            Return _dataItem
        End Get
        Private Set(ByVal value As MachineEvent.DataItem)
            _dataItem = value
        End Set
    End Property

    Public Function Key() As String
        Return Key(Me.MachineTool, DataItem)
    End Function

    ''' <summary>
    ''' Missing parts count as id 0: a machine tool with Id 5 and a data item with Id 12 give
    ''' "MT:5:DI:12", and a Nothing data item gives "MT:5:DI:0".
    ''' </summary>
    Public Shared Function Key(ByVal mt As MachineTool, ByVal di As MachineEvent.DataItem) As String
        Dim m_id As Integer = 0
        Dim i_id As Integer = 0

        If mt IsNot Nothing Then
            m_id = mt.Id
        End If
        If di IsNot Nothing Then
            i_id = di.Id
        End If

        Return "MT:" & m_id & ":DI:" & i_id
    End Function
#End Region 'Properties

    ''' <summary>
    ''' Clears first, so a later Recover shows only what this call saw; passing Nothing also drops
    ''' the stored view.
    ''' </summary>
    Public Sub Store(ByVal lv As ListView)
        _items.Clear()

        If lv Is Nothing Then
            _viewBase = Nothing
        Else
            _viewBase = lv.View

            ' Every entry must be a HistoryItem; any other object makes CType throw
            ' InvalidCastException and leaves _items partly filled.
            For Each o As Object In lv.Items.SourceCollection
                Dim hi As HistoryItem = CType(o, HistoryItem)
                _items.Add(hi)
            Next

        End If

    End Sub

    Public ReadOnly Property IsViewInitialized() As Boolean
        Get
            Return _viewBase IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Replaces the stored view with vb before refilling, so the view kept by Store is lost.
    ''' </summary>
    Public Sub Recover(ByVal lv As ListView, ByVal vb As ViewBase)
        _viewBase = vb
        Recover(lv)
    End Sub

    ''' <summary>
    ''' lv must not be Nothing, and its Items collection must be directly editable, because WPF
    ''' throws InvalidOperationException on Items.Clear or Items.Add while ItemsSource is in use.
    ''' </summary>
    Public Sub Recover(ByVal lv As ListView)
        lv.Items.Clear()
        lv.View = _viewBase

        For Each hi As HistoryItem In _items
            lv.Items.Add(hi)
        Next

    End Sub

#Region "Serialization"

    Private Enum EAttributeId
        MachineId
        MachineName
        DataItemId
        DataItemName
    End Enum
    ''' <summary>
    ''' Any exception while reading the value, such as DataItem or MachineTool being Nothing, yields
    ''' Nothing, so ToXML simply omits that attribute; the attribute name is the enum member name.
    ''' </summary>
    Private Function MakeAttribute(ByVal attrId As EAttributeId) As XAttribute
        Try
            Dim value As Object = Nothing
            Select Case attrId
                Case EAttributeId.DataItemId
                    value = DataItem.Id
                Case EAttributeId.DataItemName
                    value = DataItem.DataItemName
                Case EAttributeId.MachineId
                    value = Me.MachineTool.Id
                Case EAttributeId.MachineName
                    value = Me.MachineTool.Name
                Case Else
                    Return Nothing
            End Select

            Return New XAttribute(attrId.ToString, value)

        Catch ex As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Attribute names must equal an enum member name exactly. An unknown name, an unparsable id or
    ''' an id not found in GlobalData.MyData returns False, and FromXML then rejects the whole
    ''' element.
    ''' </summary>
    Private Function EvaluateAttribute(ByVal a As XAttribute) As Boolean
        Try
            For Each attrId As EAttributeId In [Enum].GetValues(GetType(EAttributeId))
                If attrId.ToString.Equals(a.Name.ToString) Then

                    Dim i As Integer = 0

                    Select Case attrId

                        Case EAttributeId.DataItemId
                            If Integer.TryParse(a.Value, i) Then
                                Dim di As MachineEvent.DataItem = GlobalData.MyData.DataItems.ItemById(i)
                                If (di Is Nothing) Then
                                    Return False
                                Else
                                    Me.DataItem = di
                                    Return True
                                End If
                            End If

                        ' The stored name is not compared; it is accepted only when DataItemId has
                        ' already resolved DataItem, so it must come after that attribute.
                        Case EAttributeId.DataItemName
                            Return Me.DataItem IsNot Nothing

                        Case EAttributeId.MachineId
                            If Integer.TryParse(a.Value, i) Then
                                Dim mt As MachineTool = GlobalData.MyData.MachineTools.ItemById(i)
                                If (mt Is Nothing) Then
                                    Return False
                                Else
                                    Me.MachineTool = mt
                                    Return True
                                End If
                            End If
                        Case EAttributeId.MachineName
                            Return Me.MachineTool IsNot Nothing
                    End Select
                    Return False
                End If
            Next

        Catch ex As Exception
            Return False
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Returns Nothing for an empty snapshot, so the dictionary leaves it out of the file.
    ''' </summary>
    Public Function ToXML() As XElement
        If _items.Count() = 0 Then
            Return Nothing
        End If

        Debug.Print("ToXML: " & Me.GetType.Name & ", Items = " & _items.Count())

        Dim Xroot As XElement = New XElement(BaseElementName)

        ' Attributes follow enum order MachineId, MachineName, DataItemId, DataItemName, which
        ' puts each id before its name as EvaluateAttribute requires.
        For Each attrId As EAttributeId In [Enum].GetValues(GetType(EAttributeId))
            Dim a As XAttribute = MakeAttribute(attrId)
            If a IsNot Nothing Then
                Xroot.Add(a)
            End If
        Next

        For Each hi As HistoryItem In _items
            If hi IsNot Nothing Then
                Dim ee As XElement = hi.ToXML
                If ee IsNot Nothing Then
                    Xroot.Add(ee)
                End If
            End If
        Next
        Return Xroot

    End Function

    Private Function EvaluateChildElement(ByVal e As XElement) As Boolean
        Dim v As HistoryItem = HistoryItem.FromXML(e)
        If v IsNot Nothing Then
            _items.Add(v)
            Return True
        Else
            Return False
        End If
    End Function

    Private Const BaseElementName As String = "HistoryData"

    ''' <summary>
    ''' The element name check ignores case, but attribute names are matched exactly; every
    ''' attribute and every child element must be accepted, or the whole result is Nothing.
    ''' </summary>
    Public Shared Function FromXML(ByVal e As XElement) As HistoryListViewData
        If Not e.Name.ToString.Equals(BaseElementName, StringComparison.CurrentCultureIgnoreCase) Then
            Return Nothing
        End If

        ' The private parameterless constructor leaves MachineTool and DataItem Nothing until the
        ' id attributes set them.
        Dim Result As New HistoryListViewData

        For Each a As XAttribute In e.Attributes
            If Not Result.EvaluateAttribute(a) Then
                Return Nothing
            End If
        Next

        For Each e1 As XElement In e.Elements
            If Not Result.EvaluateChildElement(e1) Then
                Return Nothing
            End If
        Next

        Return Result

    End Function


#End Region 'Serialization

End Class
