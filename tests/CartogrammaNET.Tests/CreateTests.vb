Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports CartogrammaNET

''' <summary>
''' C3D_NewCartogram_Create through the host, the dialog answered as a user would: the boundary, start point and
''' direction buttons hide the dialog and read their answers from the prompt lines. The surfaces are two planes, so
''' the volume between them over any polygon is exact: area × (FG − EG) at the polygon's centroid.
''' </summary>
<Collection("Windows")>
Public Class CreateTests
    ' EG rises 0.02 a metre east, FG 0.01 a metre north: FG − EG = 0.5 + 0.01 y − 0.02 x, zero on y = 2 x − 50.
    Friend Const Planes As String =
        "SURFACE EG" & vbLf & "0,0,100 100,0,102 100,100,102 0,100,100" & vbLf & "END" & vbLf &
        "SURFACE FG" & vbLf & "0,0,100.5 100,0,100.5 100,100,101.5 0,100,101.5" & vbLf & "END" & vbLf &
        "PLINE closed layer=B" & vbLf & "12,10" & vbLf & "88,14" & vbLf & "92,60" & vbLf & "70,90" & vbLf & "15,86" & vbLf & "END" & vbLf
    Shared ReadOnly Boundary As Point2d() = {New Point2d(12, 10), New Point2d(88, 14), New Point2d(92, 60), New Point2d(70, 90), New Point2d(15, 86)}

    Shared Function Depth(x As Double, y As Double) As Double
        Return 0.5 + 0.01 * y - 0.02 * x
    End Function

#Region "Run and read back"
    ''' <summary>What one run left in the drawing.</summary>
    Friend Class Result
        Public H As HostDriver
        Public BoundaryId As ObjectId
        Public Cells As New List(Of Point2d())
        Public Labels As New List(Of DBText)
        Public Contours As New List(Of Polyline)
        Public Tables As New List(Of Table)
        Public Hatches As New List(Of Hatch)
        Public Nod As String()
    End Class

    Friend Shared Function Create(method As Integer, size As String, angle As String,
                                  Optional pointsTable As Boolean = False, Optional settings As Action(Of Form) = Nothing) As Result
        Dim r As New Result With {.H = New HostDriver(Planes)}
        Dim bnd = r.H.Session.Database.AllObjects.OfType(Of Polyline)().Single(Function(p) p.Layer = "B")
        r.BoundaryId = bnd.ObjectId
        ' settings.xml lies beside the plug-in: the settings window's changes are undone after the run
        Dim file = Path.Combine(Path.GetDirectoryName(GetType(MainClass).Assembly.Location), "settings.xml")
        Dim before = If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing)
        Try
            r.H.CreateCartogram({bnd.Handle.ToString(), "12,10", angle},
                                Sub(d)
                                    d.TB_SquareSize.Text = size
                                    d.CB_CalcMeth.SelectedIndex = method
                                    d.ChB_BoundaryPointsTable.Checked = pointsTable
                                    If settings IsNot Nothing Then d.btn_settings.PerformClick()
                                End Sub, If(settings Is Nothing, New Action(Of Form)() {}, {settings}))
        Finally
            If before Is Nothing Then IO.File.Delete(file) Else IO.File.WriteAllText(file, before)
        End Try
        For Each o In r.H.Session.Database.AllObjects
            Dim pl = TryCast(o, Polyline)
            If pl IsNot Nothing AndAlso pl.Layer = "CARTOGRAM_MESH" AndAlso pl.Closed AndAlso pl.ObjectId <> r.BoundaryId Then
                r.Cells.Add(Enumerable.Range(0, pl.NumberOfVertices).Select(Function(i) pl.GetPoint2dAt(i)).ToArray())
            End If
            If pl IsNot Nothing AndAlso pl.Layer = "CARTOGRAM_CONTOURS" Then r.Contours.Add(pl)
            If TypeOf o Is DBText AndAlso DirectCast(o, DBText).Layer.StartsWith("CARTOGRAM_HATCH_") Then r.Labels.Add(o)
            If TypeOf o Is Table Then r.Tables.Add(o)
            If TypeOf o Is Hatch Then r.Hatches.Add(o)
            If TypeOf o Is Xrecord AndAlso DirectCast(o, Xrecord).Data IsNot Nothing Then
                For Each tv As TypedValue In DirectCast(o, Xrecord).Data
                    If CStr(tv.Value).Contains("|") Then r.Nod = CStr(tv.Value).Split("|"c)
                Next
            End If
        Next
        Return r
    End Function

    Shared Function Area(p As Point2d()) As Double
        Dim a As Double
        For i = 0 To p.Length - 1
            Dim q = p((i + 1) Mod p.Length)
            a += p(i).X * q.Y - q.X * p(i).Y
        Next
        Return a / 2
    End Function

    Shared Function Centroid(p As Point2d()) As Point2d
        Dim cx, cy As Double
        For i = 0 To p.Length - 1
            Dim q = p((i + 1) Mod p.Length)
            Dim c = p(i).X * q.Y - q.X * p(i).Y
            cx += (p(i).X + q.X) * c
            cy += (p(i).Y + q.Y) * c
        Next
        Dim a = Area(p)
        Return New Point2d(cx / (6 * a), cy / (6 * a))
    End Function

    ''' <summary>Exact volume FG − EG over a polygon (the depth is linear).</summary>
    Shared Function Volume(p As Point2d()) As Double
        If p.Length < 3 OrElse Math.Abs(Area(p)) < 0.000000001 Then Return 0
        Dim c = Centroid(p)
        Return Math.Abs(Area(p)) * Depth(c.X, c.Y)
    End Function

    ''' <summary>The part of a polygon where sign × depth ≥ 0 (Sutherland–Hodgman against the zero line).</summary>
    Shared Function Part(p As Point2d(), sign As Integer) As Point2d()
        Dim res As New List(Of Point2d)
        For i = 0 To p.Length - 1
            Dim a = p(i), b = p((i + 1) Mod p.Length)
            Dim fa = sign * Depth(a.X, a.Y), fb = sign * Depth(b.X, b.Y)
            If fa >= 0 Then res.Add(a)
            If (fa >= 0) <> (fb >= 0) Then res.Add(a + (b - a) * (fa / (fa - fb)))
        Next
        Return res.ToArray()
    End Function

    Shared Function InsideOrOn(poly As Point2d(), p As Point2d) As Boolean
        Dim c As Boolean
        For i = 0 To poly.Length - 1
            Dim a = poly(i), b = poly((i + 1) Mod poly.Length)
            Dim t = Math.Max(0, Math.Min(1, ((p.X - a.X) * (b.X - a.X) + (p.Y - a.Y) * (b.Y - a.Y)) / (a.GetDistanceTo(b) ^ 2)))
            If p.GetDistanceTo(a + (b - a) * t) < 0.0001 Then Return True
            If (a.Y > p.Y) <> (b.Y > p.Y) AndAlso p.X < a.X + (p.Y - a.Y) * (b.X - a.X) / (b.Y - a.Y) Then c = Not c
        Next
        Return c
    End Function

    ''' <summary>The label of a cell: volume labels sit at their cell's centroid.</summary>
    Friend Shared Function LabelOf(r As Result, cell As Point2d()) As DBText
        Dim c = Centroid(cell)
        Return r.Labels.FirstOrDefault(Function(t) New Point2d(t.Position.X, t.Position.Y).GetDistanceTo(c) < 0.000001)
    End Function

    Shared Function Num(t As Table, row As Integer, col As Integer) As Double
        Return CDbl(t.Cells(row, col).TextString)
    End Function
#End Region

#Region "Checks every run shares"
    ''' <summary>Cells inside the boundary and tiling it, cut labels negative on the cut layer and fill labels positive on the
    ''' fill layer, cells hatched by their sign, elevation labels inside the boundary or on it and at every grid node inside
    ''' (both surfaces and their difference), zero contours where the surfaces meet, the table's totals the sums of its columns and of the labels,
    ''' the NOD record with the dialog's values.</summary>
    Friend Shared Sub CheckCommon(r As Result, method As Integer, size As Double, angleDeg As Double)
        Assert.NotEmpty(r.Cells)
        For Each cell In r.Cells
            Assert.All(cell, Sub(p) Assert.True(InsideOrOn(Boundary, p), $"cell vertex {p} outside the boundary"))
        Next
        Assert.Equal(Math.Abs(Area(Boundary)), r.Cells.Sum(Function(c) Math.Abs(Area(c))), 3)
        For Each t In r.Labels
            Dim v = CDbl(t.TextString)
            Assert.Equal(If(v > 0, "CARTOGRAM_HATCH_FILL", "CARTOGRAM_HATCH_CUT"), t.Layer)
            Assert.Equal(If(v > 0, "+", "-"), t.TextString.Substring(0, 1))
        Next
        ' every cell hatched, on the cut layer where its volume is negative
        Assert.Equal(r.Cells.Count, r.Hatches.Count)
        For Each ht In r.Hatches
            Dim outer = ht.GetLoopAt(0).Polyline.Cast(Of BulgeVertex)().Select(Function(bv) bv.Vertex).ToArray()
            Dim v = Volume(outer)
            If Math.Abs(v) > 0.01 Then Assert.Equal(If(v > 0, "CARTOGRAM_HATCH_FILL", "CARTOGRAM_HATCH_CUT"), ht.Layer)
        Next
        Assert.NotEmpty(r.Contours)
        For Each c In r.Contours
            For i = 0 To c.NumberOfVertices - 1
                Dim p = c.GetPoint2dAt(i)
                Assert.True(Math.Abs(Depth(p.X, p.Y)) < 0.0001, $"contour vertex {p} where FG − EG = {Depth(p.X, p.Y)}")
            Next
        Next
        Dim vt = r.Tables(0)
        Dim n = vt.Columns.Count
        For row = 0 To 1
            Dim columnsSum = Enumerable.Range(2, n - 4).Sum(Function(col) Num(vt, row, col))
            Assert.Equal(columnsSum, Num(vt, row, n - 1), 2)
            Dim labels = r.Labels.Select(Function(t) CDbl(t.TextString)).Where(Function(v) If(row = 0, v > 0, v < 0)).Sum()
            Assert.Equal(labels, Num(vt, row, n - 1), 2)
        Next
        Dim db = r.H.Session.Database
        Dim blocks = db.AllObjects.OfType(Of BlockReference)().Where(Function(b) b.Layer = "CARTOGRAM_ELEVS").ToList()
        For Each b In blocks
            Dim att = b.AttributeCollection.Cast(Of ObjectId)().Select(Function(id) DirectCast(db.GetObjectByHandle(id.Handle.Value), AttributeReference)).ToDictionary(Function(a) a.Tag, Function(a) CDbl(a.TextString))
            Dim x = b.Position.X, y = b.Position.Y
            Assert.True(InsideOrOn(Boundary, New Point2d(x, y)), $"elevation block at ({x},{y}) outside the boundary")
            Assert.Equal(100 + 0.02 * x, att("EG"), 0.0051)
            Assert.Equal(100.5 + 0.01 * y, att("FG"), 0.0051)
            Assert.Equal(Depth(x, y), att("DELTA"), 0.011)
        Next
        Dim a0 = angleDeg * Math.PI / 180
        For i = -20 To 20
            For j = -20 To 20
                Dim node As New Point2d(12 + size * (i * Math.Cos(a0) - j * Math.Sin(a0)), 10 + size * (i * Math.Sin(a0) + j * Math.Cos(a0)))
                If InsideOrOn(Boundary, node) Then Assert.Contains(blocks, Function(b) New Point2d(b.Position.X, b.Position.Y).GetDistanceTo(node) < 0.0001)
            Next
        Next
        Assert.Equal({"EG", "FG"}, r.Nod.Skip(1).Take(2).ToArray())
        Assert.Equal(size, CDbl(r.Nod(3)))
        Assert.Equal(angleDeg * Math.PI / 180, CDbl(r.Nod(4)), 6)
        Assert.Equal({12.0, 10.0}, {CDbl(r.Nod(5)), CDbl(r.Nod(6))})
        Assert.Equal(method, CInt(r.Nod(7)))
    End Sub

    ''' <summary>Triangulation: each label is its cell's exact volume (±0.006, two decimals); a cell under the minimum
    ''' volume label has none. So the labels sum to the volume over the boundary within 0.006 a label plus the unlabelled
    ''' cells' volumes, and the table's fill and cut totals are the exact fill and cut within the same.</summary>
    Friend Shared Sub CheckExact(r As Result)
        Dim minimum = ConstantModule.Settings.MinVolumeValue
        Dim unlabelled As Double
        For Each cell In r.Cells
            Dim label = LabelOf(r, cell)
            If label Is Nothing Then
                Assert.True(Math.Abs(Volume(cell)) < minimum, $"no label on a cell of {Volume(cell)} m³")
                unlabelled += Math.Abs(Volume(cell))
            Else
                Assert.Equal(Volume(cell), CDbl(label.TextString), 0.006)
            End If
        Next
        Dim tolerance = 0.006 * r.Labels.Count + unlabelled
        Assert.InRange(r.Labels.Sum(Function(t) CDbl(t.TextString)) - Volume(Boundary), -tolerance, tolerance)
        Dim vt = r.Tables(0)
        Assert.InRange(Num(vt, 0, vt.Columns.Count - 1) - Volume(Part(Boundary, 1)), -tolerance, tolerance)
        Assert.InRange(Num(vt, 1, vt.Columns.Count - 1) - Volume(Part(Boundary, -1)), -tolerance, tolerance)
    End Sub
#End Region

    <Fact>
    Public Sub TriangulationGivesEachCellItsExactVolume()
        Dim r = Create(0, "20", "0")
        CheckCommon(r, 0, 20, 0)
        CheckExact(r)
        ' fill 1071.78, cut −1177.02 over the boundary
        Assert.Equal(1071.78, Num(r.Tables(0), 0, r.Tables(0).Columns.Count - 1), 0.01)
        ' each data column of the volume table holds the fill and cut labels of one grid column, west to east
        Dim byColumn = r.Labels.GroupBy(Function(t) Math.Floor((t.Position.X - 12) / 20)).OrderBy(Function(g) g.Key).ToList()
        Dim vt = r.Tables(0)
        Assert.Equal(byColumn.Count, vt.Columns.Count - 4)
        For i = 0 To byColumn.Count - 1
            Assert.Equal(byColumn(i).Select(Function(t) CDbl(t.TextString)).Where(Function(v) v > 0).Sum(), Num(vt, 0, i + 2), 2)
            Assert.Equal(byColumn(i).Select(Function(t) CDbl(t.TextString)).Where(Function(v) v < 0).Sum(), Num(vt, 1, i + 2), 2)
        Next
        Assert.Contains(r.Hatches, Function(x) x.Layer = "CARTOGRAM_HATCH_CUT")
        Assert.Contains(r.Hatches, Function(x) x.Layer = "CARTOGRAM_HATCH_FILL")
        Dim saved = Path.Combine(Path.GetTempPath(), "create-test-saved.txt")
        r.H.Session.Save(saved)
        Dim text = File.ReadAllText(saved)
        Assert.Contains("HATCH ", text)
        Assert.Contains("TABLE ", text)
        Assert.Contains("INSERT CARTOGRAM_ELEVATIONS_GROUP", text)
    End Sub

    ''' <summary>Square-sampling: a cell's label is its area × the mean depth at its vertices on the grid lines (each read
    ''' to 0.01), exact on whole squares of a linear depth; cells cut by the boundary are sampled, so the totals are
    ''' within 10 % of the exact fill and cut here.</summary>
    <Fact>
    Public Sub SquareSamplingGivesWholeSquaresTheirVolumeAndTotalsNearTheExact()
        Dim r = Create(1, "20", "0")
        CheckCommon(r, 1, 20, 0)
        Dim squares = r.Cells.Where(Function(c) Math.Abs(Math.Abs(Area(c)) - 400) < 0.000001).ToList()
        Assert.NotEmpty(squares)
        For Each sq In squares
            Assert.Equal(Volume(sq), CDbl(LabelOf(r, sq).TextString), 2.01)
        Next
        Dim vt = r.Tables(0)
        Dim fill = Volume(Part(Boundary, 1)), cut = Volume(Part(Boundary, -1))
        Assert.InRange(Num(vt, 0, vt.Columns.Count - 1), fill * 0.9, fill * 1.1)
        Assert.InRange(Num(vt, 1, vt.Columns.Count - 1), cut * 1.1, cut * 0.9)
    End Sub

    <Fact>
    Public Sub RotatedGridOf12_5At30DegreesGivesExactVolumes()
        Dim r = Create(0, "12.5", "30")
        CheckCommon(r, 0, 12.5, 30)
        CheckExact(r)
        Dim squares = r.Cells.Where(Function(c) Math.Abs(Math.Abs(Area(c)) - 156.25) < 0.001).ToList()
        Assert.NotEmpty(squares)
        For Each sq In squares
            Dim edge = sq(1) - sq(0)
            Dim a = Math.Atan2(edge.Y, edge.X) * 180 / Math.PI
            Assert.Equal(0, Math.IEEERemainder(a - 30, 90), 4)
        Next
    End Sub

#Region "Rules"
    ''' <summary>The points table numbers the boundary points and gives both surfaces' elevations there and their
    ''' difference, each in its own precision, the difference as the elevation block at the point shows it.</summary>
    <Fact>
    Public Sub PointsTableListsTheBoundaryPointsElevations()
        Dim r = Create(0, "20", "0", pointsTable:=True, settings:=
            Sub(f)
                Dim s = DirectCast(f, SettingsDialog)
                s.CB_FGPointTextPrecision.SelectedItem = "0.000"
                s.CB_DeltaPointTextPrecision.SelectedItem = "0.0"
                s.OK_Button.PerformClick()
            End Sub)
        Dim db = r.H.Session.Database
        Dim blocks = db.AllObjects.OfType(Of BlockReference)().Where(Function(b) b.Layer = "CARTOGRAM_ELEVS").ToList()
        Assert.Equal(2, r.Tables.Count)
        Dim pt = r.Tables(1)
        Dim numbers = r.H.Session.Database.AllObjects.OfType(Of DBText)().Where(Function(t) t.Layer = "CARTOGRAM_POINTSTABLE").ToList()
        Assert.Equal(pt.Rows.Count - 1, numbers.Count)
        Assert.True(numbers.Count >= Boundary.Length)
        For i = 1 To pt.Rows.Count - 1
            Dim p = numbers.Single(Function(t) t.TextString = CStr(i)).Position
            Assert.True(InsideOrOn(Boundary, New Point2d(p.X, p.Y)) AndAlso Not InsideOrOn(Boundary.Select(Function(b) b + (b - New Point2d(50, 50)) * -0.001).ToArray(), New Point2d(p.X, p.Y)))
            Assert.Equal(CStr(i), pt.Cells(i, 0).TextString)
            Assert.Equal(100 + 0.02 * p.X, Num(pt, i, 1), 2)
            Assert.Equal(100.5 + 0.01 * p.Y, Num(pt, i, 2), 2)
            Assert.Matches("^\d+\.\d\d$", pt.Cells(i, 1).TextString)
            Assert.Matches("^\d+\.\d\d\d$", pt.Cells(i, 2).TextString)
            Dim block = blocks.First(Function(b) b.Position.DistanceTo(p) < 0.0001)
            Dim delta = block.AttributeCollection.Cast(Of ObjectId)().Select(Function(id) DirectCast(db.GetObjectByHandle(id.Handle.Value), AttributeReference)).Single(Function(a) a.Tag = "DELTA")
            Assert.Equal(CDbl(delta.TextString), Num(pt, i, 3))
            Assert.Matches("^-?\d+\.\d$", pt.Cells(i, 3).TextString)
        Next
    End Sub

    ''' <summary>OK keeps the dialog open with its message while the surfaces are the same, the boundary or the start point
    ''' is missing; nothing is drawn.</summary>
    <Fact>
    Public Sub OkChecksTheSurfacesTheBoundaryAndTheStartPoint()
        Dim h As New HostDriver(Planes)
        Dim bnd = h.Session.Database.AllObjects.OfType(Of Polyline)().Single(Function(p) p.Layer = "B")
        h.Run("C3D_NewCartogram_Create", {bnd.Handle.ToString()},
              Sub(f)
                  Dim d = DirectCast(f, CartogrammaDialog)
                  d.CB_SurfaceEG.SelectedItem = "EG"
                  d.CB_SurfaceFG.SelectedItem = "EG"
                  d.OK_Button.PerformClick()
                  d.CB_SurfaceFG.SelectedItem = "FG"
                  d.OK_Button.PerformClick()
                  d.Button_SelectBoundary.PerformClick()
                  d.OK_Button.PerformClick()
                  d.Cancel_Button.PerformClick()
              End Sub)
        Dim m = ConstantModule.CurrentLanguage.Messages
        Assert.Equal(4, h.Windows.Count)
        Assert.Contains(m.SameSurf, h.Windows(1))
        Assert.Contains(m.BoundaryNotSelected, h.Windows(2))
        Assert.Contains(m.OriginPointNotSelected, h.Windows(3))
        Assert.DoesNotContain(h.Session.Database.AllObjects, Function(o) TypeOf o Is Hatch OrElse TypeOf o Is Table)
    End Sub

    ''' <summary>An outline drawn with the draw-boundary button (four points, then Enter) is the boundary: it stays in the
    ''' drawing, closed and linked, and the cells fill it. (The dialog keeps the button hidden: it is shown here.)</summary>
    <Fact>
    Public Sub ADrawnOutlineIsTheBoundary()
        Dim h As New HostDriver(Planes)
        h.CreateCartogram({"", "10,10", "0", "10,10", "50,10", "50,50", "10,50", "", ""},
                          Sub(d)
                              d.Button_DrawBoundary.Visible = True
                              d.Button_DrawBoundary.PerformClick()
                          End Sub)
        Dim id = EditTests.CartIds(h).Single()
        Dim drawn = EditTests.Tagged(h, id, ConstantModule.XDataKeyBndrOriginal).Cast(Of Polyline)().Single()
        Assert.True(drawn.Closed)
        Assert.Equal({"(10,10)", "(50,10)", "(50,50)", "(10,50)"}, Enumerable.Range(0, drawn.NumberOfVertices).Select(Function(i) drawn.GetPoint2dAt(i).ToString()))
        Assert.Equal(1600, EditTests.CellAreas(h, id).Sum(), 6)
    End Sub

    ''' <summary>In a Russian culture OK takes a square size typed with a decimal comma and the picked direction of 30.5°,
    ''' which the dialog shows as "30,5".</summary>
    <Fact>
    Public Sub ARussianCultureReadsAFractionalSquareSizeAndDirection()
        Dim saved = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU")
        Try
            Dim h As New HostDriver(Planes)
            Dim bnd = h.Session.Database.AllObjects.OfType(Of Polyline)().Single(Function(p) p.Layer = "B")
            h.CreateCartogram({bnd.Handle.ToString(), "12,10", "30.5"}, Sub(d) d.TB_SquareSize.Text = "12,5")
            Assert.Single(h.Windows)
            Dim squares = h.Session.Database.AllObjects.OfType(Of Polyline)().Where(Function(p) p.Layer = "CARTOGRAM_MESH" AndAlso p.Closed AndAlso Math.Abs(p.Area - 156.25) < 0.001).ToList()
            Assert.NotEmpty(squares)
            Dim edge = squares(0).GetPoint2dAt(1) - squares(0).GetPoint2dAt(0)
            Assert.Equal(0, Math.IEEERemainder(Math.Atan2(edge.Y, edge.X) * 180 / Math.PI - 30.5, 90), 4)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub
#End Region

#Region "Slips"
    ''' <summary>Cut hatches take the cut hatch scale and angle of the settings, fill hatches the fill ones.</summary>
    <Fact>
    Public Sub CutHatchesTakeTheCutHatchScaleAndAngle()
        Dim r = Create(0, "20", "0", settings:=
            Sub(f)
                Dim s = DirectCast(f, SettingsDialog)
                s.TB_HatchCutScale.Text = "2.5"
                s.TB_HatchCutAngle.Text = "45"
                s.TB_HatchFillScale.Text = "1.5"
                s.TB_HatchFillAngle.Text = "0"
                s.OK_Button.PerformClick()
            End Sub)
        Assert.Contains(r.H.Windows, Function(w) w.StartsWith("SettingsDialog"))
        Dim cut = r.Hatches.Where(Function(x) x.Layer = "CARTOGRAM_HATCH_CUT").ToList()
        Dim fill = r.Hatches.Where(Function(x) x.Layer = "CARTOGRAM_HATCH_FILL").ToList()
        Assert.NotEmpty(cut)
        Assert.NotEmpty(fill)
        Assert.All(cut, Sub(x) Assert.Equal({2.5, Math.PI / 4}, {x.PatternScale, x.PatternAngle}))
        Assert.All(fill, Sub(x) Assert.Equal({1.5, 0.0}, {x.PatternScale, x.PatternAngle}))
    End Sub

    ''' <summary>FG dips under EG around (30,30) only, so the zero line is the closed square (20,20)-(40,40):
    ''' triangulation splits the 20 m cells along all four of its sides.</summary>
    <Fact>
    Public Sub AClosedZeroLineSplitsTheCellsAlongAllItsSides()
        Dim h As New HostDriver("SURFACE EG" & vbLf & "0,0,10 60,0,10 60,60,10 0,60,10" & vbLf & "END" & vbLf &
            "SURFACE FG" & vbLf & "0,0,11 60,0,11 60,60,11 0,60,11 30,30,9.5" & vbLf & "END" & vbLf & StartTests.Boundary)
        Dim bnd = h.Session.Database.AllObjects.OfType(Of Polyline)().Single(Function(p) p.Layer = "B")
        h.CreateCartogram({bnd.Handle.ToString(), "10,10", "0"}, Sub(d) d.TB_SquareSize.Text = "20")
        Dim cells = SettingsTests.Cells(h)
        For Each quarter In {"(20,20) (30,20) (30,30) (20,30)", "(30,20) (40,20) (40,30) (30,30)", "(30,30) (40,30) (40,40) (30,40)", "(20,30) (30,30) (30,40) (20,40)"}
            Assert.Contains(cells, Function(c) quarter.Split(" "c).All(Function(v) c.Contains(v)) AndAlso c.Split("("c).Length = 5)
        Next
    End Sub

    ''' <summary>A cell wholly outside the boundary is not inside by the vertex test nor by the region test; one inside is.</summary>
    <Fact>
    Public Sub ACellOutsideTheBoundaryIsNotInside()
        Dim square = Function(x As Double, size As Double)
                         Dim p As New Polyline
                         For Each v In {New Point2d(x, 0), New Point2d(x + size, 0), New Point2d(x + size, size), New Point2d(x, size)}
                             p.AddVertexAt(p.NumberOfVertices, v, 0, 0, 0)
                         Next
                         p.Closed = True
                         Return p
                     End Function
        Dim bnd = square(0, 20), outside = square(30, 10), inside = square(5, 10)
        Assert.Equal({False, True}, {GeneralClass.IsPLineInsideBoundary(bnd, outside, Nothing, Nothing), GeneralClass.IsPLineInsideBoundary(bnd, inside, Nothing, Nothing)})
        Assert.Equal({False, True}, {GeneralClass.isPlineInsideBoundary5(bnd, outside, Nothing, Nothing), GeneralClass.isPlineInsideBoundary5(bnd, inside, Nothing, Nothing)})
    End Sub

    ''' <summary>A 2D polyline of the older kind picked as the boundary is converted into a copy that bounds the cells.</summary>
    <Fact>
    Public Sub AnOlder2dPolylineIsTakenAsTheBoundary()
        Dim h As New HostDriver(StartTests.TwoSurfaces.Replace("PLINE closed", "PLINE2D closed"))
        Dim bnd = h.Session.Database.AllObjects.OfType(Of Polyline2d)().Single()
        h.CreateCartogram({bnd.Handle.ToString(), "10,10", "0"}, Sub(d) d.TB_SquareSize.Text = "20")
        Assert.Equal(4, SettingsTests.Cells(h).Count)
    End Sub

    ''' <summary>A boundary point on the closing side of a closed outline becomes its vertex there.</summary>
    <Fact>
    Public Sub APointOnTheClosingSideBecomesAVertex()
        Dim p As New Polyline
        For Each v In {New Point2d(0, 0), New Point2d(20, 0), New Point2d(20, 20), New Point2d(0, 20)}
            p.AddVertexAt(p.NumberOfVertices, v, 0, 0, 0)
        Next
        p.Closed = True
        GeneralClass.InsertPointIntoPline(p, New Point3d(0, 10, 0))
        Assert.Equal({5, 0, 10}, {p.NumberOfVertices, p.GetPoint2dAt(4).X, p.GetPoint2dAt(4).Y})
    End Sub

    ''' <summary>A region's edge arc becomes a segment of the same bulge: a quarter arc whose chord runs at angle
    ''' 0.1 while the arc's midpoint lies below angle zero from its start, and a three-quarter arc.</summary>
    <Fact>
    Public Sub AnEdgeArcKeepsItsBulge()
        Dim arcs As New DBObjectCollection From {
            New Arc With {.Center = New Point3d(0, 0, 0), .Radius = 1, .StartAngle = 5 * Math.PI / 4 + 0.1, .EndAngle = 7 * Math.PI / 4 + 0.1},
            New Arc With {.Center = New Point3d(10, 0, 0), .Radius = 1, .StartAngle = 0, .EndAngle = 3 * Math.PI / 2}}
        Dim plines = GeneralClass.ConvertRegionToPolyline(arcs, Nothing, Nothing)
        Assert.Equal({Math.Round(Math.Tan(Math.PI / 8), 6), Math.Round(Math.Tan(3 * Math.PI / 8), 6)}, plines.Select(Function(x) Math.Round(x.GetBulgeAt(0), 6)))
    End Sub

    ''' <summary>Two polylines that cross once give that one crossing.</summary>
    <Fact>
    Public Sub OneCrossingOfTwoPolylinesIsKept()
        Dim a As New Polyline, b As New Polyline
        a.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        a.AddVertexAt(1, New Point2d(10, 0), 0, 0, 0)
        b.AddVertexAt(0, New Point2d(5, -5), 0, 0, 0)
        b.AddVertexAt(1, New Point2d(5, 5), 0, 0, 0)
        b.AddVertexAt(2, New Point2d(8, 5), 0, 0, 0)
        Dim pts = GeneralClass.GetIntersectionPointsPLinePLine(a, b)
        Assert.Equal({New Point3d(5, 0, 0)}, pts.Cast(Of Point3d).ToArray())
    End Sub

    ''' <summary>The inside test of a cell of area 44.975 (all corners on the boundary, one edge inside) adds nothing
    ''' to the drawing.</summary>
    <Fact>
    Public Sub InsideTestOfACellOfArea44_975DrawsNoPoints()
        Dim h As New HostDriver(Planes)
        Dim db = h.Session.Database
        Dim before = db.AllObjects.Count()
        Dim bnd As New Polyline, cell As New Polyline
        For Each p In {New Point2d(0, 0), New Point2d(20, 0), New Point2d(20, 20), New Point2d(0, 20)}
            bnd.AddVertexAt(bnd.NumberOfVertices, p, 0, 0, 0)
        Next
        bnd.Closed = True
        ' a triangle on the boundary's corner (0,0) with its long edge across the inside: area 0.5 × 8.9950 × 10
        For Each p In {New Point2d(0, 0), New Point2d(10, 0), New Point2d(0, 8.995)}
            cell.AddVertexAt(cell.NumberOfVertices, p, 0, 0, 0)
        Next
        cell.Closed = True
        Using tr = db.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
            Assert.True(GeneralClass.IsPLineInsideBoundary4(bnd, cell, ms, tr))
            tr.Commit()
        End Using
        Assert.Equal(before, db.AllObjects.Count())
    End Sub
#End Region
End Class
