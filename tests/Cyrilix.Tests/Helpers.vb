''' <summary>
''' Shared setup for the job tests: a fresh temporary folder per file, a center with every contact
''' detail set, and a set of 77 readings values.
''' </summary>
Module Helpers
    Function TempFile(ByVal Name As String) As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "cyrilix-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Path.Combine(Folder, Name)
    End Function

    Function NewCenter() As CenterData
        Return New CenterData("Lucky Lanes", "555-0100", "desk@lucky.test", "1 Pin St", "Springfield", "IL", "62701", "USA", "24 lanes", "40")
    End Function

    Function Values(ByVal First As Double) As Double()
        Dim D(76) As Double
        For T As Integer = 0 To 76
            D(T) = First + T
        Next
        Return D
    End Function
End Module
