''' <summary>
''' Checks that MapperDataSet.ClearTables, run on a data set filled from a saved center, removes all
''' rows from the Centers, Mappers and Readings tables while each table keeps its column count.
''' </summary>
Public Class DataSetTests

    <Fact>
    Sub J10_ClearTablesEmptiesEveryTableAndKeepsItsColumns()
        Dim File As String = TempFile("center.xml")
        Dim Center As CenterData = NewCenter()
        Center.Mappings.Add(2, #3/2/2026#)
        Center.Mappings(2).Readings.Add(0, 0, 0, Values(1), 1, 40)
        Center.SaveXMLFileName(File)

        Dim DS As New MapperDataSet
        DS.ReadXml(File)
        DS.ClearTables()
        Assert.Equal({0, 0, 0}, {DS.Tables("Centers").Rows.Count, DS.Tables("Mappers").Rows.Count, DS.Tables("Readings").Rows.Count})
        Assert.Equal({10, 4, 83}, {DS.Tables("Centers").Columns.Count, DS.Tables("Mappers").Columns.Count, DS.Tables("Readings").Columns.Count})
    End Sub

End Class
