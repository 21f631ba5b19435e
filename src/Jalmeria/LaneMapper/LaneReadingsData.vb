' Holds one step of a mapper's lane readings: feet and inches, a step number, 77 D values, Cross
' and Length. It keeps a matching row in the center's Readings table. The constructor adds that
' row unless the center is loading from file. AddReadRow builds the row keyed by Step and the
' parent's Id, and Edit, EditLength and EditCross later find it by that same pair. The plain
' property setters change only the in-memory values.
Namespace Jalmeria.LaneMapper
Public Class LaneReadingsData
    Private mFeet As Double
    Private mInches As Double
    Private _Step As Integer
    ''' <summary>
    ''' 77 elements, indices 0 to 76; the constructor and Edit replace it with the caller's array,
    ''' so that array is shared rather than copied.
    ''' </summary>
    Private _D(76) As Double
    Private _ParentMapper As MapperData

    Private _Cross As Double
    Private _Length As Double
    Public Sub New(ByVal ParentMapper As MapperData, ByVal Feet As Double, ByVal Inches As Double, ByVal NStep As Integer, ByVal D() As Double, ByVal Cross As Double, ByVal Length As Double)
        _ParentMapper = ParentMapper
        _Step = NStep
        mFeet = Feet
        mInches = Inches
        _D = D
        _Cross = Cross
        _Length = Length
        ' Skipped while CenterData loads a file, since the file's dataset already holds this row.
        If _ParentMapper.Center.GenerateXML Then
            AddReadRow()
        End If
    End Sub

    Public Property [Step]() As Integer
        Get
            Return _Step
        End Get
        Set(ByVal value As Integer)
            _Step = value
        End Set
    End Property

    Public Property Feet() As Double
        Get
            Return mFeet
        End Get
        Set(ByVal value As Double)
            mFeet = value
        End Set
    End Property

    Public Property Inches() As Double
        Get
            Return mInches
        End Get
        Set(ByVal value As Double)
            mInches = value
        End Set
    End Property

    ''' <summary>
    ''' Default indexer over the 77 D values; any index outside 0 to 76 throws
    ''' IndexOutOfRangeException, in set as in get.
    ''' </summary>
    Default Public Property D(ByVal Index As Integer) As Double
        Get
            If Index > 76 Or Index < 0 Then
                Throw New IndexOutOfRangeException
            End If
            Return _D(Index)
        End Get
        Set(ByVal value As Double)
            If Index > 76 Or Index < 0 Then
                Throw New IndexOutOfRangeException
            End If
            _D(Index) = value
        End Set
    End Property

    Public Property Cross() As Double
        Get
            Return _Cross
        End Get
        Set(ByVal value As Double)
            _Cross = value
        End Set
    End Property

    Public Property Length() As Double
        Get
            Return _Length
        End Get
        Set(ByVal value As Double)
            _Length = value
        End Set
    End Property

    ''' <summary>
    ''' Also called by MapperData.RewriteMapData; MapperID ties the row to the parent mapper, and
    ''' the D values go to columns D1 to D77.
    ''' </summary>
    Friend Sub AddReadRow()
        With _ParentMapper.Center._MapperDs
            Dim DR As DataRow = .Tables("Readings").NewRow
            Dim T As Integer
            _Cross = Cross
            _Length = Length

            DR.Item("Step") = _Step
            DR.Item("Cross") = _Cross
            DR.Item("Length") = _Length
            DR.Item("Feet") = mFeet
            DR.Item("Inches") = mInches
            DR.Item("MapperID") = _ParentMapper.Id
            For T = 0 To 76
                DR.Item("D" & T + 1) = _D(T)
            Next
            .Tables("Readings").Rows.Add(DR)
        End With
    End Sub

    Friend Sub Edit(ByVal D() As Double, ByVal Cross As Double, ByVal Length As Double)
        With _ParentMapper.Center._MapperDs
            Dim DR As DataRow
            Dim T As Integer
            ' Matches rows by step and parent id, e.g. step 3 of mapper 12 gives "Step=3 and
            ' MapperID=12"; the fields change only inside the loop, so if no row matches, the
            ' object keeps its old values.
            For Each DR In .Tables("Readings").Select("Step=" & _Step & " and MapperID=" & _ParentMapper.Id)
                _Cross = Cross
                _Length = Length
                _D = D
                DR.BeginEdit()
                DR.Item("Cross") = Cross
                DR.Item("Length") = Length
                For T = 0 To 76
                    DR.Item("D" & T + 1) = _D(T)
                Next
                DR.EndEdit()
                ' AcceptChanges marks the row Unchanged, so the edit no longer shows as a pending
                ' change in the dataset.
                DR.AcceptChanges()
            Next
        End With
    End Sub

    ''' <summary>
    ''' Updates the row and, as Edit does, the Length field where the row is found.
    ''' </summary>
    Friend Sub EditLength(ByVal Length As Double)
        With _ParentMapper.Center._MapperDs
            Dim DR As DataRow
            For Each DR In .Tables("Readings").Select("Step=" & _Step & " and MapperID=" & _ParentMapper.Id)
                _Length = Length
                DR.BeginEdit()
                DR.Item("Length") = Length
                DR.EndEdit()
                DR.AcceptChanges()
            Next
        End With
    End Sub

    ''' <summary>
    ''' Updates the row and, as Edit does, the Cross field where the row is found.
    ''' </summary>
    Friend Sub EditCross(ByVal Cross As Double)
        With _ParentMapper.Center._MapperDs
            Dim DR As DataRow
            For Each DR In .Tables("Readings").Select("Step=" & _Step & " and MapperID=" & _ParentMapper.Id)
                _Cross = Cross
                DR.BeginEdit()
                DR.Item("Cross") = Cross
                DR.EndEdit()
                DR.AcceptChanges()
            Next
        End With
    End Sub
End Class
End Namespace
