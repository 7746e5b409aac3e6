' Stand-in for the CAD program (AutoCAD / BricsCAD), not the real API: runtime, application, documents, file dialog.
Imports WinForms = System.Windows.Forms
#If BRX Then
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Namespace Bricscad.Runtime
#Else
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Namespace Autodesk.AutoCAD.Runtime
#End If
Public Interface IExtensionApplication
    Sub Initialize()
    Sub Terminate()
End Interface

<Flags>
Public Enum CommandFlags : Modal = 0 : Transparent = 1 : UsePickSet = 2 : End Enum

<AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
Public NotInheritable Class CommandMethodAttribute
    Inherits Attribute
    Public ReadOnly Property GroupName As String
    Public ReadOnly Property GlobalName As String
    Public ReadOnly Property Flags As CommandFlags
    Public Sub New(groupName As String, globalName As String, flags As CommandFlags)
        Me.GroupName = groupName : Me.GlobalName = globalName : Me.Flags = flags
    End Sub
End Class

Public Class RXClass
    Public ReadOnly Property Name As String
    Friend Sub New(name As String)
        Me.Name = name
    End Sub
End Class
End Namespace

#If BRX Then
Namespace Bricscad.ApplicationServices
#Else
Namespace Autodesk.AutoCAD.ApplicationServices
#End If
Public Class Document
    Public ReadOnly Property Database As Database
    Public ReadOnly Property Editor As Editor
    Friend Sub New(db As Database, console As Global.CadStandIn.Session)
        Database = db : Editor = New Editor(Me, console)
    End Sub
End Class

Public Class DocumentCollection
    ' The document of the console running on this thread.
    Public ReadOnly Property MdiActiveDocument As Document
        Get
            Return Global.CadStandIn.Host.ActiveDocument
        End Get
    End Property
End Class

Public Class Application
    Inherits Core.Application
    Public Shared Function ShowModalDialog(form As WinForms.Form) As WinForms.DialogResult
        Return form.ShowDialog()
    End Function
    Public Shared Sub ShowModelessDialog(form As WinForms.Form)
        form.Show()
    End Sub
End Class

Namespace Core
    Public Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
    End Class
End Namespace
End Namespace

#If BRX Then
Namespace Bricscad.Windows
#Else
Namespace Autodesk.AutoCAD.Windows
#End If
' Asks for the file path on the command line; empty line, ESC or end of input: Cancel.
' A path without an extension gets "." & extension.
Public Class SaveFileDialog
    <Flags>
    Public Enum SaveFileDialogFlags : None = 0 : AllowAnyExtension = 1 : End Enum
    Private ReadOnly title, extension As String
    Public ReadOnly Property Filename As String
    Public Sub New(title As String, defaultName As String, extension As String, dialogName As String, flags As SaveFileDialogFlags)
        Me.title = title : Me.extension = extension
    End Sub
    Public Function ShowDialog() As WinForms.DialogResult
        Dim line = Global.CadStandIn.Host.ActiveSession.Ask(vbLf & title & ": ")
        If String.IsNullOrEmpty(line) Then Return WinForms.DialogResult.Cancel
        If IO.Path.GetExtension(line) = "" AndAlso Not String.IsNullOrEmpty(extension) Then line &= "." & extension
        _Filename = line
        Return WinForms.DialogResult.OK
    End Function
End Class
End Namespace
