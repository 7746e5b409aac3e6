' Stand-in for the CAD program (AutoCAD / BricsCAD), not the real API: the console that loads the plug-in and runs commands.
Imports System.Globalization
Imports System.Reflection
#If BRX Then
Imports Bricscad.ApplicationServices
Imports Bricscad.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
#Else
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
#End If

Namespace CadStandIn
' One console's input and output. Input lines are read on a background thread; while the calling thread
' waits for one, it keeps WinForms events going.
Friend Class Session
    Private ReadOnly output As IO.TextWriter
    Private ReadOnly lines As New Concurrent.BlockingCollection(Of String)
    Private atLineStart As Boolean = True, pumping As Boolean = True

    Friend Sub New(input As IO.TextReader, output As IO.TextWriter)
        Me.output = output
        Dim reader As New Threading.Thread(
            Sub()
                Try
                    Dim l = input.ReadLine()
                    While l IsNot Nothing
                        lines.Add(l)
                        l = input.ReadLine()
                    End While
                Catch
                Finally
                    lines.CompleteAdding()
                End Try
            End Sub) With {.IsBackground = True}
        reader.Start()
    End Sub

    ' The next input line, or Nothing at the end of input.
    Friend Function ReadLine() As String
        Dim l As String = Nothing
        Do
            If pumping Then
                Try
                    Global.System.Windows.Forms.Application.DoEvents()
                Catch
                    pumping = False ' no display: no dialogs either
                End Try
            End If
            If lines.TryTake(l, 15) Then Return l
        Loop Until lines.IsCompleted
        Return Nothing
    End Function

    Friend Sub Write(text As String)
        If String.IsNullOrEmpty(text) Then Return
        output.Write(text)
        atLineStart = text.EndsWith(vbLf)
    End Sub

    ' Writes the prompt and reads a line, trimmed; Nothing for ESC (any case) or the end of input.
    Friend Function Ask(prompt As String) As String
        Write(prompt)
        Dim l = ReadLine()?.Trim()
        Return If(String.Equals(l, "ESC", StringComparison.OrdinalIgnoreCase), Nothing, l)
    End Function

    ' Ends the current output line unless it is empty.
    Friend Sub StartLine()
        If Not atLineStart Then output.WriteLine()
        atLineStart = True
    End Sub

    ' Writes text as a line of its own.
    Friend Sub Line(text As String)
        StartLine()
        output.WriteLine(text)
    End Sub
End Class

Public Class Host
    ' The console and drawing of the Run going on in this thread.
    <ThreadStatic> Friend Shared ActiveDocument As Document, ActiveSession As Session

    ' "x,y" or "x,y,z", invariant culture.
    Friend Shared Function TryParsePoint(text As String, ByRef p As Point3d) As Boolean
        Dim parts = text.Split(","c), v(2) As Double
        If parts.Length < 2 OrElse parts.Length > 3 Then Return False
        For i = 0 To parts.Length - 1
            If Not Double.TryParse(parts(i).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, v(i)) Then Return False
        Next
        p = New Point3d(v(0), v(1), v(2))
        Return True
    End Function

    Private Shared Function Num(p As Point3d) As String
        Return String.Join(",", {p.X, p.Y, p.Z}.Select(Function(d) d.ToString(CultureInfo.InvariantCulture)))
    End Function

    Private Shared Function Inner(ex As Exception) As String
        Return If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex).Message
    End Function

    ' Starts a new empty drawing, loads the plug-in and calls Initialize, runs the commands read from input
    ' until QUIT or the end of input, then calls Terminate.
    Public Shared Sub Run(pluginPath As String, input As IO.TextReader, output As IO.TextWriter)
        Dim console As New Session(input, output)
        ActiveSession = console
        ActiveDocument = New Document(New Database(), console)
        RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveSelf
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveSelf
        Dim types As Type()
        Try
            types = Assembly.LoadFrom(pluginPath).GetTypes()
        Catch ex As ReflectionTypeLoadException
            types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try

        Dim apps As New List(Of IExtensionApplication)
        For Each t In types.Where(Function(x) x.IsClass AndAlso Not x.IsAbstract AndAlso GetType(IExtensionApplication).IsAssignableFrom(x))
            Try
                apps.Add(CType(Activator.CreateInstance(t), IExtensionApplication))
                apps.Last().Initialize()
            Catch ex As Exception
                console.Line(Inner(ex))
            End Try
        Next
        Dim commands As New Dictionary(Of String, Action)(StringComparer.OrdinalIgnoreCase) From {
            {"PLINE", Sub() Pline(console)}, {"LIST", Sub() List(console)}}
        Dim instances As New Dictionary(Of Type, Object) ' one per class that declares commands
        For Each t In types
            For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                    commands(a.GlobalName) =
                        Sub()
                            If Not m.IsStatic AndAlso Not instances.ContainsKey(t) Then instances(t) = Activator.CreateInstance(t)
                            m.Invoke(If(m.IsStatic, Nothing, instances(t)), Nothing)
                        End Sub
                Next
            Next
        Next

        Try
            Do
                console.StartLine()
                console.Write("Command: ")
                Dim name = console.ReadLine()?.Trim()
                If name Is Nothing OrElse name.Equals("QUIT", StringComparison.OrdinalIgnoreCase) Then Exit Do
                Try
                    If commands.ContainsKey(name) Then
                        commands(name)()
                    ElseIf name <> "" Then
                        console.Line("Unknown command")
                    End If
                Catch ex As Exception
                    console.Line(Inner(ex))
                End Try
            Loop
        Finally
            For Each app In apps
                Try
                    app.Terminate()
                Catch ex As Exception
                    console.Line(Inner(ex))
                End Try
            Next
            output.Flush()
        End Try
    End Sub

    ' The plug-in refers to this assembly by name: give it the loaded one.
    Private Shared Function ResolveSelf(sender As Object, e As ResolveEventArgs) As Assembly
        Dim self = GetType(Host).Assembly
        Return If(New AssemblyName(e.Name).Name = self.GetName().Name, self, Nothing)
    End Function

    ' Vertex lines "x,y" until an empty line: a lightweight polyline in model space on the current layer.
    Private Shared Sub Pline(console As Session)
        Dim pts As New List(Of Point3d), p As Point3d
        Do
            Dim line = console.Ask(vbLf & If(pts.Count = 0, "Specify start point: ", "Specify next point or <Enter to end>: "))
            If line Is Nothing Then
                console.Line("*Cancel*")
                Return
            End If
            If line = "" Then Exit Do
            If TryParsePoint(line, p) Then pts.Add(p) Else console.Line("Invalid point.")
        Loop
        If pts.Count < 2 Then
            console.Line("A polyline needs at least 2 vertices.")
            Return
        End If
        Dim pl As New Polyline With {.Elevation = pts(0).Z}
        pl.SetDatabaseDefaults()
        pl.Vertices.AddRange(pts)
        ActiveDocument.Database.ModelSpace.AppendEntity(pl)
        console.Line("Polyline handle: " & pl.Handle)
    End Sub

    ' Every model-space entity: a header line, then its attributes, vertices or table rows.
    Private Shared Sub List(console As Session)
        For Each ent In ActiveDocument.Database.ModelSpace.Entities
            Dim head = ent.GetType().Name & " " & ent.Handle & " layer=" & ent.Layer
            If TypeOf ent Is BlockReference Then
                Dim br As BlockReference = ent, s = br.ScaleFactors
                console.Line(head & " block=" & br.Name & " position=" & Num(br.Position) & " scale=" & Num(New Point3d(s.X, s.Y, s.Z)))
                For Each a In br.AttributeCollection.Items
                    console.Line("  " & a.Tag & "=" & a.TextString)
                Next
            ElseIf TypeOf ent Is Polyline Then
                Dim pl As Polyline = ent
                console.Line(head)
                For i = 0 To pl.NumberOfVertices - 1
                    console.Line("  vertex " & Num(pl.GetPoint3dAt(i)))
                Next
            ElseIf TypeOf ent Is Table Then
                Dim t As Table = ent
                console.Line(head & " position=" & Num(t.Position) & " rows=" & t.Rows.Count & " columns=" & t.Columns.Count)
                For r = 0 To t.Rows.Count - 1
                    console.Line("  row " & r & ": " & String.Join("|", t.Grid(r).Select(Function(c) c.TextString)))
                Next
            Else
                console.Line(head)
            End If
        Next
    End Sub
End Class

Module Program
    <STAThread>
    Sub Main(args As String())
        Dim stdout As New IO.StreamWriter(Console.OpenStandardOutput(), New Text.UTF8Encoding(False)) With {.AutoFlush = True}
        Host.Run(args(0), Console.In, stdout)
    End Sub
End Module
End Namespace
