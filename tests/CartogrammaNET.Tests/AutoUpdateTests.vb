Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports CartogrammaNET

''' <summary>
''' Auto-update: the user's edit of a cartogram's boundary or surface (the host's MOVEVERTEX / SETSURFACEPOINT, after which
''' the database raises ObjectModified with no transaction active) rebuilds the cartograms that have AutoUpdate on.
''' </summary>
<Collection("Windows")>
Public Class AutoUpdateTests
    ' EG rises 0.02 per metre east, FG 0.01 per metre north (FG - EG = 0.5 + 0.01 y - 0.02 x): over the boundary A0,
    ' the 20..80 square, cut and fill are equal (583.33 m3 each). FG's points are 0..3 in the order written.
    Private Const Drawing As String =
        "SURFACE EG" & vbLf & "0,0,100 100,0,102 100,100,102 0,100,100" & vbLf & "END" & vbLf &
        "SURFACE FG" & vbLf & "0,0,100.5 100,0,100.5 100,100,101.5 0,100,101.5" & vbLf & "END" & vbLf &
        "PLINE closed layer=B handle=A0" & vbLf & "20,20" & vbLf & "80,20" & vbLf & "80,80" & vbLf & "20,80" & vbLf & "END" & vbLf

    ''' <summary>A host session on Drawing with a cartogram on A0 (start point 20,20, angle 0, square size 20).</summary>
    Private Shared Function Create(autoUpdate As Boolean, Optional splitter As String = Nothing) As HostDriver
        Dim h As New HostDriver(Drawing & splitter)
        ' The splitter B0 is picked in the splitter lines window the main window opens.
        Dim more As New List(Of Action(Of Form))
        If splitter IsNot Nothing Then more.Add(Sub(f)
                                                    DirectCast(f, SplitterLinesDialog).Button_Add.PerformClick()
                                                    DirectCast(f, SplitterLinesDialog).OK_Button.PerformClick()
                                                End Sub)
        h.CreateCartogram(If(splitter Is Nothing, {"A0", "20,20", "0"}, {"A0", "20,20", "0", "B0"}),
                          Sub(d)
                              d.TB_SquareSize.Text = "20"
                              d.chb_autoupdate.Checked = autoUpdate
                              If splitter IsNot Nothing Then d.btn_splitterlines.PerformClick()
                          End Sub, more.ToArray())
        Return h
    End Function

    ''' <summary>The cartogram's mesh polylines, largest first: its boundary, then the cells.</summary>
    Private Shared Function Mesh(h As HostDriver) As List(Of Polyline)
        Return h.Session.Database.AllObjects.OfType(Of Polyline).Where(Function(p) p.Layer = "CARTOGRAM_MESH").OrderByDescending(Function(p) Area(p)).ToList()
    End Function

    Private Shared Function CellsArea(h As HostDriver) As Double
        Return Mesh(h).Skip(1).Sum(Function(c) Area(c))
    End Function

    Private Shared Function Area(p As Polyline) As Double
        Dim s As Double = 0
        For i = 0 To p.NumberOfVertices - 1
            Dim a = p.GetPoint2dAt(i), b = p.GetPoint2dAt((i + 1) Mod p.NumberOfVertices)
            s += a.X * b.Y - b.X * a.Y
        Next
        Return Math.Abs(s) / 2
    End Function

    ''' <summary>The volume table's totals {fill, cut}: the last cell of its two rows.</summary>
    Private Shared Function Totals(h As HostDriver) As Double()
        Dim lines = h.Listing.Split(ChrW(10)).ToList()
        Dim t = lines.FindIndex(Function(l) l.Contains(" Table ") AndAlso l.Contains("CARTOGRAM_TABLE"))
        Return {lines(t + 1), lines(t + 2)}.Select(Function(r) Double.Parse(r.Split("|"c).Last().Trim(), Globalization.CultureInfo.InvariantCulture)).ToArray()
    End Function

    Private Shared Function FG(h As HostDriver) As String
        Return h.Listing.Split(ChrW(10)).First(Function(l) l.Contains("""FG""")).Split(" "c)(0)
    End Function

    <Fact>
    Public Sub MovingABoundaryVertexRebuildsTheCellsOnTheNewBoundary()
        Dim h = Create(True)
        Dim before = Mesh(h)
        Assert.Equal({3600.0, 3600.0}, {Area(before(0)), CellsArea(h)})

        h.Session.Execute("MOVEVERTEX A0 2 90,90")

        ' A0 is now (20,20) (80,20) (90,90) (20,80), 4200 m2: a new mesh covers it and the old one is gone.
        Dim after = Mesh(h)
        Assert.Empty(after.Intersect(before))
        Assert.Equal({4200.0, 4200.0}, {Math.Round(Area(after(0)), 3), Math.Round(CellsArea(h), 3)})
        Assert.Contains(after, Function(c) Enumerable.Range(0, c.NumberOfVertices).Any(Function(i) c.GetPoint2dAt(i) = New Point2d(90, 90)))
    End Sub

    <Fact>
    Public Sub MovingASplitterVertexSplitsTheCellsAlongItsNewCourse()
        Dim h = Create(True, "PLINE layer=S handle=B0" & vbLf & "50,0" & vbLf & "50,100" & vbLf & "END" & vbLf)
        Dim vertices = Function() Mesh(h).Skip(1).SelectMany(Function(c) Enumerable.Range(0, c.NumberOfVertices).Select(Function(i) c.GetPoint2dAt(i))).ToList()
        Assert.Contains(New Point2d(50, 20), vertices())

        h.Session.Execute("MOVEVERTEX B0 1 70,100")

        ' The splitter now runs x = 50 + 0.2 y: it crosses the grid rows at y = 20, 40, 60, 80.
        Dim after = vertices()
        Assert.DoesNotContain(New Point2d(50, 20), after)
        Assert.All({New Point2d(54, 20), New Point2d(58, 40), New Point2d(62, 60), New Point2d(66, 80)}, Sub(p) Assert.Contains(p, after))
        Assert.Equal(3600, CellsArea(h), 3)
    End Sub

    <Fact>
    Public Sub RaisingTheCompareSurfaceRebuildsTheVolumes()
        Dim h = Create(True)
        Assert.Equal({583.33, -583.33}, Totals(h))

        ' FG one metre higher at each of its points: FG - EG = 1.5 + 0.01 y - 0.02 x > 0 over A0, all fill, 3600 m3.
        Dim z = {"101.5", "101.5", "102.5", "102.5"}
        For i = 0 To 3
            h.Session.Execute("SETSURFACEPOINT " & FG(h) & " " & i & " " & z(i))
        Next

        Assert.Equal({3600.0, 0.0}, Totals(h))
    End Sub

    <Fact>
    Public Sub ACartogramWithAutoUpdateOffIsLeftAsItWas()
        Dim h = Create(False)
        Dim before = h.Listing.Split(ChrW(10)).Where(Function(l) Not l.StartsWith("A0 ")).ToList()

        h.Session.Execute("MOVEVERTEX A0 2 90,90")
        h.Session.Execute("SETSURFACEPOINT " & FG(h) & " 2 102.5")

        Assert.Equal(before, h.Listing.Split(ChrW(10)).Where(Function(l) Not l.StartsWith("A0 ")).ToList())
    End Sub

    <Fact>
    Public Sub AfterACancelledCommandAutoUpdateStillWorks()
        Dim h = Create(True)
        h.Run("C3D_NewCartogram_Delete", {"*Cancel*"})

        h.Session.Execute("MOVEVERTEX A0 2 90,90")

        Assert.Equal(4200, CellsArea(h), 3)
    End Sub

    <Fact>
    Public Sub AfterTheDrawingIsSavedAndOpenedAgainMovingABoundaryVertexRebuilds()
        Dim h = Create(True)
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "autoupdate-reopen.txt")
        h.Session.Save(file)
        h.Session.Open(file)

        h.Session.Execute("MOVEVERTEX A0 2 90,90")

        Assert.Equal(4200, CellsArea(h), 3)
    End Sub
End Class
