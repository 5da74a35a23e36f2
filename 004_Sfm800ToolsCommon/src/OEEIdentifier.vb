''' <summary>
''' Turns one MEvDataRecord into a read-only identifier snapshot. Create reads the record's status,
''' value and name. Through the private Get* helpers it maps the record's object type onto the local
''' IdentifierTypeId and picks the object id, text and version that fit that type. Every setter is
''' private, so instances change only through the constructors. A Nothing record yields an instance
''' whose fields keep their declared defaults, and ToNcFile hands the instance to
''' OEEIdentifierNcFile for the NC-file view of the same values.
''' </summary>
Public Class OEEIdentifier

#Region "Constructors"
    ''' <summary>
    ''' Used by CreateEmpty; every field keeps its initializer, so HasIdentifier is False, TypeId is
    ''' None, strings are empty and numbers are 0.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Protected, so populated instances come from Create or a subclass; arguments are stored as
    ''' given, without checks.
    ''' </summary>
    Protected Sub New( _
        ByVal hasIdentifier As Boolean, _
        ByVal rawText As String, _
        ByVal typeId As IdentifierTypeId, _
        ByVal description As String, _
        ByVal objectId As Integer, _
        ByVal text As String, _
        ByVal version As Integer _
        )
        Me.HasIdentifier = hasIdentifier
        Me.RawText = rawText
        Me.TypeId = typeId
        Me.ObjectId = objectId
        Me.Description = description
        Me.Text = text
        Me.Version = version
    End Sub

    ''' <summary>
    ''' None means the record's object type was not recognised, whereas a record whose object type
    ''' is None maps to Text (see GetTypeId).
    ''' </summary>
    Public Enum IdentifierTypeId
        None
        Text
        NcFile
        CCIUser
    End Enum

#End Region

#Region "Has Identifier"
    Private _hasIdentifier As Boolean = False
    Public Property HasIdentifier() As Boolean
        Get
            Return _hasIdentifier
        End Get
        Private Set(ByVal value As Boolean)
            _hasIdentifier = value
        End Set
    End Property
#End Region

#Region "Identifier Raw Text"
    Private _rawText As String = ""
    Public Property RawText() As String
        Get
            Return _rawText
        End Get
        Private Set(ByVal value As String)
            _rawText = value
        End Set
    End Property
#End Region

#Region "IdentifierType"
    Private _typeId As IdentifierTypeId = IdentifierTypeId.None
    Public Property TypeId() As IdentifierTypeId
        Get
            Return _typeId
        End Get
        Private Set(ByVal value As IdentifierTypeId)
            _typeId = value
        End Set
    End Property

    ''' <summary>
    ''' The enum member name, for example "NcFile" or "CCIUser".
    ''' </summary>
    Public ReadOnly Property TypeName() As String
        Get
            Return Me.TypeId.ToString()
        End Get
    End Property
#End Region

#Region "Description"
    Private _description As String = ""
    Public Property Description() As String
        Get
            Return _description
        End Get
        Private Set(ByVal value As String)
            _description = value
        End Set
    End Property
#End Region

#Region "ObjectId"
    Private _objectId As Integer = 0
    Public Property ObjectId() As Integer
        Get
            Return _objectId
        End Get
        Private Set(ByVal value As Integer)
            _objectId = value
        End Set
    End Property
#End Region

#Region "Text"
    Private _text As String = ""
    Public Property Text() As String
        Get
            Return _text
        End Get
        Private Set(ByVal value As String)
            _text = value
        End Set
    End Property
#End Region

#Region "Version"
    ''' <summary>
    ''' True only for a valid NcFile identifier, the only case where GetObjectVersion can have
    ''' parsed a version.
    ''' </summary>
    Public ReadOnly Property HasVersion() As Boolean
        Get
            If Me.HasIdentifier _
                AndAlso Me.TypeId = IdentifierTypeId.NcFile Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Private _version As Integer = 0
    Public Property Version() As Integer
        Get
            Return _version
        End Get
        Private Set(ByVal value As Integer)
            _version = value
        End Set
    End Property
#End Region

    Private Shared Function CreateEmpty() As OEEIdentifier
        Return New OEEIdentifier()
    End Function
    ''' <summary>
    ''' HasIdentifier is True only for a Valid status, but the other fields are filled whatever the
    ''' status, so test HasIdentifier before relying on them.
    ''' </summary>
    Public Shared Function Create(ByVal dr As MEvDataRecord) As OEEIdentifier
        If dr Is Nothing Then
            Return CreateEmpty()
        End If
        Return New OEEIdentifier( _
            dr.IdentifierStatusId = MEvConstants.EMEvIdentifierStatusId.Valid, _
            dr.IdentifierValue, _
            OEEIdentifier.GetTypeId(dr), _
            dr.IdentifierName, _
            OEEIdentifier.GetObjectId(dr), _
            OEEIdentifier.GetIdentifierText(dr), _
            OEEIdentifier.GetObjectVersion(dr))
    End Function

    ''' <summary>
    ''' DncFile maps to NcFile, UserCCI to CCIUser, and an object type of None to Text; any other
    ''' value falls through to None.
    ''' </summary>
    Private Shared Function GetTypeId( _
        ByVal dr As MEvDataRecord) As IdentifierTypeId
        Select Case dr.IdentifierObjectTypeId
            Case MEvConstants.EMEvIdentifierObjectTypeId.DncFile
                Return IdentifierTypeId.NcFile
            Case MEvConstants.EMEvIdentifierObjectTypeId.UserCCI
                Return IdentifierTypeId.CCIUser
            Case MEvConstants.EMEvIdentifierObjectTypeId.None
                Return IdentifierTypeId.Text
        End Select
        Return IdentifierTypeId.None
    End Function

    ''' <summary>
    ''' Parses only for DncFile and UserCCI records: "42" gives 42, while a non-numeric or empty
    ''' value, or any other object type, gives 0.
    ''' </summary>
    Private Shared Function GetObjectId( _
        ByVal dr As MEvDataRecord) As Integer
        Dim id As Integer = 0
        Select Case dr.IdentifierObjectTypeId
            Case MEvConstants.EMEvIdentifierObjectTypeId.DncFile, _
                MEvConstants.EMEvIdentifierObjectTypeId.UserCCI
                If Integer.TryParse(dr.IdentifierObjectId, id) Then
                    Return id
                End If
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Object-backed types show the object's name; every other type, including unrecognised ones,
    ''' shows the raw identifier value.
    ''' </summary>
    Private Shared Function GetIdentifierText( _
        ByVal dr As MEvDataRecord) As String
        Select Case dr.IdentifierObjectTypeId
            Case MEvConstants.EMEvIdentifierObjectTypeId.DncFile, _
                MEvConstants.EMEvIdentifierObjectTypeId.UserCCI
                Return dr.IdentifierObjectName
            Case Else
                Return dr.IdentifierValue
        End Select
    End Function

    ''' <summary>
    ''' Only DncFile records carry a version: "3" gives 3, and an unparsable value or any other type
    ''' gives 0.
    ''' </summary>
    Private Shared Function GetObjectVersion( _
        ByVal dr As MEvDataRecord) As Integer
        Dim version As Integer = 0
        Select Case dr.IdentifierObjectTypeId
            Case MEvConstants.EMEvIdentifierObjectTypeId.DncFile
                If Integer.TryParse(dr.IdentifierObjectVersion, version) Then
                    Return version
                End If
        End Select
        Return 0
    End Function

#Region "ToRelated"
    ''' <summary>
    ''' The wrapper reads this instance's properties when asked rather than storing its own values.
    ''' </summary>
    Public Function ToNcFile() As OEEIdentifierNcFile
        Return OEEIdentifierNcFile.Create(Me)
    End Function
#End Region

End Class
