' Stand-in for the CAD program (AutoCAD / BricsCAD), not the real API: the command line editor and selection.
Imports System.Globalization
#If BRX Then
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Namespace Bricscad.EditorInput
#Else
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Namespace Autodesk.AutoCAD.EditorInput
#End If
Public Enum PromptStatus : [Error] = -5001 : Cancel = -5002 : None = 5000 : OK = 5100 : End Enum

' Setting DefaultValue (string or integer options) marks the default as set: UseDefaultValue.
Public MustInherit Class PromptOptions
    Public Message As String, AllowNone, UseDefaultValue As Boolean
    Public ReadOnly Keywords As New List(Of String)
    Friend DefaultText As String
    Protected Sub New(message As String)
        Me.Message = message
    End Sub
End Class

Public Class PromptStringOptions : Inherits PromptOptions
    Public AllowSpaces As Boolean
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Property DefaultValue As String
        Get
            Return DefaultText
        End Get
        Set(value As String)
            DefaultText = value : UseDefaultValue = True
        End Set
    End Property
End Class

Public Class PromptIntegerOptions : Inherits PromptOptions
    Public AllowNegative As Boolean = True, AllowZero As Boolean = True
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Property DefaultValue As Integer
        Get
            Return CInt(DefaultText)
        End Get
        Set(value As Integer)
            DefaultText = value.ToString(CultureInfo.InvariantCulture) : UseDefaultValue = True
        End Set
    End Property
End Class

Public Class PromptPointOptions : Inherits PromptOptions
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class PromptEntityOptions : Inherits PromptOptions
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class PromptKeywordOptions : Inherits PromptOptions
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class PromptSelectionOptions
    Public MessageForAdding As String, AllowDuplicates, AllowSubSelections As Boolean
End Class

Public Class PromptResult
    Public ReadOnly Property Status As PromptStatus
    Public ReadOnly Property StringResult As String
    Friend Sub New(status As PromptStatus, Optional text As String = Nothing)
        Me.Status = status : StringResult = text
    End Sub
End Class

Public Class PromptPointResult
    Inherits PromptResult
    Public ReadOnly Property Value As Point3d
    Friend Sub New(status As PromptStatus, Optional value As Point3d = Nothing)
        MyBase.New(status) : Me.Value = value
    End Sub
End Class

Public Class PromptEntityResult
    Inherits PromptResult
    Public ReadOnly Property ObjectId As ObjectId
    Friend Sub New(status As PromptStatus, Optional id As ObjectId = Nothing)
        MyBase.New(status) : ObjectId = id
    End Sub
End Class

Public Class PromptIntegerResult
    Inherits PromptResult
    Public ReadOnly Property Value As Integer
    Friend Sub New(status As PromptStatus, Optional value As Integer = 0)
        MyBase.New(status) : Me.Value = value
    End Sub
End Class

Public Class PromptSelectionResult
    Public ReadOnly Property Status As PromptStatus
    Public ReadOnly Property Value As SelectionSet
    Friend Sub New(ids As List(Of ObjectId), Optional cancelled As Boolean = False)
        Status = If(cancelled, PromptStatus.Cancel, If(ids.Count = 0, PromptStatus.Error, PromptStatus.OK))
        If ids.Count > 0 Then Value = New SelectionSet(ids.Select(Function(i) New SelectedObject(i)))
    End Sub
End Class

Public Class SelectedObject
    Public ReadOnly Property ObjectId As ObjectId
    Friend Sub New(id As ObjectId)
        ObjectId = id
    End Sub
End Class

Public Class SelectionSet
    Inherits ObjectModel.ReadOnlyCollection(Of SelectedObject)
    Friend Sub New(items As IEnumerable(Of SelectedObject))
        MyBase.New(items.ToList())
    End Sub
End Class

' A plain list ANDs its entries; operator entries (-4) "<AND" ... "AND>", "<OR" ... "OR>", "<NOT" ... "NOT>"
' group them. Tests: block name (2) and layer (8), case-insensitive, no wildcards; other codes match nothing.
Public Class SelectionFilter
    Private ReadOnly values As TypedValue()
    Public Sub New(values As TypedValue())
        Me.values = values
    End Sub
    Friend Function Matches(ent As Entity) As Boolean
        Return Group(ent, 0, "AND")
    End Function
    Private Function Group(ent As Entity, ByRef i As Integer, op As String) As Boolean
        Dim results As New List(Of Boolean)
        While i < values.Length
            Dim tv = values(i)
            i += 1
            Dim v = CStr(tv.Value)
            If tv.TypeCode <> -4 Then
                Dim name = If(tv.TypeCode = 8, ent.Layer, If(tv.TypeCode = 2, TryCast(ent, BlockReference)?.Name, Nothing))
                results.Add(name IsNot Nothing AndAlso name.Equals(v, StringComparison.OrdinalIgnoreCase))
            ElseIf v.StartsWith("<") Then
                results.Add(Group(ent, i, v.Substring(1).Trim().ToUpperInvariant()))
            Else
                Exit While
            End If
        End While
        If op = "OR" Then Return results.Contains(True)
        Return results.All(Function(b) b) Xor op = "NOT"
    End Function
End Class

' Prompts: the message, " [kw1/kw2]", " <default>", ": "; then one line is read. Empty line: the default
' where one is set, else None. ESC or end of input: Cancel. Bad input asks again.
Public Class Editor
    Private ReadOnly console As Global.CadStandIn.Session
    Public ReadOnly Property Document As Document
    Friend Sub New(doc As Document, console As Global.CadStandIn.Session)
        Document = doc : Me.console = console
    End Sub

    Public Sub WriteMessage(message As String, ParamArray parameter As Object())
        console.Write(If(parameter.Length = 0, message, String.Format(message, parameter)))
    End Sub

    ' Asks until ok accepts the answer. Returns Nothing for Cancel, "" for None (Enter with no default).
    Private Function Ask(opts As PromptOptions, ok As Func(Of String, Boolean)) As String
        Dim p = opts.Message & If(opts.Keywords.Count > 0, " [" & String.Join("/", opts.Keywords) & "]", "")
        Dim def = If(opts.UseDefaultValue, opts.DefaultText, Nothing)
        If def IsNot Nothing Then p &= " <" & def & ">"
        Do
            Dim line = console.Ask(p & ": ")
            If line = "" AndAlso line IsNot Nothing AndAlso def IsNot Nothing Then line = def
            If String.IsNullOrEmpty(line) OrElse ok(line) Then Return line
            console.Line("Invalid input.")
        Loop
    End Function

    Private Shared Function Status(answer As String) As PromptStatus
        Return If(answer Is Nothing, PromptStatus.Cancel, If(answer = "", PromptStatus.None, PromptStatus.OK))
    End Function

    Public Function GetString(options As PromptStringOptions) As PromptResult
        Dim s = Ask(options, Function(t) True)
        Return New PromptResult(Status(s), s)
    End Function

    ' "x,y" or "x,y,z".
    Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
        Dim p As Point3d
        Dim st = Status(Ask(options, Function(t) Global.CadStandIn.Host.TryParsePoint(t, p)))
        Return New PromptPointResult(st, p)
    End Function

    ' Takes the (hexadecimal) handle of a model-space entity.
    Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
        Dim s = Ask(options, Function(t) FindEntity(t) IsNot Nothing)
        Return New PromptEntityResult(Status(s), If(Status(s) = PromptStatus.OK, FindEntity(s).ObjectId, Nothing))
    End Function

    Public Function GetInteger(options As PromptIntegerOptions) As PromptIntegerResult
        Dim n As Integer
        Dim st = Status(Ask(options, Function(t) Integer.TryParse(t, NumberStyles.Integer, CultureInfo.InvariantCulture, n) AndAlso
            (n >= 0 OrElse options.AllowNegative) AndAlso (n <> 0 OrElse options.AllowZero)))
        Return New PromptIntegerResult(st, If(st = PromptStatus.OK, n, 0))
    End Function

    ' A keyword or a unique start of one, any case; StringResult is the keyword as added.
    Public Function GetKeywords(options As PromptKeywordOptions) As PromptResult
        Dim s = Ask(options, Function(t) Keyword(options, t) IsNot Nothing)
        Return New PromptResult(Status(s), If(Status(s) = PromptStatus.OK, Keyword(options, s), s))
    End Function

    Private Shared Function Keyword(options As PromptOptions, text As String) As String
        Dim hit = options.Keywords.FindAll(Function(k) k.Equals(text, StringComparison.OrdinalIgnoreCase))
        If hit.Count = 0 Then hit = options.Keywords.FindAll(Function(k) k.StartsWith(text, StringComparison.OrdinalIgnoreCase))
        Return If(hit.Count = 1, hit(0), Nothing)
    End Function

    ' Reads handles separated by commas or spaces and keeps the model-space entities that match the filter.
    Public Function GetSelection(options As PromptSelectionOptions, Optional filter As SelectionFilter = Nothing) As PromptSelectionResult
        Dim line = console.Ask(If(String.IsNullOrEmpty(options?.MessageForAdding), vbLf & "Select objects", options.MessageForAdding) & ": ")
        If line Is Nothing Then Return New PromptSelectionResult(New List(Of ObjectId), True)
        Return New PromptSelectionResult(line.Split({","c, " "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries).
            Select(AddressOf FindEntity).Where(Function(e) e IsNot Nothing AndAlso (filter Is Nothing OrElse filter.Matches(e))).
            Select(Function(e) e.ObjectId).Distinct().ToList())
    End Function

    Public Function SelectAll(Optional filter As SelectionFilter = Nothing) As PromptSelectionResult
        Return New PromptSelectionResult(Document.Database.ModelSpace.Entities.
            Where(Function(e) filter Is Nothing OrElse filter.Matches(e)).Select(Function(e) e.ObjectId).ToList())
    End Function

    Private Function FindEntity(hexHandle As String) As Entity
        Dim h As Long, o As DBObject = Nothing
        If Long.TryParse(hexHandle, NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, h) Then Document.Database.Objects.TryGetValue(h, o)
        Return If(o IsNot Nothing AndAlso o.Owner Is Document.Database.ModelSpace, CType(o, Entity), Nothing)
    End Function
End Class
End Namespace
