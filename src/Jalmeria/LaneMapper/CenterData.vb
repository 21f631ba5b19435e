' Holds a center's contact details and its lane mappings, and mirrors every change into a
' MapperDataSet (_MapperDs) that SaveXML and SaveXMLFileName write out. The XML constructor reads
' a saved file into a fresh dataset. It then rebuilds MapperData and LaneReadingsData objects from
' that dataset's Mappers and Readings tables with GenerateXML off, so they add no rows, and
' finally adopts that dataset. The field constructor starts from an empty dataset and adds the
' Centers row. Property setters keep the fields and row 0 of Centers in step, while MapperData and
' LaneReadingsData reach the same dataset through their Center.
Imports System.IO
Imports System.Reflection

Namespace Jalmeria.LaneMapper
Public Class CenterData
    Private _CenterName As String
    Private _CenterPhone As String
    Private _CenterEmail As String
    Private _CenterAddress As String
    Private _CenterCity As String
    Private _CenterState As String
    Private _CenterZip As String
    Private _CenterCountry As String
    Private _CenterNotes As String
    Private _FileType As String
    ''' <summary>
    ''' The collection gets this object as its owner during field initialization, before either
    ''' constructor body runs.
    ''' </summary>
    Private _Mappings As New MapperDataCollection(Me)
    ''' <summary>
    ''' Gates row creation: the field constructor, MapperData and LaneReadingsData add dataset rows
    ''' only while this is True, and both save methods return False while it is False.
    ''' </summary>
    Private _GenerateXML As Boolean = True
    ''' <summary>
    ''' Friend so MapperData and LaneReadingsData can add, select and edit their own rows in the
    ''' same dataset that gets saved.
    ''' </summary>
    Friend _MapperDs As New MapperDataSet
    Event FileError(ByVal Msg As String)

    Public Sub New(ByVal XMLFile As String)
        Dim DR As DataRow
        Dim DS As New MapperDataSet
        ' Turned off first so the objects rebuilt below add no rows, because the file's dataset
        ' already holds them and they would otherwise go into the empty _MapperDs.
        _GenerateXML = False
        DS.ReadXml(XMLFile)


        ' Only the first Centers row is read; an empty table makes Rows(0) throw out of the
        ' constructor.
        DR = DS.Tables("Centers").Rows(0)
        _CenterName = DR.Item("Name")
        _CenterPhone = DR.Item("Phone")
        _CenterEmail = DR.Item("Email")
        _CenterAddress = DR.Item("Address")
        _CenterCity = DR.Item("City")
        _CenterState = DR.Item("State")
        _CenterZip = DR.Item("ZIP")
        _CenterCountry = DR.Item("Country")
        _CenterNotes = DR.Item("Notes")
        ' If reading FileType throws, the constructor returns here with no mappings loaded,
        ' GenerateXML still False and _MapperDs still the empty set, so both save methods then
        ' return False.
        Try
            _FileType = DR.Item("FileType")
        Catch ex As Exception
            RaiseEvent FileError("This file does not have 40 reads")
            Exit Sub
        End Try

        DR = Nothing
        Dim MapperDr As DataRow
        Dim LaneReadingsDr As DataRow
        Dim NewMapperData As MapperData
        Dim NewLaneReadingsData As LaneReadingsData
        Dim DTable As DataTable = DS.Tables("Mappers")
        For Each MapperDr In DTable.Rows
            ' Uses the MapperData overload that keeps the stored id, adds no Mappers row and
            ' raises the shared id counter to that id.
            NewMapperData = New MapperData(Me, MapperDr.Item("id"), MapperDr.Item("Lane"), MapperDr.Item("Date"), MapperDr.Item("Notes"))

            ' Selects this mapper's readings by its id, e.g. id 4 gives the filter "MapperId = 4".
            For Each LaneReadingsDr In DS.Tables("Readings").Select("MapperId = " & MapperDr.Item("id"))
                Dim T As Integer
                Dim D(76) As Double
                ' Columns D1 to D77 fill indices 0 to 76: "D" & T + 1 adds before concatenating,
                ' so T = 0 reads D1 and T = 76 reads D77.
                For T = 0 To 76
                    D(T) = LaneReadingsDr.Item("D" & T + 1)
                Next
                ' GenerateXML is False here, so this constructor adds no Readings row.
                NewLaneReadingsData = New LaneReadingsData(NewMapperData, LaneReadingsDr.Item("Feet"), LaneReadingsDr.Item("Inches"), LaneReadingsDr.Item("step"), D, LaneReadingsDr.Item("cross"), LaneReadingsDr.Item("length"))
                NewMapperData.Readings.Add(NewLaneReadingsData)
            Next
            Mappings.Add(NewMapperData)
        Next
        ' Turned back on and the loaded dataset adopted only after every object exists, so later
        ' edits and new mappings write into the same dataset that was read.
        _GenerateXML = True
        _MapperDs = DS
        DTable = Nothing
    End Sub

    ''' <summary>
    ''' Builds a new center in memory; GenerateXML is True from its initializer, so the Centers row
    ''' is added at once.
    ''' </summary>
    Public Sub New(ByVal CenterName As String, ByVal CenterPhone As String, ByVal CenterEmail As String, ByVal CenterAddress As String, ByVal CenterCity As String, ByVal CenterState As String, ByVal CenterZIP As String, ByVal CenterCountry As String, ByVal Notes As String, ByVal FileType As String)
        _CenterName = CenterName
        _CenterPhone = CenterPhone
        _CenterEmail = CenterEmail
        _CenterAddress = CenterAddress
        _CenterCity = CenterCity
        _CenterState = CenterState
        _CenterZip = CenterZIP
        _CenterCountry = CenterCountry
        _CenterNotes = Notes
        _FileType = FileType
        If _GenerateXML Then
            AddCenterRow()
        End If
    End Sub

    Public Property CenterName() As String
        Get
            Return _CenterName
        End Get
        Set(ByVal value As String)
            ' Every setter updates its field and row 0 of Centers together, so each needs that row
            ' to exist in _MapperDs, as it does after the field constructor or a complete file
            ' load.
            Dim DR As DataRow = _MapperDs.Tables("Centers").Rows(0)
            _CenterName = value
            DR.BeginEdit()
            DR.Item("Name") = _CenterName
            DR.EndEdit()
        End Set
    End Property

    Public Property CenterPhone() As String
        Get
            Return _CenterPhone
        End Get
        Set(ByVal value As String)
            Dim DR As DataRow = _MapperDs.Tables("Centers").Rows(0)
            _CenterPhone = value
            DR.BeginEdit()
            DR.Item("Phone") = _CenterPhone
            DR.EndEdit()
        End Set
    End Property

    Public Property CenterEmail() As String
        Get
            Return _CenterEmail
        End Get
        Set(ByVal value As String)
            Dim DR As DataRow = _MapperDs.Tables("Centers").Rows(0)
            _CenterEmail = value
            DR.BeginEdit()
            DR.Item("Email") = _CenterEmail
            DR.EndEdit()
        End Set
    End Property

    Public Property CenterAddress() As String
        Get
            Return _CenterAddress
        End Get
        Set(ByVal value As String)
            Dim DR As DataRow = _MapperDs.Tables("Centers").Rows(0)
            _CenterAddress = value
            DR.BeginEdit()
            DR.Item("Address") = _CenterAddress
            DR.EndEdit()
        End Set
    End Property

    Public Property CenterCity() As String
        Get
            Return _CenterCity
        End Get
        Set(ByVal value As String)
            Dim DR As DataRow = _MapperDs.Tables("Centers").Rows(0)
            _CenterCity = value
            DR.BeginEdit()
            DR.Item("City") = _CenterCity
            DR.EndEdit()
        End Set
    End Property

    Public Property CenterState() As String
        Get
            Return _CenterState
        End Get
        Set(ByVal value As String)
            Dim DR As DataRow = _MapperDs.Tables("Centers").Rows(0)
            _CenterState = value
            DR.BeginEdit()
            DR.Item("State") = _CenterState
            DR.EndEdit()
        End Set
    End Property

    Public Property CenterZIP() As String
        Get
            Return _CenterZip
        End Get
        Set(ByVal value As String)
            Dim DR As DataRow = _MapperDs.Tables("Centers").Rows(0)
            _CenterZip = value
            DR.BeginEdit()
            DR.Item("ZIP") = _CenterZip
            DR.EndEdit()
        End Set
    End Property

    Public Property CenterCountry() As String
        Get
            Return _CenterCountry
        End Get
        Set(ByVal value As String)
            Dim DR As DataRow = _MapperDs.Tables("Centers").Rows(0)
            _CenterCountry = value
            DR.BeginEdit()
            DR.Item("Country") = _CenterCountry
            DR.EndEdit()
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return _CenterNotes
        End Get
        Set(ByVal value As String)
            Dim DR As DataRow = _MapperDs.Tables("Centers").Rows(0)
            _CenterNotes = value
            DR.BeginEdit()
            DR.Item("Notes") = _CenterNotes
            DR.EndEdit()
        End Set
    End Property

    Public Property FileType() As String
        Get
            Return _FileType
        End Get
        Set(ByVal value As String)
            Dim DR As DataRow = _MapperDs.Tables("Centers").Rows(0)
            _FileType = value
            DR.BeginEdit()
            DR.Item("FileType") = _FileType
            DR.EndEdit()
        End Set
    End Property

    Public ReadOnly Property Mappings() As MapperDataCollection
        Get
            Return _Mappings
        End Get
    End Property

    ''' <summary>
    ''' Read by the MapperData and LaneReadingsData constructors to decide whether to add their own
    ''' rows.
    ''' </summary>
    Friend Property GenerateXML() As Boolean
        Get
            Return _GenerateXML
        End Get
        Set(ByVal value As Boolean)
            _GenerateXML = value
        End Set
    End Property

    ''' <summary>
    ''' Writes all ten fields into a new Centers row; the field constructor is its only caller, so a
    ''' new center gets the single row 0 that the setters edit.
    ''' </summary>
    Private Sub AddCenterRow()
        With _MapperDs
            Dim DR As DataRow = .Tables("Centers").NewRow

            DR.Item("Name") = _CenterName
            DR.Item("Phone") = _CenterPhone
            DR.Item("Email") = _CenterEmail
            DR.Item("Address") = _CenterAddress
            DR.Item("City") = _CenterCity
            DR.Item("State") = _CenterState
            DR.Item("ZIP") = _CenterZip
            DR.Item("Country") = _CenterCountry
            DR.Item("Notes") = _CenterNotes
            DR.Item("FileType") = _FileType

            .Tables("Centers").Rows.Add(DR)
        End With
    End Sub

    ''' <summary>
    ''' Appends ".xml" to the argument, so "maps\center1" is written as "maps\center1.xml"; returns
    ''' False when GenerateXML is False or WriteXml throws, True otherwise.
    ''' </summary>
    Public Function SaveXML(ByVal DirPath As String) As Boolean
        If Not _GenerateXML Then
            Return False
        End If
        Dim TotalPath As String = DirPath & ".xml"
        Try
            _MapperDs.WriteXml(TotalPath)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as SaveXML but writes to the path exactly as given.
    ''' </summary>
    Public Function SaveXMLFileName(ByVal FileName As String) As Boolean
        If Not _GenerateXML Then
            Return False
        End If
        Try
            _MapperDs.WriteXml(FileName)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file into a throwaway dataset only to return the first center's Name, and
    ''' returns an empty string if the read, the lookup or the conversion throws.
    ''' </summary>
    Public Shared Function GetBowlingName(ByVal XMLFile As String) As String
        Dim DS As New MapperDataSet
        Try
            DS.ReadXml(XMLFile)
            Dim DR As DataRow = DS.Tables("Centers").Rows(0)
            Return DR.Item("Name")
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the directory of the process's entry assembly with a trailing backslash, ready for a
    ''' file name to be appended.
    ''' </summary>
    Public Function AppPath() As String
        Dim aPath As String
        aPath = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location)
        aPath &= "\"
        Return aPath
    End Function
End Class
End Namespace
