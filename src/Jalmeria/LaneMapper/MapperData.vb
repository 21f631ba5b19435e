' Represents one lane mapping of a center, with its lane number, date, notes and readings, and
' keeps a row in the center's Mappers table keyed by Id. Ids come from a counter shared by all
' instances in the process. New mappers take the next value and add their row, while mappers
' loaded from file keep their stored id and raise the counter to it. Setters change the field and
' then the matching Mappers row.
Namespace Jalmeria.LaneMapper
Public Class MapperData
    Private _Id As Integer
    Private _Lane As Integer
    Private _MapDate As Date
    Private _Notes As String
    Private _ParentCenter As CenterData
    Private _Readings As New LaneReadingsDataCollection(Me)
    ''' <summary>
    ''' Shared by all MapperData in the process rather than per center, so one center's ids can skip
    ''' values taken by another.
    ''' </summary>
    Private Shared _IdCounter As Integer = 0

    Friend Sub New(ByVal ParentCenter As CenterData, ByVal Lane As Integer, ByVal MapDate As Date)
        _Lane = Lane
        _MapDate = MapDate
        ' The increment comes first, so the first new mapper gets 1, and after loading ids 3 and 7
        ' the next new one gets 8.
        _IdCounter += 1
        _Id = _IdCounter
        _ParentCenter = ParentCenter
        _Notes = ""
        If _ParentCenter.GenerateXML Then
            AddMapRow()
        End If
    End Sub

    ''' <summary>
    ''' Loading constructor: adds no Mappers row, because the file's row already exists.
    ''' </summary>
    Friend Sub New(ByVal ParentCenter As CenterData, ByVal Id As Integer, ByVal Lane As Integer, ByVal MapDate As Date, ByVal Notes As String)
        _Lane = Lane
        _MapDate = MapDate
        _Id = Id
        _ParentCenter = ParentCenter
        ' Notes comes from the file's Mappers row.
        _Notes = Notes
        ' Raises the counter to the largest id seen so far, so a later new mapper cannot reuse a
        ' loaded id.
        If _Id > _IdCounter Then
            _IdCounter = _Id
        End If
    End Sub

    Public ReadOnly Property Id() As Integer
        Get
            Return _Id
        End Get
    End Property

    Public Property Lane() As Integer
        Get
            Return _Lane
        End Get
        Set(ByVal value As Integer)
            Dim DR As DataRow
            _Lane = value
            With _ParentCenter._MapperDs
                ' Select returns every row with this ID; if none matches, only the field changes.
                For Each DR In .Tables("Mappers").Select("ID=" & _Id)
                    DR.BeginEdit()
                    DR.Item("Lane") = _Lane
                    DR.EndEdit()
                Next
            End With
        End Set
    End Property

    Public Property MapDate() As Date
        Get
            Return _MapDate
        End Get
        Set(ByVal value As Date)
            Dim DR As DataRow
            _MapDate = value
            With _ParentCenter._MapperDs
                For Each DR In .Tables("Mappers").Select("ID=" & _Id)
                    DR.BeginEdit()
                    DR.Item("Date") = _MapDate
                    DR.EndEdit()
                Next
            End With
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(ByVal value As String)
            Dim DR As DataRow
            _Notes = value
            With _ParentCenter._MapperDs
                For Each DR In .Tables("Mappers").Select("ID=" & _Id)
                    DR.BeginEdit()
                    DR.Item("Notes") = _Notes
                    DR.EndEdit()
                Next
            End With
        End Set
    End Property

    Public ReadOnly Property Readings() As LaneReadingsDataCollection
        Get
            Return _Readings
        End Get
    End Property

    Public ReadOnly Property Center() As CenterData
        Get
            Return _ParentCenter
        End Get
    End Property

    ''' <summary>
    ''' Private, called by the first constructor and by RewriteMapData.
    ''' </summary>
    Private Sub AddMapRow()
        With _ParentCenter._MapperDs
            Dim DR As DataRow
            DR = .Tables("Mappers").NewRow
            DR.Item("ID") = _Id
            DR.Item("Lane") = _Lane
            DR.Item("Date") = _MapDate
            DR.Item("Notes") = _Notes
            .Tables("Mappers").Rows.Add(DR)
        End With
    End Sub

    ''' <summary>
    ''' Adds the Mappers row first and then a Readings row for each listed reading, with current
    ''' values, into whatever dataset the center holds now; it does not look for existing rows, so
    ''' each call adds another set.
    ''' </summary>
    Friend Sub RewriteMapData()
        AddMapRow()
        Dim T As Integer
        For T = 0 To Readings.Count - 1
            ' T is a list position, so every reading is rewritten whatever its step number.
            If Not IsNothing(Readings.InnerList.Item(T)) Then
                DirectCast(Readings.InnerList.Item(T), LaneReadingsData).AddReadRow()
            End If
        Next
    End Sub
End Class
End Namespace
