' Stand-in for the outside COM rules adapter (CciSfm800DDbAdapter), which can't be had here:
' the user profile store. Named entries in named sections, kept as text in one XML file per user
' that is rewritten on every change and read back on the next run:
'   <UserProfile><Section Name="MDI:Base"><Entry Name="SelectedMachineId">7</Entry></Section></UserProfile>
' Numbers are written in the invariant culture, so an entry saved as Long reads back as a Double.

Public Class CUserProfileAdapter
    ''' <summary>
    ''' Joins a section and its subsections ("MDI:Machine:7" lies under "MDI:Machine"), as the
    ''' client builds its section names.
    ''' </summary>
    Private Const SubSectionDelimiter As String = ":"

    Private ReadOnly _fileName As String
    Private ReadOnly _document As XDocument

    Friend Sub New(ByVal fileName As String)
        _fileName = fileName
        If File.Exists(fileName) Then
            _document = XDocument.Load(fileName)
        Else
            _document = New XDocument(New XElement("UserProfile"))
        End If
    End Sub

    Public Function GetStorageLocationDescription() As String
        Return _fileName
    End Function

    Public Sub ClearSection(ByVal Section As String)
        Dim sectionElement As XElement = FindSection(Section)
        If sectionElement IsNot Nothing Then
            sectionElement.RemoveNodes()
            Save()
        End If
    End Sub

    Public Sub DeleteEntry(ByVal Section As String, ByVal Entry As String)
        Dim entryElement As XElement = FindEntry(Section, Entry)
        If entryElement IsNot Nothing Then
            entryElement.Remove()
            Save()
        End If
    End Sub

    ''' <summary>
    ''' Removes the section together with its subsections.
    ''' </summary>
    Public Sub DeleteSection(ByVal Section As String)
        Dim sections As List(Of XElement) = _document.Root.Elements("Section").Where(
            Function(s) s.@Name = Section OrElse s.@Name.StartsWith(Section & SubSectionDelimiter)).ToList()
        If sections.Count > 0 Then
            sections.ForEach(Sub(s) s.Remove())
            Save()
        End If
    End Sub

    Public Sub DeleteSubSection(ByVal Section As String, ByVal SubSection As String)
        DeleteSection(Section & SubSectionDelimiter & SubSection)
    End Sub

    Public Function GetEntryBoolean(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As Boolean) As Boolean
        Dim value As Boolean
        If Boolean.TryParse(GetEntryString(Section, Entry, Nothing), value) Then
            Return value
        End If
        Return DefaultValue
    End Function

    Public Function GetEntryCurrency(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As Decimal) As Decimal
        Dim value As Decimal
        If Decimal.TryParse(GetEntryString(Section, Entry, Nothing), NumberStyles.Number, CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Return DefaultValue
    End Function

    Public Function GetEntryDouble(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As Double) As Double
        Dim value As Double
        If Double.TryParse(GetEntryString(Section, Entry, Nothing), NumberStyles.Float, CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Return DefaultValue
    End Function

    Public Function GetEntryLong(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As Integer) As Integer
        Dim value As Integer
        If Integer.TryParse(GetEntryString(Section, Entry, Nothing), NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Return DefaultValue
    End Function

    ''' <summary>
    ''' Reads back a date saved with SaveEntryDate, as the time-stamp text it was stored in.
    ''' </summary>
    Public Function GetEntrySessionTimeStampString(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As String) As String
        Return GetEntryString(Section, Entry, DefaultValue)
    End Function

    Public Function GetEntryString(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As String) As String
        Dim entryElement As XElement = FindEntry(Section, Entry)
        If entryElement Is Nothing Then
            Return DefaultValue
        End If
        Return entryElement.Value
    End Function

    Public Sub SaveEntryBoolean(ByVal Section As String, ByVal Entry As String, ByVal Value As Boolean)
        SaveEntryString(Section, Entry, Value.ToString())
    End Sub

    Public Sub SaveEntryCurrency(ByVal Section As String, ByVal Entry As String, ByVal Value As Decimal)
        SaveEntryString(Section, Entry, Value.ToString(CultureInfo.InvariantCulture))
    End Sub

    Public Sub SaveEntryDate(ByVal Section As String, ByVal Entry As String, ByVal Value As Date)
        SaveEntryString(Section, Entry, Value.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture))
    End Sub

    Public Sub SaveEntryDouble(ByVal Section As String, ByVal Entry As String, ByVal Value As Double)
        SaveEntryString(Section, Entry, Value.ToString("R", CultureInfo.InvariantCulture))
    End Sub

    Public Sub SaveEntryLong(ByVal Section As String, ByVal Entry As String, ByVal Value As Integer)
        SaveEntryString(Section, Entry, Value.ToString(CultureInfo.InvariantCulture))
    End Sub

    Public Sub SaveEntryString(ByVal Section As String, ByVal Entry As String, ByVal Value As String)
        Dim sectionElement As XElement = FindSection(Section)
        If sectionElement Is Nothing Then
            sectionElement = New XElement("Section", New XAttribute("Name", Section))
            _document.Root.Add(sectionElement)
        End If
        Dim entryElement As XElement = FindEntry(Section, Entry)
        If entryElement Is Nothing Then
            entryElement = New XElement("Entry", New XAttribute("Name", Entry))
            sectionElement.Add(entryElement)
        End If
        entryElement.Value = If(Value, "")
        Save()
    End Sub

    Private Function FindSection(ByVal Section As String) As XElement
        Return _document.Root.Elements("Section").FirstOrDefault(Function(s) s.@Name = Section)
    End Function

    Private Function FindEntry(ByVal Section As String, ByVal Entry As String) As XElement
        Dim sectionElement As XElement = FindSection(Section)
        If sectionElement Is Nothing Then
            Return Nothing
        End If
        Return sectionElement.Elements("Entry").FirstOrDefault(Function(e) e.@Name = Entry)
    End Function

    Private Sub Save()
        Directory.CreateDirectory(Path.GetDirectoryName(_fileName))
        _document.Save(_fileName)
    End Sub
End Class
