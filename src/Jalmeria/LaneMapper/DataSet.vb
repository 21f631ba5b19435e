' Keeps the maps of one center in an ordered in-memory list and defines the DataSet layout that
' holds their rows. MapperDataCollection stores MapperData objects bound to a parent CenterData.
' Its removal paths delete a map's readings and its row in the parent's _MapperDs "Mappers" table,
' and they turn the parent's GenerateXML flag off while they run. MapperDataSet builds Centers,
' Mappers and Readings tables, using the same "Mappers" table name and "ID" column that those
' removal queries select on.
Namespace Jalmeria.LaneMapper

Public Class MapperDataCollection

    ''' <summary>
    ''' The center every map here belongs to: it is passed to each new MapperData, and its dataset,
    ''' XML flag and save call are used on removal.
    ''' </summary>
    Dim _ParentCenter As CenterData

    ''' <summary>
    ''' Holds MapperData in insertion order, so Index values in Item, Remove and TestRemove are list
    ''' positions, not ids or lanes.
    ''' </summary>
    Dim InnerList As New ArrayList
    Public Sub New(ByVal ParentCenter As CenterData)
        _ParentCenter = ParentCenter
    End Sub

    ''' <summary>
    ''' Default property, found by a linear scan for the first map whose Lane matches. With
    ''' duplicate lanes the earliest entry wins, and an empty list or no match returns Nothing
    ''' instead of throwing.
    ''' </summary>
    Default Public ReadOnly Property ItemByLane(ByVal Lane As Integer) As MapperData
        Get
            Dim i As Integer
            For i = 0 To Count - 1
                If Me.Item(i).Lane = Lane Then
                    Return InnerList.Item(i)
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Index is zero-based, and a value outside 0 to Count-1 makes the ArrayList throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property Item(ByVal Index As Integer) As MapperData
        Get
            Return InnerList(Index)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return InnerList.Count
        End Get
    End Property

    ''' <summary>
    ''' Builds a new map for this center and appends it, since inserting at Count is the same as
    ''' adding at the end.
    ''' </summary>
    Public Sub Add(ByVal Lane As Integer, ByVal MapDate As Date)
        Dim NewMapper As MapperData
        NewMapper = New MapperData(_ParentCenter, Lane, MapDate)
        InnerList.Insert(Count, NewMapper)
    End Sub

    ''' <summary>
    ''' Appends an existing map without creating a new one, which is how Remove puts shifted maps
    ''' back.
    ''' </summary>
    Friend Sub Add(ByVal Map As MapperData)
        InnerList.Insert(Count, Map)
    End Sub

    ''' <summary>
    ''' Removes the map at Index along with its readings and Mappers rows, puts the maps that
    ''' followed it back with their rows written again, and then saves once.
    ''' </summary>
    Public Sub Remove(ByVal Index As Integer)
        Dim TempCol As New MapperDataCollection(_ParentCenter)
        _ParentCenter.GenerateXML = False
        Dim dr As DataRow
        Dim i As Integer
        ' Take five maps and Index 2: maps 2, 3 and 4 lose their readings and Mappers rows in this
        ' loop, while maps 3 and 4 are also kept in TempCol.
        For i = Index To InnerList.Count - 1
            ' Maps after Index are copied out before their readings and rows are deleted. This
            ' keeps them for adding back below.
            If i > Index Then
                TempCol.Add(Me.Item(i))
            End If
            Me.Item(i).Readings.Remove()
            With _ParentCenter._MapperDs
                ' ID is the Mappers primary key, so this filter matches at most one row, and
                ' Delete marks it as deleted in the DataSet.
                For Each dr In .Tables("Mappers").Select("ID=" & Me.Item(i).Id)
                    dr.Delete()
                Next
            End With
        Next
        ' Drops every position from Index on in one call. In the example this takes out three
        ' entries and leaves maps 0 and 1.
        InnerList.RemoveRange(Index, InnerList.Count - Index)
        ' Maps return in their former order, so in the example old maps 3 and 4 end up at
        ' positions 2 and 3 and the list is one shorter.
        For i = 0 To TempCol.Count - 1
            ' The same MapperData goes back, and RewriteMapData writes its rows again under its id.
            Add(TempCol.Item(i))
            TempCol.Item(i).RewriteMapData()
        Next
        _ParentCenter.GenerateXML = True
        ' Saves into the DataFolder subfolder beside the running program, and only after every
        ' shifted map's rows have been written again.
        _ParentCenter.SaveXML(AppPath() & "DataFolder\")
    End Sub

    ''' <summary>
    ''' Removes one map, its readings and its Mappers row without shifting or rewriting the other
    ''' maps. Unlike Remove, it does not call SaveXML.
    ''' </summary>
    Public Sub TestRemove(ByVal Index As Integer)
        _ParentCenter.GenerateXML = False
        Me.Item(Index).Readings.Remove()
        Dim dr As DataRow
        With _ParentCenter._MapperDs
            For Each dr In .Tables("Mappers").Select("ID=" & Me.Item(Index).Id)
                dr.Delete()
            Next
        End With
        ' ArrayList.Remove finds the entry with Equals and removes its first occurrence, so the
        ' list shrinks by one.
        InnerList.Remove(Me.Item(Index))
        _ParentCenter.GenerateXML = True
    End Sub

    Function AppPath() As String
        ' Uses the entry assembly, so the folder is the one holding the started program rather
        ' than the one holding the assembly this class lives in.
        Dim appname As String = System.Reflection.Assembly.GetEntryAssembly().Location
        Dim folder As String = System.IO.Path.GetDirectoryName(appname)
        ' The trailing backslash lets callers append a folder name directly, as Remove does with
        ' DataFolder\.
        folder &= "\"
        Return folder
    End Function

End Class

End Namespace

Namespace Jalmeria

''' <summary>
''' A DataSet named LaneMapper whose three tables are created in the constructor. The constants give
''' the table and column names used both to build the tables and to look them up.
''' </summary>
Public Class MapperDataSet

    Inherits DataSet
    ' Name of the Centers Table
    Public Const CENTERS_TABLE As String = "Centers"

    ' Column names in Centers table
    Public Const CENTERS_NAME As String = "Name"
    Public Const CENTERS_PHONE As String = "Phone"
    Public Const CENTERS_EMAIL As String = "Email"
    Public Const CENTERS_ADDRESS As String = "Address"
    Public Const CENTERS_CITY As String = "City"
    Public Const CENTERS_STATE As String = "State"
    Public Const CENTERS_ZIP As String = "ZIP"
    Public Const CENTERS_COUNTRY As String = "Country"
    Public Const CENTERS_NOTES As String = "Notes"
    Public Const CENTERS_FILETYPE As String = "FileType"
    ' Name of the Mappers Table
    Public Const MAPPERS_TABLE As String = "Mappers"

    ' Column names in Mappers table
    Public Const MAPPERS_ID As String = "ID"
    Public Const MAPPERS_LANE As String = "Lane"
    Public Const MAPPERS_DATE As String = "Date"
    Public Const MAPPERS_NOTES As String = "Notes"
    ' Name of the Readings Table
    Public Const READINGS_TABLE As String = "Readings"

    ' Column names in Readings table
    Public Const READINGS_FKMAPPERID As String = "MapperID"
    Public Const READINGS_FEET As String = "Feet"
    Public Const READINGS_INCHES As String = "Inches"
    Public Const READINGS_STEP As String = "Step"
    Public Const READINGS_CROSS As String = "Cross"
    Public Const READINGS_LENGTH As String = "Length"
    Public Const READINGS_D0 As String = "D0"
    Public Const READINGS_D1 As String = "D1"
    Public Const READINGS_D2 As String = "D2"
    Public Const READINGS_D3 As String = "D3"
    Public Const READINGS_D4 As String = "D4"
    Public Const READINGS_D5 As String = "D5"
    Public Const READINGS_D6 As String = "D6"
    Public Const READINGS_D7 As String = "D7"
    Public Const READINGS_D8 As String = "D8"
    Public Const READINGS_D9 As String = "D9"
    Public Const READINGS_D10 As String = "D10"
    Public Const READINGS_D11 As String = "D11"
    Public Const READINGS_D12 As String = "D12"
    Public Const READINGS_D13 As String = "D13"
    Public Const READINGS_D14 As String = "D14"
    Public Const READINGS_D15 As String = "D15"
    Public Const READINGS_D16 As String = "D16"
    Public Const READINGS_D17 As String = "D17"
    Public Const READINGS_D18 As String = "D18"
    Public Const READINGS_D19 As String = "D19"
    Public Const READINGS_D20 As String = "D20"
    Public Const READINGS_D21 As String = "D21"
    Public Const READINGS_D22 As String = "D22"
    Public Const READINGS_D23 As String = "D23"
    Public Const READINGS_D24 As String = "D24"
    Public Const READINGS_D25 As String = "D25"
    Public Const READINGS_D26 As String = "D26"
    Public Const READINGS_D27 As String = "D27"
    Public Const READINGS_D28 As String = "D28"
    Public Const READINGS_D29 As String = "D29"
    Public Const READINGS_D30 As String = "D30"
    Public Const READINGS_D31 As String = "D31"
    Public Const READINGS_D32 As String = "D32"
    Public Const READINGS_D33 As String = "D33"
    Public Const READINGS_D34 As String = "D34"
    Public Const READINGS_D35 As String = "D35"
    Public Const READINGS_D36 As String = "D36"
    Public Const READINGS_D37 As String = "D37"
    Public Const READINGS_D38 As String = "D38"
    Public Const READINGS_D39 As String = "D39"
    Public Const READINGS_D40 As String = "D40"
    Public Const READINGS_D41 As String = "D41"
    Public Const READINGS_D42 As String = "D42"
    Public Const READINGS_D43 As String = "D43"
    Public Const READINGS_D44 As String = "D44"
    Public Const READINGS_D45 As String = "D45"
    Public Const READINGS_D46 As String = "D46"
    Public Const READINGS_D47 As String = "D47"
    Public Const READINGS_D48 As String = "D48"
    Public Const READINGS_D49 As String = "D49"
    Public Const READINGS_D50 As String = "D50"
    Public Const READINGS_D51 As String = "D51"
    Public Const READINGS_D52 As String = "D52"
    Public Const READINGS_D53 As String = "D53"
    Public Const READINGS_D54 As String = "D54"
    Public Const READINGS_D55 As String = "D55"
    Public Const READINGS_D56 As String = "D56"
    Public Const READINGS_D57 As String = "D57"
    Public Const READINGS_D58 As String = "D58"
    Public Const READINGS_D59 As String = "D59"
    Public Const READINGS_D60 As String = "D60"
    Public Const READINGS_D61 As String = "D61"
    Public Const READINGS_D62 As String = "D62"
    Public Const READINGS_D63 As String = "D63"
    Public Const READINGS_D64 As String = "D64"
    Public Const READINGS_D65 As String = "D65"
    Public Const READINGS_D66 As String = "D66"
    Public Const READINGS_D67 As String = "D67"
    Public Const READINGS_D68 As String = "D68"

    Public Const READINGS_D69 As String = "D69"
    Public Const READINGS_D70 As String = "D70"
    Public Const READINGS_D71 As String = "D71"
    Public Const READINGS_D72 As String = "D72"
    Public Const READINGS_D73 As String = "D73"
    Public Const READINGS_D74 As String = "D74"
    Public Const READINGS_D75 As String = "D75"
    Public Const READINGS_D76 As String = "D76"
    Public Const READINGS_D77 As String = "D77"
    Public Const READINGS_D78 As String = "D78"

    ''' <summary>
    ''' Passes the DataSet name to the base class and then builds the schema, so each instance
    ''' starts with empty tables in a fixed order.
    ''' </summary>
    Sub New()
        MyBase.New("LaneMapper")
        BuildDataTables()
    End Sub

    ' Private helper that builds the Centers, Mappers and Readings tables
    ' and the relation between Mappers and Readings
    Private Sub BuildDataTables()

        Dim Centers As New DataTable(CENTERS_TABLE)

        With Centers.Columns
            .Add(CENTERS_NAME, GetType(String))
            .Add(CENTERS_PHONE, GetType(String))
            .Add(CENTERS_EMAIL, GetType(String))
            .Add(CENTERS_ADDRESS, GetType(String))
            .Add(CENTERS_CITY, GetType(String))
            .Add(CENTERS_STATE, GetType(String))
            .Add(CENTERS_ZIP, GetType(String))
            .Add(CENTERS_COUNTRY, GetType(String))
            .Add(CENTERS_NOTES, GetType(String))
            .Add(CENTERS_FILETYPE, GetType(String))
        End With

        ' Add centers table to tables collection
        Tables.Add(Centers)
        ' Mappers table
        Dim Mappers As New DataTable(MAPPERS_TABLE)

        With Mappers.Columns
            .Add(MAPPERS_ID, GetType(Integer))
            .Add(MAPPERS_LANE, GetType(Integer))
            .Add(MAPPERS_DATE, GetType(Date))
            .Add(MAPPERS_NOTES, GetType(String))
        End With

        ' Making ID the primary key keeps ids unique within Mappers, so a lookup by ID finds a
        ' single row.
        Mappers.PrimaryKey = New DataColumn() {Mappers.Columns(MAPPERS_ID)}

        ' Add the table to the tables collection
        Tables.Add(Mappers)

        ' Create Readings DataTable
        Dim Readings As New DataTable(READINGS_TABLE)

        With Readings.Columns
            ' Readings has no key of its own, so its rows are tied to a map only through MapperID.
            .Add(READINGS_FEET, GetType(Double))
            .Add(READINGS_INCHES, GetType(Double))
            .Add(READINGS_STEP, GetType(Integer))
            .Add(READINGS_FKMAPPERID, GetType(Integer))
            .Add(READINGS_CROSS, GetType(Double))
            .Add(READINGS_LENGTH, GetType(Double))

            Dim x As Integer
            ' & binds more loosely than +, so each name is "D" followed by x + 1: x = 0 gives D1
            ' and x = 76 gives D77, 77 columns in all.
            For x = 0 To 76
                .Add("D" & x + 1, GetType(Double))
            Next

        End With

        Tables.Add(Readings)
        ' Create relation between Readings and Mappers tables
        With Tables(READINGS_TABLE)
            ' While constraints are enforced, this foreign key requires each non-null Readings
            ' MapperID to match an existing Mappers ID.
            .Constraints.Add("FK_MapperReadings", Tables(MAPPERS_TABLE).Columns(MAPPERS_ID), .Columns(READINGS_FKMAPPERID))
            ' The relation named MapperReadings links each Mappers row to its Readings rows, so
            ' code can navigate from a map to its readings, for example with GetChildRows.
            Relations.Add("MapperReadings", Tables(MAPPERS_TABLE).Columns(MAPPERS_ID), .Columns(READINGS_FKMAPPERID))
        End With

    End Sub

    ''' <summary>
    ''' Empties every table, children first (Readings, Mappers, Centers), so no Readings row is
    ''' left pointing at a cleared Mappers row. Table and column definitions stay in place.
    ''' </summary>
    Sub ClearTables()
        Dim i As Integer
        ' Tables are indexed in the order BuildDataTables adds them, so counting down from the
        ' last one clears Readings first, and reordering those Add calls would change that.
        For i = Tables.Count - 1 To 0 Step -1
            Tables(i).Clear()
        Next
    End Sub

End Class

End Namespace
