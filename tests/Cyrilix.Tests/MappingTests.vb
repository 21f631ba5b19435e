''' <summary>
''' Checks how the Mappings collection of a center finds, edits and removes mappings. An integer in
''' parentheses looks a mapping up by lane number, Item looks it up by list position, and Remove and
''' TestRemove take a position. Each test saves and reopens the center to see that the changes reach
''' the file.
''' </summary>
Public Class MappingTests

    <Fact>
    Sub J5_MappingsAreFoundEditedSavedAndReopened()
        Dim File As String = TempFile("center.xml")
        Dim Center As CenterData = NewCenter()
        Center.Mappings.Add(3, #3/1/2026#)
        Center.Mappings.Add(7, #3/7/2026#)
        Center.Mappings.Add(9, #3/9/2026#)
        Assert.Equal(3, Center.Mappings.Count)
        ' No mapping exists for lane 8 yet, so the lane lookup gives Nothing instead of throwing.
        Assert.Null(Center.Mappings(8))
        ' Item(2) is the third mapping added, lane 9, so list order follows the order of the Add
        ' calls.
        Assert.Equal(9, Center.Mappings.Item(2).Lane)
        Dim Map As MapperData = Center.Mappings(7)
        Map.Lane = 8
        Map.MapDate = #4/8/2026#
        Map.Notes = "oiled twice"
        ' Once Lane is set to 8, the lane lookup finds this same object, so the lookup reads the
        ' current Lane value.
        Assert.Same(Map, Center.Mappings(8))
        Center.SaveXMLFileName(File)

        Dim Opened As New CenterData(File)
        Assert.Null(Opened.Mappings(7))
        Assert.Equal(#4/8/2026#, Opened.Mappings(8).MapDate)
        Assert.Equal("oiled twice", Opened.Mappings(8).Notes)
        ' A mapping whose Notes were never set reopens with an empty string.
        Assert.Equal("", Opened.Mappings(3).Notes)
    End Sub

    <Fact>
    Sub J9_RemovedMappingIsGoneAndLaterMappingsKeepTheirData()
        Dim File As String = TempFile("center.xml")
        Dim Center As CenterData = NewCenter()
        For Each Lane As Integer In {3, 7, 9}
            Center.Mappings.Add(Lane, #3/1/2026#)
            Center.Mappings(Lane).Notes = "lane " & Lane
            Center.Mappings(Lane).Readings.Add(0, 0, 0, Values(Lane), 1, 40)
            Center.Mappings(Lane).Readings.Add(2, 0, 1, Values(Lane), 1, 40)
        Next
        ' Lane 9 then holds steps 0, 1 and 3, so step 3 is not at its list position.
        Center.Mappings(9).Readings.Add(6, 0, 3, Values(90), 1, 40)
        Center.SaveXMLFileName(File)

        Dim Opened As New CenterData(File)
        ' Position 0 holds lane 3, the first mapping added.
        Opened.Mappings.Remove(0)
        Opened.Mappings(7).Readings.Add(4, 0, 2, Values(70), 1, 40)
        Opened.Mappings(9).Readings.EditLength(41, 1)
        Opened.SaveXMLFileName(File)
        For Each Shown As CenterData In {Opened, New CenterData(File)}
            Assert.Equal(2, Shown.Mappings.Count)
            Assert.Null(Shown.Mappings(3))
            Assert.Equal({7, 9}, {Shown.Mappings.Item(0).Lane, Shown.Mappings.Item(1).Lane})
            Assert.Equal({"lane 7", "lane 9"}, {Shown.Mappings(7).Notes, Shown.Mappings(9).Notes})
            Assert.Equal({3, 3}, {Shown.Mappings(7).Readings.Count, Shown.Mappings(9).Readings.Count})
            ' Step 2 of lane 7 starts at 70. Step 1 of lane 9 starts at 9 from Values(9) and has
            ' length 41 after EditLength(41, 1). Step 3 of lane 9 starts at 90.
            Assert.Equal({70.0, 9.0, 41.0, 90.0}, {Shown.Mappings(7).Readings(2)(0), Shown.Mappings(9).Readings(1)(0), Shown.Mappings(9).Readings(1).Length, Shown.Mappings(9).Readings(3)(0)})
        Next

        Dim Reopened As New CenterData(File)
        ' After the first removal lane 7 sits at position 0, so only lane 9 is left once this is
        ' saved.
        Reopened.Mappings.TestRemove(0)
        Reopened.SaveXMLFileName(File)
        Dim Last As New CenterData(File)
        Assert.Equal(1, Last.Mappings.Count)
        Assert.Equal("lane 9", Last.Mappings(9).Notes)
        Assert.Equal(3, Last.Mappings(9).Readings.Count)
    End Sub

End Class
