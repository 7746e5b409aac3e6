Imports Xunit

''' <summary>The settings dialog, and the settings kept at unload.</summary>
Public Class SettingsTests
    <Fact>
    Public Sub OkIsUsedByNextCommandAndKeptAfterRestartCancelChangesNothing()
        CadSession.NewMachine()
        Dim shown As New List(Of String)
        ' The handler runs when the settings dialog opens: it records the layer box, then sets
        ' layer, block and scale and accepts.
        Dim s As New CadSession({"DRAVIRIO-COORDEX2_SETT", "DRAVIRIO-COORDEX2_POINT", "1", "0,0", "ESC", "LIST", "QUIT"},
            Sub(f)
                shown.Add(CadSession.Field(f, "LayerNameBox").Text)
                CadSession.Field(f, "LayerNameBox").Text = "PTS"
                CadSession.Field(f, "BlockNameBox").Text = "MK"
                CadSession.Field(f, "ScaleBox").Text = "2"
                CadSession.Accept(f)
            End Sub)
        ' The single scale value 2 is applied to all three axes.
        Assert.Equal({"1 PTS MK 0,0,0 2,2,2"}, s.Markers())
        ' The next start reads what Terminate saved.
        s = New CadSession({"DRAVIRIO-COORDEX2_SETT", "DRAVIRIO-COORDEX2_POINT", "2", "5,5", "ESC", "LIST", "QUIT"},
            Sub(f)
                shown.Add(CadSession.Field(f, "LayerNameBox").Text)
                CadSession.Field(f, "LayerNameBox").Text = "OTHER"
                ' Cancel must discard "OTHER", so the next marker still uses PTS, MK and scale 2.
                CType(CadSession.Field(f, "Cancel_Button"), Button).PerformClick()
            End Sub)
        ' The first dialog showed the default layer KT, and the second showed the saved PTS.
        Assert.Equal({"KT", "PTS"}, shown)
        Assert.Equal({"2 PTS MK 5,5,0 2,2,2"}, s.Markers())
    End Sub

    ''' <summary>Two starts of the stand-in program: the second reads the settings the first saved.</summary>
    <Fact>
    Public Sub NextProcessReadsWhatTerminateSaved()
        CadSession.NewMachine()
        For Each start In {1, 2}
            ' Both paths are quoted so that paths containing spaces reach the host as single
            ' arguments.
            Dim info As New ProcessStartInfo("mono", $"""{GetType(CadStandIn.Host).Assembly.Location}"" ""{GetType(myCommands).Assembly.Location}""") With {
                .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
            Using host = Process.Start(info)
                ' The empty line after the command leaves the number empty, which starts at 1, and
                ' the later empty line ends picking.
                host.StandardInput.Write("DRAVIRIO-COORDEX2_POINT" & vbLf & vbLf & "1,1" & vbLf & vbLf & "LIST" & vbLf & "QUIT" & vbLf)
                ' Closing input lets the host reach the end of its commands even if QUIT were not
                ' read.
                host.StandardInput.Close()
                ' Output is read before waiting, so a full output pipe cannot stall the host's
                ' exit.
                Dim output = host.StandardOutput.ReadToEndAsync()
                If Not host.WaitForExit(60000) Then host.Kill()
                ' Carriage returns are stripped so the match works with either line ending; both
                ' starts expect the defaults, since nothing was changed.
                Assert.Contains("layer=KT block=KT position=1,1,0 scale=1,1,1" & vbLf & "  NR=1", output.Result.Replace(vbCr, ""))
            End Using
        Next
    End Sub
End Class
