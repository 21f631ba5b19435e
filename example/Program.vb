''' <summary>
''' The library's example: saves a center with two lane mappings to the path given as the first
''' argument (without .xml), opens that file again and prints what it holds.
''' </summary>
Module Program
    Sub Main(ByVal Args() As String)
        Dim Center As New CenterData("Lucky Lanes", "555-0100", "desk@lucky.test", "1 Pin St", "Springfield", "IL", "62701", "USA", "24 lanes", "40")
        For Each Lane As Integer In {3, 4}
            Center.Mappings.Add(Lane, #3/1/2026#)
            Center.Mappings(Lane).Notes = "lane " & Lane & " after oiling"
            For NStep As Integer = 0 To 1
                Dim D(76) As Double
                For T As Integer = 0 To 76
                    D(T) = Lane + NStep + T / 10
                Next
                Center.Mappings(Lane).Readings.Add(2 * NStep, 0, NStep, D, 1.5, 45)
            Next
        Next
        If Not Center.SaveXML(Args(0)) Then
            Console.WriteLine("Could not save " & Args(0) & ".xml")
            Return
        End If

        Dim Opened As New CenterData(Args(0) & ".xml")
        Console.WriteLine("Center: " & CenterData.GetBowlingName(Args(0) & ".xml"))
        For Index As Integer = 0 To Opened.Mappings.Count - 1
            Dim Map As MapperData = Opened.Mappings.Item(Index)
            Console.WriteLine("Lane " & Map.Lane & ", " & Map.MapDate.ToString("yyyy-MM-dd") & ", notes """ & Map.Notes & """, " & Map.Readings.Count & " readings, D(0) of step 0: " & Map.Readings(0)(0))
        Next
    End Sub
End Module
