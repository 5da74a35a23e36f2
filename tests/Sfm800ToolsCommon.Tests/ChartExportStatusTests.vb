''' <summary>
''' Parses one Status XML element and checks each attribute's property: the row type and standard
''' row are read by enum name, MachineId as an integer, and ReferenceTime as an ISO local time.
''' </summary>
Public Class ChartExportStatusTests

    <Fact>
    Public Sub FromXmlElement_ReadsTheRowMachineItemAndTime()
        Dim e As XElement = XElement.Parse("<Status RowTypeId=""Standard"" StandardRowId=""Machine"" MachineId=""12"" DataItemKey=""ME2DI:4"" ReferenceTime=""2024-01-08T06:30:00"" />")
        Dim s As ChartExportStatus = ChartExportStatus.FromXmlElement(e)
        Assert.Equal(ChartExportStatus.ERowTypeId.Standard, s.RowTypeId)
        Assert.Equal(ChartExportStatus.EStandardRowId.Machine, s.StandardRowId)
        Assert.Equal(12, s.MachineId)
        Assert.Equal("ME2DI:4", s.DataItemKey)
        Assert.Equal(New DateTime(2024, 1, 8, 6, 30, 0), s.ReferenceTime)
    End Sub

End Class
