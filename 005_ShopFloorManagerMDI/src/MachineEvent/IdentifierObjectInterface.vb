Namespace MachineEvent
  ''' <summary>
  ''' An object that identifies what an event is for (an NC file or a user), as chosen by the
  ''' handler of its type.
  ''' </summary>
  Public Interface IdentifierObjectInterface
    ''' <summary>
    ''' Stored in the IdentifierObjectTypeId column of ME2DataItem. The plural names are the same
    ''' values, used where the handler (the whole set) is meant.
    ''' </summary>
    Enum TypeIdEnum
      None = 0
      NcFile = 1
      User = 2
      Text = 3
      NcFiles = NcFile
      Users = User
    End Enum

    Enum ModeIdEnum
      Id = 0
    End Enum

    ReadOnly Property Handler As IdentifierHandlerInterface
    ReadOnly Property Self As IdentifierObjectInterface
    ReadOnly Property TypeId As TypeIdEnum
    Function ToString(modeId As ModeIdEnum) As String
  End Interface

  ''' <summary>
  ''' The set of identifier objects of one type, with the caption and tooltip of its Select button
  ''' and the chooser that returns one of them.
  ''' </summary>
  Public Interface IdentifierHandlerInterface
    ReadOnly Property SelectButtonCaption As String
    ReadOnly Property SelectButtonTooltip As String
    Function SqlQueryText() As String
    Function SelectIdentifierObject(owner As System.Windows.Window, defaultObject As IdentifierObjectInterface, oMachine As MachineTool) As IdentifierObjectInterface
  End Interface
End Namespace
