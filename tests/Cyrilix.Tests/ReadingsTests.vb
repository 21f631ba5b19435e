''' <summary>
''' Checks the readings of one mapping. Add takes feet, inches, step, 77 values, cross and length,
''' and a LaneReadingsData built directly can also be added. Edit, EditLength, EditCross, RemoveStep
''' and Remove change or drop readings. An integer in parentheses on the collection looks a reading
''' up by step, and an integer on a reading picks one of its values by index from 0 to 76. Each test
''' checks the collection in memory and again after saving and reopening.
''' </summary>
Public Class ReadingsTests

    <Fact>
    Sub J6_ReadingsKeepTheirValuesInMemoryAndInTheFile()
        Dim File As String = TempFile("center.xml")
        Dim Center As CenterData = NewCenter()
        Center.Mappings.Add(5, #3/4/2026#)
        Dim Map As MapperData = Center.Mappings(5)
        Map.Readings.Add(2, 6, 0, Values(1), 1.5, 45)
        Map.Readings.Add(New LaneReadingsData(Map, 3, 9, 1, Values(200), 0.75, 44))
        ' Only steps 0 and 1 exist, so step 2 gives Nothing.
        Assert.Null(Map.Readings(2))
        ' The values run from index 0 to 76, so both 77 and -1 throw.
        Assert.Throws(Of IndexOutOfRangeException)(Function() Map.Readings(0)(77))
        Assert.Throws(Of IndexOutOfRangeException)(Function() Map.Readings(0)(-1))
        Center.SaveXMLFileName(File)

        For Each Readings As LaneReadingsDataCollection In {Map.Readings, New CenterData(File).Mappings(5).Readings}
            Assert.Equal(2, Readings.Count)
            Dim R As LaneReadingsData = Readings(0)
            ' Values(1) fills 1 to 77, so R(0) is 1 and R(76) is 77.
            Assert.Equal({2.0, 6.0, 1.5, 45.0, 1.0, 77.0}, {R.Feet, R.Inches, R.Cross, R.Length, R(0), R(76)})
            R = Readings(1)
            Assert.Equal({3.0, 9.0, 0.75, 44.0, 200.0, 276.0}, {R.Feet, R.Inches, R.Cross, R.Length, R(0), R(76)})
        Next
    End Sub

    <Fact>
    Sub J7_EditedReadingsShowInTheReadingAndTheFile()
        Dim File As String = TempFile("center.xml")
        Dim Center As CenterData = NewCenter()
        Center.Mappings.Add(4, #3/6/2026#)
        Dim Readings As LaneReadingsDataCollection = Center.Mappings(4).Readings
        Readings.Add(2, 0, 0, Values(1), 1.75, 45)
        Readings.Add(4, 0, 1, Values(1), 1.75, 45)
        ' Edit sets the cross, length and values of step 0, and Values(300) puts 300 at index 0
        ' and 376 at index 76.
        Readings.Edit(1.25, 50, 0, Values(300))
        ' EditLength and EditCross take the new value first and the step second.
        Readings.EditLength(52, 1)
        Readings.EditCross(0.9, 1)
        Center.SaveXMLFileName(File)

        For Each Shown As LaneReadingsDataCollection In {Readings, New CenterData(File).Mappings(4).Readings}
            Assert.Equal({1.25, 50.0, 300.0, 376.0}, {Shown(0).Cross, Shown(0).Length, Shown(0)(0), Shown(0)(76)})
            Assert.Equal({0.9, 52.0}, {Shown(1).Cross, Shown(1).Length})
        Next
    End Sub

    <Fact>
    Sub J8_DeletedReadingsAreGoneFromTheSavedFile()
        Dim File As String = TempFile("center.xml")
        Dim Center As CenterData = NewCenter()
        For Lane As Integer = 1 To 4
            Center.Mappings.Add(Lane, #3/5/2026#)
        Next
        For NStep As Integer = 0 To 2
            Center.Mappings(1).Readings.Add(0, NStep, NStep, Values(NStep), 1, 40)
            Center.Mappings(2).Readings.Add(0, NStep, NStep, Values(NStep), 1, 40)
        Next
        ' Lanes 3 and 4 hold steps 2 and 4 only, so no step equals a list position.
        For Each NStep As Integer In {2, 4}
            Center.Mappings(3).Readings.Add(0, NStep, NStep, Values(NStep), 1, 40)
            Center.Mappings(4).Readings.Add(0, NStep, NStep, Values(NStep), 1, 40)
        Next
        Center.Mappings(1).Readings.RemoveStep(1)
        ' Remove with no argument leaves mapping 2 with no readings, as the reopened count of 0
        ' shows.
        Center.Mappings(2).Readings.Remove()
        Center.Mappings(3).Readings.RemoveStep(2)
        Center.Mappings(4).Readings.Remove()
        Center.SaveXMLFileName(File)

        Dim Opened As New CenterData(File)
        Dim Kept As MapperData = Opened.Mappings(1)
        Assert.Equal(2, Kept.Readings.Count)
        Assert.NotNull(Kept.Readings(0))
        Assert.Null(Kept.Readings(1))
        ' Inches were set equal to the step, so the reading found at step 2 has Inches 2.
        Assert.Equal(2.0, Kept.Readings(2).Inches)
        Assert.Equal(0, Opened.Mappings(2).Readings.Count)
        Assert.Null(Opened.Mappings(3).Readings(2))
        Assert.NotNull(Opened.Mappings(3).Readings(4))
        Assert.Equal(0, Opened.Mappings(4).Readings.Count)
    End Sub

End Class
