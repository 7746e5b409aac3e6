Imports Xunit

''' <summary>Loading the plug-in starts or counts down the trial, and the check holds.</summary>
Public Class LoadTests
    Private Const Point = "DRAVIRIO-COORDEX2_POINT"

    <Fact>
    Public Sub FirstStartBeginsThirtyDayTrialAndCommandsRun()
        CadSession.NewMachine()
        Dim s As New CadSession({Point, "", "1,2", "", "LIST", "QUIT"})
        Assert.Contains("CoordinateExtractor2 will be valid for 30 days", s.Dialogs)
        Assert.Equal({"1 KT KT 1,2,0 1,1,1"}, s.Markers())
        ' A later start on the same day counts no day.
        Assert.Contains("CoordinateExtractor2 will be valid for 30 days", New CadSession({"QUIT"}).Dialogs)
    End Sub

    <Fact>
    Public Sub LastRunFiveDaysAgoLeavesTwentyFive()
        CadSession.NewMachine()
        Dim first As New CadSession({"QUIT"})
        CadSession.SetTrial(Date.Today.AddDays(-5), 30)
        Assert.Contains("CoordinateExtractor2 will be valid for 25 days", New CadSession({"QUIT"}).Dialogs)
        ' The registry now holds 25 days from today, so the next start says the same.
        Assert.Contains("CoordinateExtractor2 will be valid for 25 days", New CadSession({"QUIT"}).Dialogs)
    End Sub

    ''' <summary>Each way the check fails leaves every command doing nothing.</summary>
    <Theory>
    <InlineData("expired", "CoordinateExtractor2 trial has expired, enter your Licence Key")>
    <InlineData("reinstalled", "CoordinateExtractor2 security error")>
    <InlineData("not installed", "Initializing error")>
    Public Sub FailedCheckStopsCommands(machine As String, message As String)
        CadSession.NewMachine(install:=machine <> "not installed")
        If machine <> "not installed" Then
            Dim first As New CadSession({"QUIT"})
            If machine = "expired" Then CadSession.SetTrial(Date.Today.AddDays(-31), 30)
            ' Removing the plug-in's key leaves the trial marker, so no new trial starts.
            If machine = "reinstalled" Then Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\" & myCommands.programKey & "\" & myCommands.sAppName)
        End If
        Dim s As New CadSession({Point, "", "1,2", "", "LIST", "QUIT"},
                                Sub(f) If CadSession.Find(Of TextBox)(f).Any() Then CadSession.Accept(f, "wrong-key") Else f.Close())
        Assert.Contains(s.Dialogs, Function(d) d.Contains(message))
        If machine = "expired" Then Assert.Contains("Invalid License Key", s.Dialogs)
        Assert.DoesNotContain(s.Dialogs, Function(d) d.Contains("will be valid for"))
        Assert.Empty(s.Markers())
    End Sub
End Class
