''' <summary>
''' Checks the center file round trip. Each test builds a center through NewCenter and saves it with
''' SaveXML, which gets ".xml" added, or with SaveXMLFileName, which takes the full name. It then
''' reopens the file through the CenterData file constructor or reads it straight into a
''' MapperDataSet. Two tests rewrite the saved XML through a MapperDataSet before reopening, one to
''' raise the mapper IDs and one to clear FileType, and then check how loading copes. The Centers,
''' Mappers and Readings tables hold the contact details, the lane mappings and their readings.
''' </summary>
Public Class CenterTests

    <Fact>
    Sub J1_CreateAndSaveWritesEveryTable()
        ' The name has no extension because SaveXML appends ".xml", as the ReadXml call below
        ' shows.
        Dim File As String = TempFile("center")
        Dim Center As CenterData = NewCenter()
        Center.Mappings.Add(3, #3/1/2026#)
        Center.Mappings(3).Readings.Add(2, 6, 0, Values(1), 1.5, 45)
        Assert.True(Center.SaveXML(File))
        Dim DS As New MapperDataSet
        DS.ReadXml(File & ".xml")
        Assert.Equal("Lucky Lanes", CStr(DS.Tables("Centers").Rows(0)("Name")))
        Assert.Equal(3, CInt(DS.Tables("Mappers").Rows(0)("Lane")))
        ' Length is the last Add argument, 45, and it comes back from the Readings table as a
        ' Double.
        Assert.Equal(45.0, CDbl(DS.Tables("Readings").Rows(0)("Length")))
        Assert.True(Center.SaveXMLFileName(File & "-copy.xml"))

        ' A path inside a folder that does not exist makes both save methods return False instead
        ' of throwing.
        Dim Missing As String = Path.Combine(Path.GetDirectoryName(File), "no-such-folder", "center")
        Assert.False(Center.SaveXML(Missing))
        Assert.False(Center.SaveXMLFileName(Missing & ".xml"))
    End Sub

    <Fact>
    Sub J2_OpenRestoresDetailsMappingsAndReadings()
        Dim File As String = TempFile("center.xml")
        Dim Center As CenterData = NewCenter()
        Center.Mappings.Add(3, #3/1/2026#)
        Center.Mappings.Add(7, #3/2/2026#)
        Center.Mappings(7).Readings.Add(2, 6, 0, Values(1), 1.5, 45)
        Center.Mappings(7).Readings.Add(4, 0, 1, Values(100), 2.5, 46)
        Center.SaveXMLFileName(File)

        ' Raise the saved ids far above the shared counter, so a new id must come from the file.
        Dim DS As New MapperDataSet
        DS.ReadXml(File)
        For Each DR As DataRow In DS.Tables("Mappers").Rows
            ' A saved ID of 1, for example, becomes 1000001.
            DR("ID") = DR("ID") + 1000000
        Next
        DS.WriteXml(File)

        Dim Opened As New CenterData(File)
        Assert.Equal({"Lucky Lanes", "555-0100", "desk@lucky.test", "1 Pin St", "Springfield", "IL", "62701", "USA", "24 lanes", "40"},
                     {Opened.CenterName, Opened.CenterPhone, Opened.CenterEmail, Opened.CenterAddress, Opened.CenterCity, Opened.CenterState, Opened.CenterZIP, Opened.CenterCountry, Opened.Notes, Opened.FileType})
        Assert.Equal(2, Opened.Mappings.Count)
        Assert.Equal(3, Opened.Mappings.Item(0).Lane)
        Dim Map As MapperData = Opened.Mappings.Item(1)
        Assert.Equal(7, Map.Lane)
        Assert.Equal(#3/2/2026#, Map.MapDate)
        Assert.Equal(2, Map.Readings.Count)
        Dim R As LaneReadingsData = Map.Readings(1)
        ' Readings(1) looks up step 1, the reading added with Values(100), so R(0) is 100 and
        ' R(76) is 100 + 76 = 176.
        Assert.Equal({4.0, 0.0, 2.5, 46.0, 100.0, 176.0}, {R.Feet, R.Inches, R.Cross, R.Length, R(0), R(76)})

        Opened.Mappings.Add(9, #3/3/2026#)
        ' This passes only if the ID given to lane 9 is above the largest raised ID, so the IDs
        ' read from the file count when a new one is chosen.
        Assert.True(Opened.Mappings(9).Id > Math.Max(Opened.Mappings(3).Id, Map.Id))
    End Sub

    <Fact>
    Sub J2_FileWithoutFileTypeLoadsNoMappingsAndCannotBeSaved()
        Dim File As String = TempFile("center.xml")
        Dim Center As CenterData = NewCenter()
        Center.Mappings.Add(3, #3/1/2026#)
        Center.SaveXMLFileName(File)
        Dim DS As New MapperDataSet
        DS.ReadXml(File)
        ' With FileType cleared, the loaded center holds no mappings and both save methods return
        ' False.
        DS.Tables("Centers").Rows(0)("FileType") = DBNull.Value
        DS.WriteXml(File)

        Dim Opened As New CenterData(File)
        Assert.Equal(0, Opened.Mappings.Count)
        Assert.False(Opened.SaveXML(TempFile("again")))
        Assert.False(Opened.SaveXMLFileName(TempFile("again.xml")))
    End Sub

    <Fact>
    Sub J3_GetBowlingNameReadsTheNameOrGivesEmpty()
        Dim File As String = TempFile("center.xml")
        NewCenter().SaveXMLFileName(File)
        Assert.Equal("Lucky Lanes", CenterData.GetBowlingName(File))
        ' A missing file and a file that is not XML both give an empty string rather than an
        ' exception.
        Assert.Equal("", CenterData.GetBowlingName(TempFile("missing.xml")))
        Dim Broken As String = TempFile("broken.xml")
        IO.File.WriteAllText(Broken, "not xml")
        Assert.Equal("", CenterData.GetBowlingName(Broken))
    End Sub

    <Fact>
    Sub J4_EditedContactDetailsAreSavedAndReopened()
        Dim File As String = TempFile("center.xml")
        NewCenter().SaveXMLFileName(File)
        Dim Center As New CenterData(File)
        Center.CenterName = "Strike Hall"
        Center.CenterPhone = "555-0199"
        Center.CenterEmail = "info@strike.test"
        Center.CenterAddress = "9 Lane Rd"
        Center.CenterCity = "Shelbyville"
        Center.CenterState = "IN"
        Center.CenterZIP = "46176"
        Center.CenterCountry = "US"
        Center.Notes = "32 lanes"
        ' FileType is saved like the other details, here as "41" in place of "40".
        Center.FileType = "41"
        Assert.True(Center.SaveXMLFileName(File))

        Dim Opened As New CenterData(File)
        Assert.Equal({"Strike Hall", "555-0199", "info@strike.test", "9 Lane Rd", "Shelbyville", "IN", "46176", "US", "32 lanes", "41"},
                     {Opened.CenterName, Opened.CenterPhone, Opened.CenterEmail, Opened.CenterAddress, Opened.CenterCity, Opened.CenterState, Opened.CenterZIP, Opened.CenterCountry, Opened.Notes, Opened.FileType})
    End Sub

End Class
