Imports Xunit

''' <summary>Jobs 2 and 6: the settings dialog, and the settings kept at unload.</summary>
Public Class SettingsTests
    <Fact>
    Public Sub OkIsUsedByNextCommandAndKeptAfterRestartCancelChangesNothing()
        CadSession.NewMachine()
        Dim shown As New List(Of String)
        Dim s As New CadSession({"DRAVIRIO-COORDEX2_SETT", "DRAVIRIO-COORDEX2_POINT", "1", "0,0", "ESC", "LIST", "QUIT"},
            Sub(f)
                shown.Add(CadSession.Field(f, "LayerNameBox").Text)
                CadSession.Field(f, "LayerNameBox").Text = "PTS"
                CadSession.Field(f, "BlockNameBox").Text = "MK"
                CadSession.Field(f, "ScaleBox").Text = "2"
                CadSession.Accept(f)
            End Sub)
        Assert.Equal({"1 PTS MK 0,0,0 2,2,2"}, s.Markers())
        ' The next process reads what Terminate saved.
        CadSession.Settings().Reload()
        s = New CadSession({"DRAVIRIO-COORDEX2_SETT", "DRAVIRIO-COORDEX2_POINT", "2", "5,5", "ESC", "LIST", "QUIT"},
            Sub(f)
                shown.Add(CadSession.Field(f, "LayerNameBox").Text)
                CadSession.Field(f, "LayerNameBox").Text = "OTHER"
                CType(CadSession.Field(f, "Cancel_Button"), Button).PerformClick()
            End Sub)
        Assert.Equal({"KT", "PTS"}, shown)
        Assert.Equal({"2 PTS MK 5,5,0 2,2,2"}, s.Markers())
    End Sub
End Class
