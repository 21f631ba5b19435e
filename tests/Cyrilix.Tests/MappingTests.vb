Public Class MappingTests

    <Fact>
    Sub J5_MappingsAreFoundEditedSavedAndReopened()
        Dim File As String = TempFile("center.xml")
        Dim Center As CenterData = NewCenter()
        Center.Mappings.Add(3, #3/1/2026#)
        Center.Mappings.Add(7, #3/7/2026#)
        Center.Mappings.Add(9, #3/9/2026#)
        Assert.Equal(3, Center.Mappings.Count)
        Assert.Null(Center.Mappings(8))
        Assert.Equal(9, Center.Mappings.Item(2).Lane)
        Dim Map As MapperData = Center.Mappings(7)
        Map.Lane = 8
        Map.MapDate = #4/8/2026#
        Map.Notes = "oiled twice"
        Assert.Same(Map, Center.Mappings(8))
        Center.SaveXMLFileName(File)

        Dim Opened As New CenterData(File)
        Assert.Null(Opened.Mappings(7))
        Assert.Equal(#4/8/2026#, Opened.Mappings(8).MapDate)
        Assert.Equal("oiled twice", Opened.Mappings(8).Notes)
        Assert.Equal("", Opened.Mappings(3).Notes)
    End Sub

End Class
