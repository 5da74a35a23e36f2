' Keeps all history snapshots of the current user in a list sorted by each snapshot's Key, and
' moves them to and from one XML file. Retrieve loads that file into a new dictionary and falls
' back to an empty one when the file is absent or its root is rejected. Save writes the current
' contents back. GetFileName builds the per-workstation, per-user path and creates any missing
' folders on the way.
Imports System.Xml.Linq
Imports System.Diagnostics

Public Class HistoryListViewDataDictionary
    Inherits SortedList(Of String, HistoryListViewData)

#Region "Static functions"
    ''' <summary>
    ''' Success is judged by the file existing afterwards; exceptions from doc.Save reach the
    ''' caller.
    ''' </summary>
    Public Function Save() As Boolean
        Debug.Print("Save: " & Me.GetType.Name)

        Dim fname As String = GetFileName()

        Dim doc As XDocument = ToXML()
        If doc IsNot Nothing Then
            doc.Save(fname)
            Return My.Computer.FileSystem.FileExists(fname)
        Else
            Return False
        End If

    End Function

    Private Function ToXML() As XDocument
        Debug.Print("ToXML: " & Me.GetType.Name & ", Value: " & Me.Values.Count)

        Dim Xroot As XElement = New XElement(RootName)
        ' Snapshots without items return Nothing from their ToXML and are left out, so an empty
        ' history is not written.
        For Each v As HistoryListViewData In Me.Values
            Dim ee As XElement = v.ToXML
            If ee IsNot Nothing Then
                Xroot.Add(ee)
            End If
        Next

        Dim doc As XDocument = New XDocument()
        doc.Add(Xroot)
        Return doc

    End Function

    Private Function FromXML(ByVal doc As XDocument) As Boolean
        Debug.Print("FromXML: " & Me.GetType.Name)

        If doc Is Nothing Then
            Return False
        End If

        Dim rootNode As XElement = doc.Root
        If rootNode Is Nothing Then
            Return False
        End If

        If Not rootNode.Name.ToString.Equals(RootName, StringComparison.CurrentCultureIgnoreCase) Then
            Return False
        End If


        ' Elements that HistoryListViewData.FromXML rejects are skipped rather than failing the
        ' load, but a second element with a key already present makes SortedList.Add throw
        ' ArgumentException.
        For Each e As XElement In rootNode.Elements
            Dim v As HistoryListViewData = HistoryListViewData.FromXML(e)
            If v IsNot Nothing Then
                Add(v.Key(), v)
            End If

        Next

        Return True

    End Function

    Public Shared Function Retrieve() As HistoryListViewDataDictionary
        Dim fname As String = GetFileName()

        If (fname.Length = 0) OrElse (Not My.Computer.FileSystem.FileExists(fname)) Then
            Return New HistoryListViewDataDictionary()
        Else
            Dim result As New HistoryListViewDataDictionary()


            ' A malformed file makes XDocument.Load throw, and that exception is not caught here.
            Dim doc As XDocument = XDocument.Load(fname)
            If doc IsNot Nothing Then

                If result.FromXML(doc) Then
                    Return result
                End If
            End If

            Return New HistoryListViewDataDictionary()
        End If

    End Function

    ''' <summary>
    ''' With WorkstationId 3 and UserId 7 the result is
    ''' &lt;DatabaseDataPath&gt;\Status\MdiData\History\WS.3\U.7.xml; every call creates any folders
    ''' still missing, Retrieve included.
    ''' </summary>
    Private Shared Function GetFileName() As String
        With My.Computer.FileSystem

            Dim parentFolder As String = GlobalData.MyRoot.Configuration.DatabaseDataPath

            If Not .DirectoryExists(parentFolder) Then
                .CreateDirectory(parentFolder)
            End If

            Dim folder1 As String = .CombinePath(parentFolder, "Status")
            If Not .DirectoryExists(folder1) Then
                .CreateDirectory(folder1)
            End If

            Dim folder2 As String = .CombinePath(folder1, "MdiData")
            If Not .DirectoryExists(folder2) Then
                .CreateDirectory(folder2)
            End If

            Dim folder3 As String = .CombinePath(folder2, "History")
            If Not .DirectoryExists(folder3) Then
                .CreateDirectory(folder3)
            End If

            Dim folder4 As String = .CombinePath(folder3, "WS." & GlobalData.MyRoot.Configuration.WorkstationId)
            If Not .DirectoryExists(folder4) Then
                .CreateDirectory(folder4)
            End If

            Return .CombinePath(folder4, "U." & GlobalData.MyRoot.Configuration.UserId & ".xml")

        End With

    End Function
#End Region 'Static functions

#Region "Private variables & Consts"
    ''' <summary>
    ''' When loading, the root element name is compared with this value ignoring case.
    ''' </summary>
    Private Const RootName As String = "Sfm80MdiHistory"

#End Region

End Class
