Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One session of the CAD stand-in in this process, with the part's PelroNor.dll loaded as the
''' host loads it. Each input line is answered in turn; a "{Type}" in a line is replaced by the
''' handle of the last object of that type that the session printed. Dialogs are answered by
''' <c>answer</c>, or closed; the text of every dialog and notice is kept in <c>Dialogs</c>.
''' </summary>
Public Class CadSession
    Public ReadOnly Output As String
    Public ReadOnly Dialogs As New List(Of String)

    Public Sub New(lines As String(), Optional answer As Action(Of Form) = Nothing)
        Dim text As New StringWriter()
        Dim out As TextWriter = TextWriter.Synchronized(text)
        Dim handled As New HashSet(Of Form)
        Dim watcher As New Timer With {.Interval = 50}
        AddHandler watcher.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If f.Name <> "Pranesimas" AndAlso handled.Add(f) Then
                        Dialogs.Add(TextOf(f))
                        If answer Is Nothing Then f.Close() Else answer(f)
                    End If
                Next
            End Sub
        watcher.Start()
        Try
            ' A new process reads the settings that the last one saved.
            Settings().Reload()
            CadStandIn.Host.Run(GetType(myCommands).Assembly.Location, New ScriptReader(lines, out, text), out)
        Finally
            watcher.Dispose()
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                Dialogs.Add(TextOf(f))
                f.Close()
            Next
        End Try
        Output = text.ToString()
    End Sub

    ''' <summary>
    ''' A new machine: the plug-in's trial keys removed, the install step done again, the settings
    ''' back at their defaults, and the plug-in's state as a new process has it.
    ''' </summary>
    Public Shared Sub NewMachine(Optional install As Boolean = True)
        Registry.CurrentUser.DeleteSubKeyTree("Software\" & myCommands.programKey, False)
        Registry.CurrentUser.DeleteSubKeyTree("System\RxC", False)
        If install Then Registry.CurrentUser.CreateSubKey("Software\" & myCommands.programKey).Close()
        Settings().Reset()
        myCommands.ProgramActive = True
    End Sub

    ''' <summary>The plug-in's My.Settings.</summary>
    Public Shared Function Settings() As ApplicationSettingsBase
        Return GetType(myCommands).Assembly.GetType("PelroNor.My.MySettings").GetProperty("Default").GetValue(Nothing)
    End Function

    ''' <summary>Writes the trial's last run and days left as the plug-in writes them.</summary>
    Public Shared Sub SetTrial(lastRun As Date, daysLeft As Integer)
        Dim licence As Type = GetType(myCommands).Assembly.GetType("PelroNor.Licencijavimas")
        Dim trial = Function(value As String) licence.GetMethod("encrypt").Invoke(Nothing, {value, licence.GetMethod("TrialKey").Invoke(Nothing, Nothing), licence.GetMethod("TrialIV").Invoke(Nothing, Nothing)})
        Using appKey = Registry.CurrentUser.OpenSubKey("Software\" & myCommands.programKey & "\" & myCommands.sAppName, True)
            appKey.SetValue("P1", trial(CStr(lastRun)))
            appKey.SetValue("P2", trial(CStr(daysLeft)))
        End Using
    End Sub

    ''' <summary>Types <c>text</c> into the dialog's first text box, if any, and presses OK.</summary>
    Public Shared Sub Accept(f As Form, Optional text As String = Nothing)
        If text IsNot Nothing Then Find(Of TextBox)(f).First().Text = text
        Find(Of Button)(f).First(Function(b) b.Text = "OK").PerformClick()
    End Sub

    Public Shared Function Find(Of T As Control)(parent As Control) As IEnumerable(Of T)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) If(TypeOf c Is T, {CType(c, T)}, Find(Of T)(c)))
    End Function

    Public Shared Function Field(f As Form, name As String) As Control
        Return f.Controls.Find(name, True).Single()
    End Function

    ''' <summary>
    ''' Each block reference that LIST printed, as "NR layer block position scale", e.g.
    ''' "A12 KT KT 10,20,0 1,1,1".
    ''' </summary>
    Public Function Markers() As String()
        Return Regex.Matches(Output, "(?m)^BlockReference \w+ layer=(\S*) block=(\S*) position=(\S*) scale=(\S*)\r?\n  NR=(.*?)\r?$").
            Cast(Of Match).Select(Function(m) String.Join(" ", m.Groups(5).Value, m.Groups(1).Value, m.Groups(2).Value, m.Groups(3).Value, m.Groups(4).Value)).ToArray()
    End Function

    ''' <summary>The rows of the last table that LIST printed, each as its cells joined by "|".</summary>
    Public Function TableRows() As String()
        Dim table = Output.Substring(Output.LastIndexOf(vbLf & "Table "))
        Return Regex.Matches(table, "(?m)^  row \d+: (.*?)\r?$").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Shared Function TextOf(f As Form) As String
        Dim message = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If message IsNot Nothing Then Return message.GetValue(f)
        Dim labels = Find(Of Label)(f).Select(Function(l) l.Text)
        Return If(f.Name = "Pranesimas", Field(f, "Message").Text, String.Join(vbLf, {f.Text}.Concat(labels)))
    End Function

    ''' <summary>
    ''' Hands the host one line at a time; a line with "{Type}" waits until the session has printed
    ''' a handle of that type.
    ''' </summary>
    Private Class ScriptReader
        Inherits TextReader
        Private ReadOnly lines As Queue(Of String)
        Private ReadOnly out As TextWriter
        Private ReadOnly text As StringWriter

        Public Sub New(lines As String(), out As TextWriter, text As StringWriter)
            Me.lines = New Queue(Of String)(lines)
            Me.out = out
            Me.text = text
        End Sub

        Public Overrides Function ReadLine() As String
            If lines.Count = 0 Then Return Nothing
            Dim line = lines.Dequeue()
            Dim wanted = Regex.Match(line, "\{(\w+)\}")
            If Not wanted.Success Then Return line
            Dim deadline = Date.Now.AddSeconds(20)
            Do
                Dim printed As String
                SyncLock out
                    printed = text.ToString()
                End SyncLock
                Dim found = Regex.Matches(printed, "(?m)^" & wanted.Groups(1).Value & "(?: handle:)? ([0-9A-Fa-f]+)")
                If found.Count > 0 Then Return line.Replace(wanted.Value, found(found.Count - 1).Groups(1).Value)
                Threading.Thread.Sleep(20)
            Loop While Date.Now < deadline
            Return "ESC"
        End Function
    End Class
End Class
