' Keeps one mapper's readings in an ArrayList and finds them by step number with a linear search.
' Edits go through Item to the matching LaneReadingsData. Removals delete rows from the parent
' center's Readings table directly.
Namespace Jalmeria.LaneMapper
Public Class LaneReadingsDataCollection
    Private _ParentMapper As MapperData
    ''' <summary>
    ''' Friend so MapperData.RewriteMapData can walk the readings by position.
    ''' </summary>
    Friend InnerList As New ArrayList

    Friend Sub New(ByVal ParentMapper As MapperData)
        _ParentMapper = ParentMapper
    End Sub

    ''' <summary>
    ''' Returns the first reading whose Step equals NStep, or Nothing when none does.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal NStep As Integer) As LaneReadingsData
        Get
            Dim T As Integer
            For T = 0 To InnerList.Count - 1
                If DirectCast(InnerList.Item(T), LaneReadingsData).Step = NStep Then
                    Return InnerList.Item(T)
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Builds the reading, which adds its own Readings row when the center's GenerateXML is True,
    ''' then lists it.
    ''' </summary>
    Public Sub Add(ByVal Feet As Double, ByVal Inches As Double, ByVal NStep As Integer, ByVal D() As Double, ByVal Cross As Double, ByVal Length As Double)
        Dim NewLaneReadingsData As New LaneReadingsData(_ParentMapper, Feet, Inches, NStep, D, Cross, Length)
        InnerList.Add(NewLaneReadingsData)
    End Sub

    ''' <summary>
    ''' Lists an existing reading without adding any dataset row; CenterData uses this after
    ''' constructing each loaded reading.
    ''' </summary>
    Public Sub Add(ByVal LaneReading As LaneReadingsData)
        Try
            InnerList.Add(LaneReading)
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return InnerList.Count
        End Get
    End Property

    ''' <summary>
    ''' Deletes dataset rows only; InnerList keeps every object, so Count and Item are unchanged. A
    ''' row added since the last AcceptChanges is removed outright, while an unchanged row is marked
    ''' Deleted and left out of later Select results.
    ''' </summary>
    Public Sub Remove()
        Dim DR As DataRow
        Dim T As Integer
        For T = 0 To InnerList.Count - 1
            ' T is a list position, so every reading's step is deleted whatever its number.
            If Not IsNothing(InnerList.Item(T)) Then
                With _ParentMapper.Center._MapperDs
                    For Each DR In .Tables("Readings").Select("Step=" & DirectCast(InnerList.Item(T), LaneReadingsData).Step & " and MapperID=" & _ParentMapper.Id)
                        DR.Delete()
                    Next
                End With
            End If
        Next
    End Sub
    ''' <summary>
    ''' Deletes only the dataset rows for NStep; the object stays in InnerList.
    ''' </summary>
    Public Sub RemoveStep(ByVal NStep As Integer)
        Dim DR As DataRow
        Dim T As Integer
        For T = 0 To InnerList.Count - 1
            If DirectCast(InnerList.Item(T), LaneReadingsData).Step = NStep Then
                With _ParentMapper.Center._MapperDs
                    For Each DR In .Tables("Readings").Select("Step=" & NStep & " and MapperID=" & _ParentMapper.Id)
                        DR.Delete()
                    Next
                End With
            End If
        Next
    End Sub


    ''' <summary>
    ''' Needs a reading with that step, because Item returns Nothing otherwise and the call throws
    ''' NullReferenceException; the same holds for EditLength and EditCross.
    ''' </summary>
    Public Sub Edit(ByVal Cross As Double, ByVal Length As Double, ByVal NStep As Integer, ByVal D() As Double)
        Item(NStep).Edit(D, Cross, Length)
    End Sub

    Public Sub EditLength(ByVal Length As Double, ByVal NStep As Integer)
        Item(NStep).EditLength(Length)
    End Sub

    Public Sub EditCross(ByVal Cross As Double, ByVal NStep As Integer)
        Item(NStep).EditCross(Cross)
    End Sub
End Class
End Namespace
