Imports System.IO
Imports Xunit

''' <summary>The markers on the marker layer go to a GSI16 or text file and to a table.</summary>
Public Class ExportTests
    Private Const Point = "DRAVIRIO-COORDEX2_POINT"
    Private Const Export = "DRAVIRIO-COORDEX2_EX"

    ''' <summary>
    ''' Markers 10, 2 and B1 (below zero in X and Z) on the marker layer, and 99 on another layer,
    ''' placed through the settings dialog as a user would.
    ''' </summary>
    Private Shared Function Drawing() As String()
        Return {Point, "10", "100.12345,200.5678,1.25", "ESC", Point, "2", "300,400", "ESC", Point, "B", "-5,6,-7", "ESC",
                "DRAVIRIO-COORDEX2_SETT", Point, "99", "9,9", "ESC", "DRAVIRIO-COORDEX2_SETT"}
    End Function

    Private Shared Function Session(answers As String(), Optional swapXY As Boolean = False) As CadSession
        Dim layers As New Queue(Of String)(New String() {"OTHER", "KT"})
        Return New CadSession(Drawing().Concat({Export}).Concat(answers).Concat({"LIST", "QUIT"}).ToArray(),
            Sub(f)
                If f.Name <> "Settings" Then f.Close() : Return
                CadSession.Field(f, "LayerNameBox").Text = layers.Dequeue()
                CType(CadSession.Field(f, "GSI16SwapXYBox"), CheckBox).Checked = swapXY
                CadSession.Accept(f)
            End Sub)
    End Function

    ''' <summary>The file keeps decimal points where the culture writes decimal commas.</summary>
    <Fact>
    Public Sub TxtListsSortedPointsInColumnOrderWithAskedDecimals()
        CadSession.NewMachine()
        Dim file = Path.GetTempFileName()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Session({"3", "Txt", file, ""})
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.Equal("2,300,400,0" & vbCrLf & "10,100.123,200.568,1.25" & vbCrLf & "B1,-5,6,-7" & vbCrLf, IO.File.ReadAllText(file))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Gsi16WritesThousandthsWords(swapXY As Boolean)
        CadSession.NewMachine()
        Dim file = Path.GetTempFileName()
        Session({"2", "Gsi16", file, ""}, swapXY)
        Dim words = Function(x As String, y As String) " 81...0" & If(swapXY, y & " 82...0" & x, x & " 82...0" & y) & " 83...0"
        Assert.Equal({"*11....+0000000000000002" & words("+0000000000300000", "+0000000000400000") & "+0000000000000000",
                      "*11....+0000000000000010" & words("+0000000000100120", "+0000000000200570") & "+0000000000001250",
                      "*11....+00000000000000B1" & words("-0000000000005000", "+0000000000006000") & "-0000000000007000"},
                     IO.File.ReadAllLines(file))
    End Sub

    ''' <summary>Fewer rows than points split the table into blocks of four columns; 0 gives one row per point.</summary>
    <Theory>
    <InlineData("2", "2|300.00|400.00|0.00|B1|-5.00|6.00|-7.00", "10|100.12|200.57|1.25||||")>
    <InlineData("0", "2|300.00|400.00|0.00", "10|100.12|200.57|1.25", "B1|-5.00|6.00|-7.00")>
    Public Sub TableHoldsTitleHeadersAndOneRowAPoint(rows As String, ParamArray data As String())
        CadSession.NewMachine()
        Dim s = Session({"2", "", "50,60", rows})
        Dim columns = If(rows = "2", 8, 4)
        Assert.Contains("position=50,60,0 rows=" & (data.Length + 2) & " columns=" & columns, s.Output)
        Dim table = s.TableRows()
        Assert.StartsWith("Coordinates|", table(0))
        Assert.Equal(String.Join("|", Enumerable.Repeat("ID|X|Y|Z", columns \ 4)), table(1))
        Assert.Equal(data, table.Skip(2))
    End Sub

    ''' <summary>Esc at the digits or the rows prompt ends the command: the answers after it draw no table.</summary>
    <Theory>
    <InlineData("ESC", "", "0,0", "")>
    <InlineData("2", "", "0,0", "ESC")>
    Public Sub EscEndsTheExport(ParamArray answers As String())
        CadSession.NewMachine()
        Dim s As New CadSession({Point, "5", "0,0", "ESC", Export}.Concat(answers).Concat({"LIST", "QUIT"}).ToArray())
        Assert.DoesNotContain(vbLf & "Table ", s.Output)
    End Sub

    ''' <summary>A marker block on the marker layer without the NR attribute is left out of the export.</summary>
    <Fact>
    Public Sub MarkerWithoutNumberIsLeftOut()
        CadSession.NewMachine()
        Dim file = Path.GetTempFileName()
        Dim unused As New CadSession({Point, "7", "1,2", "ESC", "DRAVIRIO-COORDEX2_SETT", Export, "2", "Txt", file, "", "QUIT"},
            Sub(f)
                Dim db = HostApplicationServices.WorkingDatabase
                Using tr = db.TransactionManager.StartTransaction()
                    Dim blocks As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                    Dim space As BlockTableRecord = tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
                    Dim marker As New BlockReference(New Point3d(3, 4, 0), blocks("KT"))
                    marker.SetDatabaseDefaults()
                    space.AppendEntity(marker)
                    tr.AddNewlyCreatedDBObject(marker, True)
                    tr.Commit()
                End Using
                CadSession.Accept(f)
            End Sub)
        Assert.Equal("7,1,2,0" & vbCrLf, IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub RepeatedIdsAreReported()
        CadSession.NewMachine()
        Dim s As New CadSession({Point, "5", "0,0", "ESC", Point, "5", "1,1", "ESC", Export, "", "", "0,0", "", "QUIT"})
        Assert.Contains("Please note that table has the following points with the same ID" & vbLf & "5", s.Dialogs)
    End Sub
End Class
