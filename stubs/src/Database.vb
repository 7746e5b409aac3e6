' Stand-in for the CAD program (AutoCAD / BricsCAD), not the real API: the drawing database.
#If BRX Then
Imports Bricscad.Runtime
Imports Teigha.Colors
Namespace Teigha.DatabaseServices
#Else
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Namespace Autodesk.AutoCAD.DatabaseServices
#End If
Public Enum OpenMode : ForRead = 0 : ForWrite = 1 : End Enum
Public Enum LineWeight : ByLineWeightDefault = -3 : ByBlock = -2 : ByLayer = -1 : End Enum
Public Enum DxfCode : [Operator] = -4 : BlockName = 2 : LayerName = 8 : End Enum

' Null by default. ObjectClass.Name is "AcDb" & the type name ("AcDbPolyline").
Public Structure ObjectId
    Friend ReadOnly Obj As DBObject
    Friend Sub New(o As DBObject)
        Obj = o
    End Sub
    Public Shared ReadOnly Property Null As ObjectId = New ObjectId()
    Public ReadOnly Property IsNull As Boolean
        Get
            Return Obj Is Nothing
        End Get
    End Property
    Public ReadOnly Property ObjectClass As RXClass
        Get
            Return If(Obj Is Nothing, Nothing, New RXClass("AcDb" & Obj.GetType().Name))
        End Get
    End Property
End Structure

' Changes apply at once: opening, closing and disposing do nothing.
Public MustInherit Class DBObject
    Implements IDisposable
    Friend Db As Database, Owner As DBObject, Hnd As Long
    Public ReadOnly Property ObjectId As ObjectId
        Get
            Return If(Db Is Nothing, ObjectId.Null, New ObjectId(Me))
        End Get
    End Property
    ' Hexadecimal, upper case; "0" until the object is in a database.
    Public ReadOnly Property Handle As String
        Get
            Return Hnd.ToString("X")
        End Get
    End Property
    Public Sub UpgradeOpen()
    End Sub
    Public Sub DowngradeOpen()
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
    ' Gives the object, and what it holds, an id and a handle in database d.
    Friend Overridable Sub MakeResident(d As Database)
        If Db IsNot Nothing Then Return
        Db = d : Hnd = d.Objects.Count + 1 : d.Objects(Hnd) = Me
    End Sub
    ' Takes child in: it joins this object's database, if any.
    Friend Function Adopt(child As DBObject) As ObjectId
        child.Owner = Me
        If Db IsNot Nothing Then child.MakeResident(Db)
        Return child.ObjectId
    End Function
End Class

Public Class Database
    Friend ReadOnly Objects As New Dictionary(Of Long, DBObject)
    Private ReadOnly layers As New LayerTable, linetypes As New LinetypeTable
    Friend ReadOnly ModelSpace As New BlockTableRecord With {.Name = "*Model_Space"}
    Public ReadOnly Property LayerTableId As ObjectId
    Public ReadOnly Property LinetypeTableId As ObjectId
    Public ReadOnly Property BlockTableId As ObjectId
    Public ReadOnly Property TextStyleTableId As ObjectId
    Public ReadOnly Property TableStyleDictionaryId As ObjectId
    Public ReadOnly Property CurrentSpaceId As ObjectId
    Public ReadOnly Property TransactionManager As New TransactionManager
    Public Clayer, Celtype, Tablestyle As ObjectId
    Public Celweight As LineWeight = LineWeight.ByLayer, Cecolor As Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)

    Public Sub New()
        Dim blocks As New BlockTable, styles As New TextStyleTable, dict As New DBDictionary
        For Each o As DBObject In New DBObject() {layers, linetypes, blocks, styles, dict}
            o.MakeResident(Me)
        Next
        _LayerTableId = layers.ObjectId : _LinetypeTableId = linetypes.ObjectId : _BlockTableId = blocks.ObjectId
        _TextStyleTableId = styles.ObjectId : _TableStyleDictionaryId = dict.ObjectId
        Celtype = linetypes.Add(New LinetypeTableRecord With {.Name = "ByLayer"})
        linetypes.Add(New LinetypeTableRecord With {.Name = "ByBlock"})
        Dim continuous = linetypes.Add(New LinetypeTableRecord With {.Name = "Continuous"})
        Clayer = layers.Add(New LayerTableRecord With {.Name = "0", .LinetypeObjectId = continuous})
        styles.Add(New TextStyleTableRecord With {.Name = "Standard"})
        CurrentSpaceId = blocks.Add(ModelSpace)
        blocks.Add(New BlockTableRecord With {.Name = "*Paper_Space"})
    End Sub

    ' Looks for "*NAME," in the file (a path, or relative to the current folder); a missing file or name throws.
    Public Sub LoadLineTypeFile(name As String, fileName As String)
        If Not IO.File.Exists(fileName) Then Throw New IO.FileNotFoundException("eFileNotFound", fileName)
        For Each line In IO.File.ReadAllLines(fileName)
            If line.StartsWith("*") AndAlso line.Substring(1).Split(","c)(0).Trim().Equals(name, StringComparison.OrdinalIgnoreCase) Then
                If Not linetypes.Has(name) Then linetypes.Add(New LinetypeTableRecord With {.Name = name})
                Return
            End If
        Next
        Throw New KeyNotFoundException("eUndefinedLineType: " & name)
    End Sub
End Class

Public NotInheritable Class HostApplicationServices
    ' The active document's database.
    Public Shared ReadOnly Property WorkingDatabase As Database
        Get
            Return Global.CadStandIn.Host.ActiveDocument?.Database
        End Get
    End Property
End Class

Public Class TransactionManager
    Public Function StartTransaction() As Transaction
        Return New Transaction()
    End Function
End Class

Public Class Transaction
    Implements IDisposable
    Public Function GetObject(id As ObjectId, mode As OpenMode, Optional openErased As Boolean = False) As DBObject
        If id.IsNull Then Throw New ArgumentNullException(NameOf(id), "eNullObjectId")
        Return id.Obj
    End Function
    Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
    End Sub
    Public Sub Commit()
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public MustInherit Class SymbolTableRecord
    Inherits DBObject
    Public Name As String = ""
End Class

Public Class LayerTableRecord
    Inherits SymbolTableRecord
    Public Color As Color = Color.FromColorIndex(ColorMethod.ByAci, 7), LineWeight As LineWeight = LineWeight.ByLineWeightDefault
    Public LinetypeObjectId As ObjectId
End Class

Public Class LinetypeTableRecord : Inherits SymbolTableRecord : End Class
Public Class TextStyleTableRecord : Inherits SymbolTableRecord : End Class

' A block definition, or model / paper space: its entities in order.
Public Class BlockTableRecord
    Inherits SymbolTableRecord
    Implements IEnumerable
    Friend ReadOnly Entities As New List(Of Entity)
    Public Function AppendEntity(ent As Entity) As ObjectId
        If ent.Owner IsNot Nothing Then Throw New InvalidOperationException("eAlreadyInDb")
        Entities.Add(ent)
        Return Adopt(ent)
    End Function
    Friend Overrides Sub MakeResident(d As Database)
        MyBase.MakeResident(d)
        Entities.ForEach(Sub(e) e.MakeResident(d))
    End Sub
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Entities.Select(Function(e) e.ObjectId).ToList().GetEnumerator()
    End Function
End Class

' Records by name, case-insensitive.
Public MustInherit Class SymbolTable
    Inherits DBObject
    Private ReadOnly records As New List(Of SymbolTableRecord)
    Private Function Find(name As String) As SymbolTableRecord
        Return records.Find(Function(r) String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function
    Public Function Has(name As String) As Boolean
        Return Find(name) IsNot Nothing
    End Function
    Public Function Add(record As SymbolTableRecord) As ObjectId
        If String.IsNullOrEmpty(record.Name) OrElse Has(record.Name) Then Throw New ArgumentException("eDuplicateRecordName: " & record.Name)
        records.Add(record)
        Return Adopt(record)
    End Function
    Default Public ReadOnly Property Item(name As String) As ObjectId
        Get
            Dim r = Find(name)
            If r Is Nothing Then Throw New KeyNotFoundException("eKeyNotFound: " & name)
            Return r.ObjectId
        End Get
    End Property
End Class

Public Class LayerTable : Inherits SymbolTable : End Class
Public Class LinetypeTable : Inherits SymbolTable : End Class
Public Class BlockTable : Inherits SymbolTable : End Class
Public Class TextStyleTable : Inherits SymbolTable : End Class

' Objects by name, case-insensitive.
Public Class DBDictionary
    Inherits DBObject
    Private ReadOnly items As New Dictionary(Of String, DBObject)(StringComparer.OrdinalIgnoreCase)
    Public Function GetAt(name As String) As ObjectId
        If Not items.ContainsKey(name) Then Throw New KeyNotFoundException("eKeyNotFound: " & name)
        Return items(name).ObjectId
    End Function
    Public Function SetAt(name As String, value As DBObject) As ObjectId
        items(name) = value
        Return Adopt(value)
    End Function
End Class

Public Class TypedValue
    Public ReadOnly Property TypeCode As Integer
    Public ReadOnly Property Value As Object
    Public Sub New(typeCode As Integer, value As Object)
        Me.TypeCode = typeCode : Me.Value = value
    End Sub
End Class
End Namespace
