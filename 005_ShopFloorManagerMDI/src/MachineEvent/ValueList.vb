Namespace MachineEvent
  ''' <summary>
  ''' A session or state list (004's MEvValueList): one row of its list table, whose values are
  ''' looked up by record id.
  ''' </summary>
  Public MustInherit Class ValueList

    ''' <summary>
    ''' Each argument is stored once here, and every property below is read-only, so a list keeps
    ''' the record id, name, number and flags it was built with.
    ''' </summary>
    Protected Sub New(recordId As Integer, name As String, number As Integer, isModifiable As Boolean, isRemovable As Boolean)
      _recordId = recordId
      _name = name
      _number = number
      _isModifiable = isModifiable
      _isRemovable = isRemovable
    End Sub

    ''' <summary>
    ''' Each subclass decides how the record id is matched and what an id the list does not hold
    ''' gives; the return type is ValueBase, so session and state lists share one lookup.
    ''' </summary>
    Public MustOverride Function ItemById(itemId As Integer) As ValueBase

    Private _recordId As Integer
    Public ReadOnly Property RecordId As Integer
      Get
        Return _recordId
      End Get
    End Property

    Private _name As String
    Public ReadOnly Property Name As String
      Get
        Return _name
      End Get
    End Property

    Private _number As Integer
    Public ReadOnly Property Number As Integer
      Get
        Return _number
      End Get
    End Property

    ''' <summary>
    ''' IsModifiable and IsRemovable are only stored here; this class enforces neither of them.
    ''' </summary>
    Private _isModifiable As Boolean
    Public ReadOnly Property IsModifiable As Boolean
      Get
        Return _isModifiable
      End Get
    End Property

    Private _isRemovable As Boolean
    Public ReadOnly Property IsRemovable As Boolean
      Get
        Return _isRemovable
      End Get
    End Property
  End Class
End Namespace
