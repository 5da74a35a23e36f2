''' <summary>
''' Wraps an OEEIdentifier to expose it as an NC file reference. IsNcFile checks that the base
''' exists, is valid and has type NcFile. Id, Name and Version return the base's ObjectId, Text and
''' Version only when that check passes, and otherwise 0, an empty string and 0. Create accepts
''' Nothing and then produces a wrapper whose HasReference is False.
''' </summary>
Public Class OEEIdentifierNcFile

#Region "Constructors"
    Private Sub New()
        Me.IdBase = Nothing
    End Sub

    Protected Sub New( _
        ByVal idBase As OEEIdentifier _
        )
        Me.IdBase = idBase
    End Sub
#End Region

#Region "IdBase"
    Private _idBase As OEEIdentifier = Nothing
    Public Property IdBase() As OEEIdentifier
        Get
            Return _idBase
        End Get
        Private Set(ByVal value As OEEIdentifier)
            _idBase = value
        End Set
    End Property
#End Region

#Region "Has Reference"
    ''' <summary>
    ''' Public form of IsNcFile, so callers can tell a real file reference from the fallback values.
    ''' </summary>
    Public ReadOnly Property HasReference() As Boolean
        Get
            If Me.IsNcFile Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
#End Region

#Region "IsNcFile"
    Private ReadOnly Property IsNcFile() As Boolean
        Get
            If Me.IdBase IsNot Nothing _
                AndAlso Me.IdBase.HasIdentifier _
                AndAlso Me.IdBase.TypeId = OEEIdentifier.IdentifierTypeId.NcFile Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
#End Region

#Region "NcFile Id"
    Public ReadOnly Property Id() As Integer
        Get
            If Me.IsNcFile Then
                Return Me.IdBase.ObjectId
            Else
                Return 0
            End If
        End Get
    End Property
#End Region

#Region "NcFile Name"
    Public ReadOnly Property Name() As String
        Get
            If Me.IsNcFile Then
                Return Me.IdBase.Text
            Else
                Return ""
            End If
        End Get
    End Property
#End Region

#Region "NcFile Version"
    Public ReadOnly Property Version() As Integer
        Get
            If Me.IsNcFile Then
                Return Me.IdBase.Version
            Else
                Return 0
            End If
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Accepts any identifier, including text or user ones; the type check happens only when the
    ''' properties are read.
    ''' </summary>
    Public Shared Function Create( _
        ByVal idBase As OEEIdentifier _
        ) As OEEIdentifierNcFile
        Return New OEEIdentifierNcFile(idBase)
    End Function

End Class
