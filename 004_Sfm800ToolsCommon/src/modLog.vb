''' <summary>
''' Writes a short error report for a command file to the first location that accepts it, trying
''' four in turn: a log beside the command file, then ErrorLog.txt in the application folder, the
''' all-users application data folder and the current user's application data folder. A later
''' location is tried only when the one before it failed, and every exception is swallowed. Each
''' stage hands its open writer to a private helper that writes the report, then closes the writer
''' itself.
''' </summary>
Friend Module modLog

    ' Call this to try to log a command file error to a disk log file.
    ' No other error handling is performed.
    Public Sub TryToLogCommandFileError(ByVal strName As String, ByVal strMessage As String)

        ' Stays empty for a null or empty name, which sends the call straight to the
        ' application-folder fallback.
        Dim strDirectoryPath As String = ""

        If Not String.IsNullOrEmpty(strName) Then
            strDirectoryPath = My.Computer.FileSystem.GetParentPath(strName)
        End If

        Dim sw As System.IO.StreamWriter = Nothing
        Dim blnTryNextLogLocation As Boolean = False

        ' first try to log command file error to the same folder as the command file.
        If strDirectoryPath.Length > 0 And My.Computer.FileSystem.DirectoryExists(strDirectoryPath) Then
            Try
                ' The log's name is the command file's full name plus .log.txt, and CreateText
                ' replaces any earlier log there rather than appending.
                Dim strCommandFileLog As String = strName & ".log.txt"
                sw = System.IO.File.CreateText(strCommandFileLog)
                If sw Is Nothing Then
                    blnTryNextLogLocation = True
                Else
                    TryToLogCommandFileErrorOutput(sw, strName, strMessage)
                End If
            Catch ex As Exception
                blnTryNextLogLocation = True
            Finally
                ' Closing in Finally releases the file even when writing throws, since the helper
                ' only flushes.
                If Not sw Is Nothing Then sw.Close()
            End Try
        Else
            blnTryNextLogLocation = True
        End If

        ' Try to log the error to the application folder (if the application folder can be written to).
        If blnTryNextLogLocation Then
            ' The flag is cleared before each stage and set again only on failure, so a success
            ' ends the chain.
            blnTryNextLogLocation = False
            sw = Nothing
            Try
                ' Like the other stages, this overwrites any ErrorLog.txt already there, so each
                ' location keeps only the latest report.
                Dim strCommandFileLog As String = _
                        My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "ErrorLog.txt")
                sw = System.IO.File.CreateText(strCommandFileLog)
                If sw Is Nothing Then
                    blnTryNextLogLocation = True
                Else
                    TryToLogCommandFileErrorOutput(sw, strName, strMessage)
                End If
            Catch ex As Exception
                blnTryNextLogLocation = True
            Finally
                If Not sw Is Nothing Then sw.Close()
            End Try
        End If

        ' Try to log the error to the all users application data folder.
        If blnTryNextLogLocation Then
            blnTryNextLogLocation = False
            sw = Nothing
            Try
                Dim strCommandFileLog As String = _
                        My.Computer.FileSystem.CombinePath( _
                                                        My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData, _
                                                        "ErrorLog.txt")
                sw = System.IO.File.CreateText(strCommandFileLog)
                If sw Is Nothing Then
                    blnTryNextLogLocation = True
                Else
                    TryToLogCommandFileErrorOutput(sw, strName, strMessage)
                End If
            Catch ex As Exception
                blnTryNextLogLocation = True
            Finally
                If Not sw Is Nothing Then sw.Close()
            End Try
        End If

        ' Try to log the error to the current user's application data folder.
        If blnTryNextLogLocation Then
            blnTryNextLogLocation = False
            sw = Nothing
            Try
                Dim strCommandFileLog As String = _
                        My.Computer.FileSystem.CombinePath( _
                                        My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, _
                                        "ErrorLog.txt")
                sw = System.IO.File.CreateText(strCommandFileLog)
                If sw Is Nothing Then
                    blnTryNextLogLocation = True
                Else
                    TryToLogCommandFileErrorOutput(sw, strName, strMessage)
                End If
            Catch ex As Exception
                ' Give up.
                blnTryNextLogLocation = True
            Finally
                If Not sw Is Nothing Then sw.Close()
            End Try
        End If

    End Sub

    ' Use this to log a command file error.
    Private Sub TryToLogCommandFileErrorOutput(ByVal sw As System.IO.StreamWriter, ByVal strName As String, ByVal strMessage As String)
        sw.WriteLine("Application: " & GetAppNameAndVersion())
        sw.WriteLine("Date and time: " & CStr(Now))
        ' The command file line is left out when no name was given.
        If Not strName Is Nothing AndAlso strName.Length > 0 Then sw.WriteLine("Command File: " & strName)
        sw.WriteLine(strMessage)
        sw.Flush()
    End Sub

    Private Function GetAppNameAndVersion() As String
        Dim strResult As String

        With My.Application.Info
            ' Produces the product name, then " V." and the full version string from the assembly
            ' info.
            strResult = .ProductName & " V." & .Version.ToString
        End With

        Return strResult
    End Function


End Module
