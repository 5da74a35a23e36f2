' The index and key statements of an archive step name the table the step archived into.
Public Class ArchiveIndexQueryTests

    ''' <summary>
    ''' Both cases check that the index lands on the target table: Jet keeps the live table name,
    ''' and SQL Server uses a suffixed archive name.
    ''' </summary>
    <Theory>
    <InlineData(Sfm800DbStructure.DbConfiguration.EProvider.Jet40, "MachEv2", "CREATE INDEX [Stamp] ON [MachEv2] ([DateTimeStamp])")>
    <InlineData(Sfm800DbStructure.DbConfiguration.EProvider.SqlServer, "MachEv2_20240201", "CREATE INDEX [Stamp] ON [MachEv2_20240201] ([DateTimeStamp])")>
    Public Sub IndexIsCreatedOnTheArchiveTable(providerId As Sfm800DbStructure.DbConfiguration.EProvider, targetTable As String, expected As String)
        ' The target table is passed as both archive-table arguments, and every other argument
        ' stays fixed.
        Dim acd = ChartParameters.ArchiveConnectionDetails.Create(providerId, #2/1/2024#, "s", "t", "MachEv2", "MachEv2",
                                                                  targetTable, targetTable, False, "", "t")
        ' The statement is written against MachEv2, and GetQueryText replaces that name with the
        ' target table from the details.
        Assert.Equal(expected, CreateIndexKeyQuery.Create("CREATE INDEX [Stamp] ON [MachEv2] ([DateTimeStamp])").GetQueryText(acd))
    End Sub

End Class
