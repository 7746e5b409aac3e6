' Stand-in for the CAD program (AutoCAD / BricsCAD), not the real API: entities, tables and table styles.
#If BRX Then
Imports Teigha.Geometry
Namespace Teigha.DatabaseServices
#Else
Imports Autodesk.AutoCAD.Geometry
Namespace Autodesk.AutoCAD.DatabaseServices
#End If
Public Enum AnnotativeStates : NotApplicable = 0 : [True] = 1 : [False] = 2 : End Enum
Public Enum AttachmentPoint : TopLeft = 1 : MiddleCenter = 5 : BottomLeft = 7 : End Enum
Public Enum CellMargins : Top = 1 : Left = 2 : Bottom = 4 : Right = 8 : End Enum
Public Enum DataType : Unknown = 0 : [String] = 4 : End Enum
Public Enum UnitType : Unitless = 0 : Distance = 1 : End Enum
Public Enum RowType : DataRow = 1 : TitleRow = 2 : HeaderRow = 4 : End Enum
Public Enum CellAlignment : TopLeft = 1 : MiddleCenter = 5 : End Enum

Public MustInherit Class Entity
    Inherits DBObject
    Public Layer As String = "0", Linetype As String = "ByLayer", ColorIndex As Integer = 256
    Public LinetypeScale As Double = 1, LineWeight As LineWeight = LineWeight.ByLayer
    ' Takes the working database's current layer, linetype, lineweight and colour.
    Public Overridable Sub SetDatabaseDefaults()
        Dim d = If(Db, HostApplicationServices.WorkingDatabase)
        Layer = CType(d.Clayer.Obj, SymbolTableRecord).Name : Linetype = CType(d.Celtype.Obj, SymbolTableRecord).Name
        LineWeight = d.Celweight : ColorIndex = d.Cecolor.ColorIndex
    End Sub
    Public Overridable Sub TransformBy(m As Matrix3d)
        Throw New NotSupportedException("TransformBy: " & Me.GetType().Name)
    End Sub
End Class

Public Class Circle : Inherits Entity
    Public Center As Point3d, Normal As Vector3d, Radius As Double
End Class

Public Class DBText
    Inherits Entity
    Public TextString As String = "", Position As Point3d, TextStyleId As ObjectId
    Public Height As Double = 2.5, WidthFactor As Double = 1, Rotation, Oblique As Double
    Public Justify As AttachmentPoint = AttachmentPoint.BottomLeft, Annotative As AnnotativeStates = AnnotativeStates.False
    Public Overrides Sub TransformBy(m As Matrix3d)
        Position = Position.TransformBy(m) : Height *= Math.Abs(m.Sy)
    End Sub
End Class

Public Class AttributeDefinition
    Inherits DBText
    Public Tag, Prompt As String, Preset, Invisible, Constant, Verifiable, LockPositionInBlock As Boolean
    Public Sub New(position As Point3d, text As String, tag As String, prompt As String, style As ObjectId)
        Me.Position = position : TextString = text : Me.Tag = tag : Me.Prompt = prompt : TextStyleId = style
    End Sub
End Class

Public Class AttributeReference
    Inherits DBText
    Public Tag As String = "", Invisible As Boolean
    ' Copies tag, text and formatting from the definition; the matrix places and sizes it.
    Public Sub SetAttributeFromBlock(def As AttributeDefinition, blockTransform As Matrix3d)
        Tag = def.Tag : TextString = def.TextString : Invisible = def.Invisible
        Layer = def.Layer : ColorIndex = def.ColorIndex : Linetype = def.Linetype
        LinetypeScale = def.LinetypeScale : LineWeight = def.LineWeight
        Height = def.Height : Rotation = def.Rotation : WidthFactor = def.WidthFactor : Oblique = def.Oblique
        Justify = def.Justify : Annotative = def.Annotative : TextStyleId = def.TextStyleId
        Position = def.Position
        TransformBy(blockTransform)
    End Sub
End Class

Public Class AttributeCollection
    Implements IEnumerable
    Private ReadOnly owner As BlockReference
    Friend ReadOnly Items As New List(Of AttributeReference)
    Friend Sub New(owner As BlockReference)
        Me.owner = owner
    End Sub
    Public Function AppendAttribute(att As AttributeReference) As ObjectId
        Items.Add(att)
        Return owner.Adopt(att)
    End Function
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Items.Select(Function(a) a.ObjectId).ToList().GetEnumerator()
    End Function
End Class

Public Class BlockReference
    Inherits Entity
    Public Position As Point3d, ScaleFactors As New Scale3d(1)
    Public ReadOnly Property BlockTableRecord As ObjectId
    Public ReadOnly Property AttributeCollection As AttributeCollection
    Public Sub New(position As Point3d, blockTableRecord As ObjectId)
        If blockTableRecord.IsNull Then Throw New ArgumentNullException(NameOf(blockTableRecord))
        Me.Position = position : Me.BlockTableRecord = blockTableRecord
        AttributeCollection = New AttributeCollection(Me)
    End Sub
    Public ReadOnly Property Name As String
        Get
            Return CType(BlockTableRecord.Obj, SymbolTableRecord).Name
        End Get
    End Property
    ' Scale by ScaleFactors, then move to Position.
    Public ReadOnly Property BlockTransform As Matrix3d
        Get
            Return New Matrix3d(ScaleFactors.X, ScaleFactors.Y, ScaleFactors.Z, Position.X, Position.Y, Position.Z)
        End Get
    End Property
    ' Moves (and scales) the reference and its attributes.
    Public Overrides Sub TransformBy(m As Matrix3d)
        Position = Position.TransformBy(m)
        ScaleFactors = New Scale3d(ScaleFactors.X * m.Sx, ScaleFactors.Y * m.Sy, ScaleFactors.Z * m.Sz)
        AttributeCollection.Items.ForEach(Sub(a) a.TransformBy(m))
    End Sub
    Friend Overrides Sub MakeResident(d As Database)
        MyBase.MakeResident(d)
        AttributeCollection.Items.ForEach(Sub(a) a.MakeResident(d))
    End Sub
End Class

' Lightweight polyline: 2D vertices at one elevation.
Public Class Polyline
    Inherits Entity
    Friend ReadOnly Vertices As New List(Of Point3d) ' Z unused
    Public Elevation As Double
    Public ReadOnly Property NumberOfVertices As Integer
        Get
            Return Vertices.Count
        End Get
    End Property
    Public Function GetPoint3dAt(index As Integer) As Point3d
        Return New Point3d(Vertices(index).X, Vertices(index).Y, Elevation)
    End Function
End Class

Public Class Cell
    Public TextString As String = "", TextHeight As Double
End Class

Public Class Column
    Public Width As Double
End Class

Public Class Row
    Public Height As Double
End Class

' A table's rows or columns: default Item(index), Count.
Public Class TableParts(Of T) : Inherits ObjectModel.Collection(Of T) : End Class

' A rectangle of a table's cells; Item(row, column) is one cell.
Public Class CellRange
    Public ReadOnly Property Table As Table
    Public ReadOnly Property TopRow As Integer
    Public ReadOnly Property LeftColumn As Integer
    Public ReadOnly Property BottomRow As Integer
    Public ReadOnly Property RightColumn As Integer
    Public Shared Function Create(table As Table, topRow As Integer, leftColumn As Integer, bottomRow As Integer, rightColumn As Integer) As CellRange
        Return New CellRange With {._Table = table, ._TopRow = topRow, ._LeftColumn = leftColumn, ._BottomRow = bottomRow, ._RightColumn = rightColumn}
    End Function
    Default Public ReadOnly Property Item(row As Integer, column As Integer) As Cell
        Get
            Return Table.Grid(row)(column)
        End Get
    End Property
End Class

' Starts with 1 row and 1 column.
Public Class Table
    Inherits Entity
    Friend ReadOnly Grid As New List(Of List(Of Cell)) From {New List(Of Cell) From {New Cell()}}
    Public ReadOnly Property Rows As New TableParts(Of Row) From {New Row With {.Height = 1}}
    Public ReadOnly Property Columns As New TableParts(Of Column) From {New Column With {.Width = 1}}
    Friend ReadOnly MergedRanges As New List(Of CellRange)
    Public Position As Point3d
    Public ReadOnly Property Cells As CellRange
        Get
            Return CellRange.Create(Me, 0, 0, Rows.Count - 1, Columns.Count - 1)
        End Get
    End Property
    Public Sub InsertRows(at As Integer, height As Double, count As Integer)
        If at < 0 OrElse at > Rows.Count Then Throw New ArgumentOutOfRangeException(NameOf(at))
        For i = 1 To count
            Rows.Insert(at, New Row With {.Height = height})
            Grid.Insert(at, Enumerable.Range(0, Columns.Count).Select(Function(c) New Cell()).ToList())
        Next
    End Sub
    Public Sub InsertColumns(at As Integer, width As Double, count As Integer)
        If at < 0 OrElse at > Columns.Count Then Throw New ArgumentOutOfRangeException(NameOf(at))
        For i = 1 To count
            Columns.Insert(at, New Column With {.Width = width})
            Grid.ForEach(Sub(r) r.Insert(at, New Cell()))
        Next
    End Sub
    ' The new columns take the width and the cells' text heights of column inheritFrom.
    Public Sub InsertColumnsAndInherit(at As Integer, inheritFrom As Integer, count As Integer)
        Dim heights = Grid.Select(Function(r) r(inheritFrom).TextHeight).ToList()
        InsertColumns(at, Columns(inheritFrom).Width, count)
        For r = 0 To Grid.Count - 1
            For c = at To at + count - 1
                Grid(r)(c).TextHeight = heights(r)
            Next
        Next
    End Sub
    Public Sub MergeCells(range As CellRange)
        MergedRanges.Add(range)
    End Sub
End Class

' The setters only store their values in Settings.
Public Class TableStyle
    Inherits DBObject
    Public ReadOnly Property Settings As New Dictionary(Of String, Object)
    Public Sub SetMargin(margin As CellMargins, value As Double, cellStyle As String)
        Settings($"Margin {margin} {cellStyle}") = value
    End Sub
    Public Sub SetDataType(dataType As DataType, unitType As UnitType, rowType As RowType)
        Settings($"DataType {rowType}") = dataType : Settings($"UnitType {rowType}") = unitType
    End Sub
    Public Sub SetAlignment(alignment As CellAlignment, rowType As RowType)
        Settings($"Alignment {rowType}") = alignment
    End Sub
    Public Sub SetTextStyle(textStyle As ObjectId, rowType As RowType)
        Settings($"TextStyle {rowType}") = textStyle
    End Sub
    Public Sub SetTextHeight(height As Double, rowType As RowType)
        Settings($"TextHeight {rowType}") = height
    End Sub
End Class
End Namespace
