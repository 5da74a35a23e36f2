' Loads every active user from the user table into a list and indexes the same SfUser objects by
' id and by name. Create builds an instance and fills it at once, and Refresh can be called again
' to reload. The overloaded Clear empties the list and both dictionaries together so the three
' views stay in step. FetchData turns each DataRow into an SfUser by matching column names to
' ColumnEnum.
Imports Sfm800ToolsCommon.MEvDataRecords
Imports MEvDataRecords.DBCommon

Public Class SfUsers
    Inherits List(Of SfUser)

#Region "Classes"
    Public Class UsersById
        Inherits Dictionary(Of Integer, SfUser)

    End Class

    Public Class UsersByName
        Inherits Dictionary(Of String, SfUser)

    End Class
#End Region

#Region "State Data"

    Private Const TableName As String = "UsersCCI"

    ''' <summary>
    ''' Matched against column names ignoring case in FetchData, so a column named RequestDncSession
    ''' still maps to RequestDNCSession.
    ''' </summary>
    Private Enum ColumnEnum
        Id
        UserName
        CodedPassword
        NewStylePassword
        RequestDNCSession
        RequestPacketSession
        Status
        ShareLayout
        EntityId
    End Enum

#End Region

#Region "Initialization"

    Private Sub New()

    End Sub

    Public Shared Function Create() As SfUsers
        Dim sfUsers As New SfUsers
        sfUsers.Refresh()
        Return sfUsers

    End Function

#End Region

#Region "Public Interface"

    Public Sub Refresh()
        Me.Clear()

        '## If the connection parameters are incomplete, follow the old MAIN.BAS behavior
        ' and assume nothing works
        Using dbConnection As New OleDb.OleDbConnection(Sfm800DbStructure.Common.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Sfm800))
            Try
                ' Produces SELECT * FROM [UsersCCI] WHERE [Status] = 0 ORDER BY [UserName]; the
                ' "D" format writes Active as its number, so only active users load, sorted by
                ' name.
                Using dbAdapter As New OleDb.OleDbDataAdapter(String.Format("SELECT * FROM [{0}] WHERE [{1}] = {2} ORDER BY [{3}]",
                                                                            SfUsers.TableName, SfUsers.ColumnEnum.Status,
                                                                            SfUser.StatusEnum.Active.ToString("D"), SfUsers.ColumnEnum.UserName),
                                                              dbConnection)
                    Using dset As New DataSet
                        Try
                            dbAdapter.Fill(dset)
                            With dset.Tables(0)
                                For Each row As DataRow In .Rows
                                    Dim curr As SfUser = FetchData(row, .Columns)
                                    If curr IsNot Nothing Then
                                        Me.Add(curr)
                                        ' Dictionary.Add throws on a repeated id or name, such as
                                        ' two rows both named "ops". The catch below then clears
                                        ' everything, so a single duplicate leaves the whole
                                        ' collection empty.
                                        Me.ById.Add(curr.UserId, curr)
                                        Me.ByName.Add(curr.UserName, curr)
                                    End If
                                Next
                            End With

                        Catch ex As Exception
                            ' Calls the overloaded Clear, so the dictionaries empty along with the
                            ' list.
                            Clear()
                        End Try
                    End Using
                End Using

            Catch ex As Exception
                '### Most likely invalid connection parametes
                Clear()
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Any conversion error, such as a null in a numeric or boolean column, is swallowed and
    ''' returns Nothing, so Refresh skips that row; null text columns become empty strings through
    ''' ToString.
    ''' </summary>
    Private Function FetchData(ByVal dr As DataRow, ByVal cols As DataColumnCollection) As SfUser
        Dim userName As String = ""
        Dim userId As Integer = 0
        Dim entityId As Integer = 0
        Dim shareLayout As Boolean = False
        Dim newStylePassword As Boolean = False
        Dim requestDncSession As SfUser.AcquireSessionModeEnum = SfUser.AcquireSessionModeEnum.NotSet
        Dim requestPacketSession As SfUser.AcquireSessionModeEnum = SfUser.AcquireSessionModeEnum.NotSet
        Dim status As SfUser.StatusEnum = SfUser.StatusEnum.Disabled
        Dim codedPassword As String = ""

        '### Process the USERS file entries
        Try
            For Each col As DataColumn In cols
                For Each ePointer As ColumnEnum In [Enum].GetValues(GetType(ColumnEnum))
                    If ePointer.ToString.Equals(col.ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                        Dim curr As Object = dr.Item(col)

                        Select Case ePointer
                            Case ColumnEnum.CodedPassword
                                codedPassword = curr.ToString
                            Case ColumnEnum.EntityId
                                entityId = CInt(curr)
                            Case ColumnEnum.Id
                                userId = CInt(curr)
                            Case ColumnEnum.NewStylePassword
                                newStylePassword = CBool(curr)
                            Case ColumnEnum.RequestDNCSession
                                ' The integer is assigned straight to the enum, so a stored value
                                ' outside the defined members is kept as that number.
                                requestDncSession = CInt(curr)
                            Case ColumnEnum.RequestPacketSession
                                requestPacketSession = CInt(curr)
                            Case ColumnEnum.ShareLayout
                                shareLayout = CBool(curr)
                            Case ColumnEnum.Status
                                status = CInt(curr)
                            Case ColumnEnum.UserName
                                userName = curr.ToString
                        End Select
                    End If
                Next
            Next

            Return New SfUser(userId, userName, codedPassword, newStylePassword,
                              requestDncSession, requestPacketSession, status, shareLayout, entityId)

        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Keys are trimmed user names compared with the dictionary's default, case-sensitive comparer.
    ''' </summary>
    Public ReadOnly Property ByName As UsersByName
        Get
            Return _byName

        End Get
    End Property
    Private _byName As New UsersByName

    Public ReadOnly Property ById As UsersById
        Get
            Return _byId
        End Get
    End Property
    Private _byId As New UsersById

    Public Overloads Sub Clear()
        MyBase.Clear()
        Me.ById.Clear()
        Me.ByName.Clear()

    End Sub

#End Region

End Class
