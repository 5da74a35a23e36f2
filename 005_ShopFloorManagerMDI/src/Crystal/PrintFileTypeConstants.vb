Namespace Crystal
  ''' <summary>
  ''' Export file types of the Crystal report print engine (its PrintFileType numbers); stored as
  ''' the Automatic Import Report Type setting.
  ''' </summary>
  Public Enum PrintFileTypeConstants
    crptText = 2
  End Enum
End Namespace
