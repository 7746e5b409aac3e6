Imports Xunit

''' <summary>Numbered markers at picked points and at polyline vertices.</summary>
Public Class PointTests
    Private Const Point = "DRAVIRIO-COORDEX2_POINT"
    Private Const Poly = "DRAVIRIO-COORDEX2_POLY"

    <Theory>
    <InlineData("A12", "A12", "A13")>
    <InlineData("", "1", "2")>
    <InlineData("B", "B1", "B2")>
    Public Sub PointPlacesNumberedMarkersUntilEsc(number As String, first As String, second As String)
        CadSession.NewMachine()
        ' The empty line after the command name is the number prompt, and ESC ends picking; so
        ' "A12" continues as A12, A13, an empty number starts at 1, and "B" becomes B1, B2.
        Dim s As New CadSession({Point, number, "10,20", "30.5,40,5", "ESC", "LIST", "QUIT"})
        ' Each marker reads name, layer, block, position, scale; the 2D pick "10,20" is stored
        ' with z 0.
        Assert.Equal({first & " KT KT 10,20,0 1,1,1", second & " KT KT 30.5,40,5 1,1,1"}, s.Markers())
    End Sub

    <Theory>
    <InlineData("K", "K1", "K2", "K3")>
    <InlineData("7", "7", "8", "9")>
    Public Sub PolyNumbersEachVertex(number As String, a As String, b As String, c As String)
        CadSession.NewMachine()
        ' PLINE draws three vertices, the empty line ends the polyline, then Poly gets the picked
        ' "{Polyline}" and the start number, so "7" gives 7, 8, 9 in drawing order.
        Dim s As New CadSession({"PLINE", "0,0", "10,0", "10,5", "", Poly, "{Polyline}", number, "LIST", "QUIT"})
        Assert.Equal({a & " KT KT 0,0,0 1,1,1", b & " KT KT 10,0,0 1,1,1", c & " KT KT 10,5,0 1,1,1"}, s.Markers())
    End Sub

    <Fact>
    Public Sub PolyIgnoresOtherObjects()
        CadSession.NewMachine()
        Dim s As New CadSession({Point, "1", "0,0", "ESC", "LIST", Poly, "{BlockReference}", "5", "LIST", "QUIT"})
        ' Poly on a block reference adds no marker, so the second LIST shows only the Point marker
        ' again.
        Assert.Equal({"1 KT KT 0,0,0 1,1,1", "1 KT KT 0,0,0 1,1,1"}, s.Markers())
    End Sub
End Class
