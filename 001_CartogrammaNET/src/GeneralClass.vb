' Gates the add-in on the host version, fetches the active Civil document, editor and database,
' lists or finds surfaces, builds a cartogram's square grid and serpentine polyline, and tests
' whether a point lies inside a polyline. Initialization calls CheckAppVersion first, so a wrong
' host version stops setup before any document object is read. CreateInitialCells rotates the
' boundary by -Angle about OriginPoint so the grid is axis aligned. It then builds squares per
' quadrant around the origin, derives numbered columns from their centers, and rotates cells,
' snake and boundary back by Angle. The surface helpers neither start nor commit a transaction;
' objects they open belong to the caller's transaction.
Imports Autodesk
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil
Imports CivilDB = Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices

Partial Friend Class GeneralClass

    ''' <summary>
    ''' Compares the running host's major and minor version with the two constants. _silent only
    ''' hides the message box; the False result is the same either way.
    ''' </summary>
    Friend Shared Function CheckAppVersion(Optional ByVal _silent As Boolean = False) As Boolean

        ' Only host version c_RVersion.c_RVersion2 (21.0) passes; any other major or minor fails.
        If (Application.Version.Major <> c_RVersion Or Application.Version.Minor <> c_RVersion2) Then
            'prompt
            If Not _silent Then MsgBox(CurrentLanguage.Messages.AppInitError, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            Return False
        End If

        Return True

    End Function


    ''' <summary>
    ''' Fills the three ByRef outputs only after all three values were read, so if reading fails the
    ''' caller's variables keep their previous values and False is returned.
    ''' </summary>
    Friend Shared Function Initialization(ByRef CivilDoc As CivilDocument, ByRef DB As Database, ByRef ED As Editor, ByVal activation As Boolean) As Boolean

        Try

            ' The version check runs with its message enabled, so activation suppresses only the
            ' exception message below, not the version message.
            If Not CheckAppVersion() Then Return False

            'Declarations
            Dim _CivilDoc As CivilDocument = CivilApplication.ActiveDocument
            Dim _Editor As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim _Database As Database = HostApplicationServices.WorkingDatabase

            'Defines
            CivilDoc = _CivilDoc
            ED = _Editor
            DB = _Database

        Catch ex As System.Exception

            If Not activation Then MsgBox(CurrentLanguage.Messages.AppInitError & vbLf & ex.Message, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            Return False
        End Try

        Return True

    End Function


    ''' <summary>
    ''' Reloads the combo box with the name of each surface, in the order GetSurfaceIds returns
    ''' them, opening each for read in the caller's transaction. Names are added as they are, so two
    ''' surfaces sharing a name appear twice. The first entry is selected only when the list is not
    ''' empty.
    ''' </summary>
    Friend Shared Sub GetAllSurfaces(ByVal Trans As Transaction, ByVal CivilDoc As CivilDocument, ByRef CB As System.Windows.Forms.ComboBox)

        Dim SurfIDColl As ObjectIdCollection
        Dim Surface As CivilDB.Surface

        CB.Items.Clear()

        SurfIDColl = CivilDoc.GetSurfaceIds()

        For Each Id As ObjectId In SurfIDColl

            Surface = CType(Trans.GetObject(Id, OpenMode.ForRead), CivilDB.Surface)

            CB.Items.Add(Surface.Name)

        Next

        If CB.Items.Count > 0 Then CB.SelectedIndex = 0

    End Sub


    ''' <summary>
    ''' Returns the first surface whose Name equals SurfaceName, or Nothing when the document has
    ''' none or none matches. Each surface checked is opened for write in the caller's transaction,
    ''' including those before the match, so the caller can change the result before committing.
    ''' </summary>
    Friend Shared Function GetSurfaceByName(ByVal Trans As Transaction, ByVal CivilDoc As CivilDocument, ByVal SurfaceName As String) As CivilDB.Surface

        Dim SurfIDColl As ObjectIdCollection
        Dim Surface As CivilDB.Surface

        SurfIDColl = CivilDoc.GetSurfaceIds()

        If SurfIDColl.Count = 0 Then Return Nothing

        For Each Id As ObjectId In SurfIDColl

            Surface = CType(Trans.GetObject(Id, OpenMode.ForWrite), CivilDB.Surface)

            If Surface.Name = SurfaceName Then Return Surface

        Next

        Return Nothing

    End Function


    ''' <summary>
    ''' Builds squares of SquareSize from OriginPoint over the boundary's bounding box, the numbered
    ''' columns and SnakePolyline. It stores the cells in _cart.Cells and replaces _columns with a
    ''' new list. Boundary is rotated in place and back, ending in its starting orientation.
    ''' </summary>
    Friend Shared Sub CreateInitialCells(ByRef _cart As CartogrammClass, ByRef _columns As List(Of cartcolumnclass), ByVal _btr As BlockTableRecord, ByVal _trans As Transaction)

        Dim _cells As New List(Of CellClass)

        ' The rotation by +Angle at the end undoes this one, so the two must stay paired. The copy
        ' _bndpoly is used only for its extents.
        _cart.Boundary.TransformBy(Matrix3d.Rotation(-1 * _cart.Angle, Vector3d.ZAxis, _cart.OriginPoint))
        Dim _bndpoly As Polyline = plinedublicate(_cart.Boundary)

        Dim _maxP As Point3d = _bndpoly.GeometricExtents.MaxPoint
        Dim _minP As Point3d = _bndpoly.GeometricExtents.MinPoint

        Dim _xfrom, _xto, _yto, _yfrom As Long
        Dim _x As Long, _y As Long
        Dim _extremes As extremepointsclass

        'create cells
        Dim _i As Integer
        ' Each holds the sum of (to - from) over every quadrant block that produced squares, for x
        ' and y separately. They size the snake, not the grid. Example: origin (0,0), SquareSize
        ' 10, extents (-15,-5) to (25,18); the first block adds 2 and 1, the second 1 and 1.
        Dim _cell_addedx, _cell_addedy As Integer

        _extremes = New extremepointsclass

        'top
        _xfrom = Math.Abs(Math.Floor((_minP.X - _cart.OriginPoint.X) / _cart.SquareSize))
        _yfrom = Math.Abs(Math.Floor((_minP.Y - _cart.OriginPoint.Y) / _cart.SquareSize))
        _xto = Math.Abs(Math.Floor((_maxP.X - _cart.OriginPoint.X) / _cart.SquareSize))
        _yto = Math.Abs(Math.Floor((_maxP.Y - _cart.OriginPoint.Y) / _cart.SquareSize))
        If _cart.OriginPoint.X > _minP.X Then
            _xfrom = 0
            _xto = Math.Abs(Math.Floor((_maxP.X - _cart.OriginPoint.X) / _cart.SquareSize))
        End If
        If _cart.OriginPoint.Y > _minP.Y Then
            _yfrom = 0
            _yto = Math.Abs(Math.Floor((_maxP.Y - _cart.OriginPoint.Y) / _cart.SquareSize))
        End If
        ' Skipped when the whole box lies left of or below the origin, since no square in this
        ' direction could reach it.
        If _cart.OriginPoint.X <= _maxP.X And _cart.OriginPoint.Y <= _maxP.Y Then
            For _y = _yfrom To _yto
                For _x = _xfrom To _xto
                    Dim _cellpoly As New Polyline
                    ' Five vertices, the last repeating the first. Vertex 0 is the corner nearest
                    ' the origin and vertex 3 lies one square along x at the same y; the column
                    ' code below relies on that pairing.
                    _cellpoly.AddVertexAt(0, New Point2d(_cart.OriginPoint.X + _cart.SquareSize * _x, _cart.OriginPoint.Y + _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(1, New Point2d(_cart.OriginPoint.X + _cart.SquareSize * _x, _cart.OriginPoint.Y + _cart.SquareSize + _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(2, New Point2d(_cart.OriginPoint.X + _cart.SquareSize + _cart.SquareSize * _x, _cart.OriginPoint.Y + _cart.SquareSize + _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(3, New Point2d(_cart.OriginPoint.X + _cart.SquareSize + _cart.SquareSize * _x, _cart.OriginPoint.Y + _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(4, New Point2d(_cart.OriginPoint.X + _cart.SquareSize * _x, _cart.OriginPoint.Y + _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.Closed = True
                    _extremes.eat(_cellpoly)
                    ' Every square in the ranges is kept, whether or not it meets the boundary
                    ' itself; only the bounding box limits the grid.
                    _cells.Add(New CellClass(_cellpoly, -1))
                Next
            Next
            _cell_addedx += (_xto - _xfrom)
            _cell_addedy += (_yto - _yfrom)
        End If

        'left
        _xfrom = Math.Abs(Math.Floor((_cart.OriginPoint.X - _maxP.X) / _cart.SquareSize))
        _yfrom = Math.Abs(Math.Floor((_minP.Y - _cart.OriginPoint.Y) / _cart.SquareSize))
        _xto = Math.Abs(Math.Floor((_cart.OriginPoint.X - _minP.X) / _cart.SquareSize))
        _yto = Math.Abs(Math.Floor((_maxP.Y - _cart.OriginPoint.Y) / _cart.SquareSize))
        If _cart.OriginPoint.X < _maxP.X Then
            _xfrom = 0
            _xto = Math.Abs(Math.Floor((_cart.OriginPoint.X - _minP.X) / _cart.SquareSize))
        End If
        If _cart.OriginPoint.Y > _minP.Y Then
            _yfrom = 0
            _yto = Math.Abs(Math.Floor((_maxP.Y - _cart.OriginPoint.Y) / _cart.SquareSize))
        End If
        If _cart.OriginPoint.X >= _minP.X And _cart.OriginPoint.Y <= _maxP.Y Then
            For _y = _yfrom To _yto
                For _x = _xfrom To _xto
                    Dim _cellpoly As New Polyline
                    _cellpoly.AddVertexAt(0, New Point2d(_cart.OriginPoint.X - _cart.SquareSize * _x, _cart.OriginPoint.Y + _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(1, New Point2d(_cart.OriginPoint.X - _cart.SquareSize * _x, _cart.OriginPoint.Y + _cart.SquareSize + _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(2, New Point2d(_cart.OriginPoint.X - _cart.SquareSize - _cart.SquareSize * _x, _cart.OriginPoint.Y + _cart.SquareSize + _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(3, New Point2d(_cart.OriginPoint.X - _cart.SquareSize - _cart.SquareSize * _x, _cart.OriginPoint.Y + _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(4, New Point2d(_cart.OriginPoint.X - _cart.SquareSize * _x, _cart.OriginPoint.Y + _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.Closed = True
                    _extremes.eat(_cellpoly)
                    _cells.Add(New CellClass(_cellpoly, -1))
                Next
            Next
            _cell_addedx += (_xto - _xfrom)
            _cell_addedy += (_yto - _yfrom)
        End If

        'bottom
        _xfrom = Math.Abs(Math.Floor((_cart.OriginPoint.X - _maxP.X) / _cart.SquareSize))
        _yfrom = Math.Abs(Math.Floor((_cart.OriginPoint.Y - _maxP.Y) / _cart.SquareSize))
        _xto = Math.Abs(Math.Floor((_cart.OriginPoint.X - _minP.X) / _cart.SquareSize))
        _yto = Math.Abs(Math.Floor((_cart.OriginPoint.Y - _minP.Y) / _cart.SquareSize))
        If _cart.OriginPoint.X < _maxP.X Then
            _xfrom = 0
            _xto = Math.Abs(Math.Floor((_cart.OriginPoint.X - _minP.X) / _cart.SquareSize))
        End If
        If _cart.OriginPoint.Y < _maxP.Y Then
            _yfrom = 0
            _yto = Math.Abs(Math.Floor((_cart.OriginPoint.Y - _minP.Y) / _cart.SquareSize))
        End If
        If _cart.OriginPoint.X >= _minP.X And _cart.OriginPoint.Y >= _minP.Y Then
            For _y = _yfrom To _yto
                For _x = _xfrom To _xto
                    Dim _cellpoly As New Polyline
                    _cellpoly.AddVertexAt(0, New Point2d(_cart.OriginPoint.X - _cart.SquareSize * _x, _cart.OriginPoint.Y - _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(1, New Point2d(_cart.OriginPoint.X - _cart.SquareSize * _x, _cart.OriginPoint.Y - _cart.SquareSize - _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(2, New Point2d(_cart.OriginPoint.X - _cart.SquareSize - _cart.SquareSize * _x, _cart.OriginPoint.Y - _cart.SquareSize - _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(3, New Point2d(_cart.OriginPoint.X - _cart.SquareSize - _cart.SquareSize * _x, _cart.OriginPoint.Y - _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(4, New Point2d(_cart.OriginPoint.X - _cart.SquareSize * _x, _cart.OriginPoint.Y - _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.Closed = True
                    _extremes.eat(_cellpoly)
                    _cells.Add(New CellClass(_cellpoly, -1))
                Next
            Next
            _cell_addedx += (_xto - _xfrom)
            _cell_addedy += (_yto - _yfrom)
        End If

        ' Squares right of and below the origin. In the example x runs 0..2 and y 0. That brings
        ' the sums to 6 and 2, while the grid holds 15 squares in 5 columns and 3 rows.
        _xfrom = Math.Abs(Math.Floor((_minP.X - _cart.OriginPoint.X) / _cart.SquareSize))
        _yfrom = Math.Abs(Math.Floor((_cart.OriginPoint.Y - _maxP.Y) / _cart.SquareSize))
        _xto = Math.Abs(Math.Floor((_maxP.X - _cart.OriginPoint.X) / _cart.SquareSize))
        _yto = Math.Abs(Math.Floor((_cart.OriginPoint.Y - _minP.Y) / _cart.SquareSize))
        If _cart.OriginPoint.X > _minP.X Then
            _xfrom = 0
            _xto = Math.Abs(Math.Floor((_maxP.X - _cart.OriginPoint.X) / _cart.SquareSize))
        End If
        If _cart.OriginPoint.Y < _maxP.Y Then
            _yfrom = 0
            _yto = Math.Abs(Math.Floor((_cart.OriginPoint.Y - _minP.Y) / _cart.SquareSize))
        End If
        If _cart.OriginPoint.X <= _maxP.X And _cart.OriginPoint.Y >= _minP.Y Then
            For _y = _yfrom To _yto
                For _x = _xfrom To _xto
                    Dim _cellpoly As New Polyline
                    _cellpoly.AddVertexAt(0, New Point2d(_cart.OriginPoint.X + _cart.SquareSize * _x, _cart.OriginPoint.Y - _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(1, New Point2d(_cart.OriginPoint.X + _cart.SquareSize * _x, _cart.OriginPoint.Y - _cart.SquareSize - _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(2, New Point2d(_cart.OriginPoint.X + _cart.SquareSize + _cart.SquareSize * _x, _cart.OriginPoint.Y - _cart.SquareSize - _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(3, New Point2d(_cart.OriginPoint.X + _cart.SquareSize + _cart.SquareSize * _x, _cart.OriginPoint.Y - _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.AddVertexAt(4, New Point2d(_cart.OriginPoint.X + _cart.SquareSize * _x, _cart.OriginPoint.Y - _cart.SquareSize * _y), 0.0, 0.0, 0.0)
                    _cellpoly.Closed = True
                    _extremes.eat(_cellpoly)
                    _cells.Add(New CellClass(_cellpoly, -1))
                Next
            Next
            _cell_addedx += (_xto - _xfrom)
            _cell_addedy += (_yto - _yfrom)
        End If

        Dim _p1, _p2 As Point2d

        'get columns
        Dim _xlist As New List(Of Double)
        ' A column's center is the midpoint of vertices 0 and 3. Duplicates are found by exact
        ' Double equality, which works because squares in one column compute their center with the
        ' same expression whatever their row. In the example the centers are -15, -5, 5, 15 and
        ' 25.
        For Each _cl As CellClass In _cells
            _p1 = _cl.Cell.GetPoint2dAt(0)
            _p2 = _cl.Cell.GetPoint2dAt(3)
            If Not _xlist.Contains((_p1.X + _p2.X) / 2) Then _xlist.Add((_p1.X + _p2.X) / 2)
        Next
        _xlist.Sort()

        'create columns collection and assign cells id
        _columns = New List(Of cartcolumnclass)
        ' Columns are numbered from 1 in ascending center X, measured in the frame rotated by
        ' -Angle.
        For _i = 0 To _xlist.Count - 1
            _columns.Add(New cartcolumnclass(_i + 1, _xlist.Item(_i), _cart.SquareSize))
        Next

        Dim _pt1, _pt2 As Point2d
        'snake cut
        Dim _xdirection As Integer = 1
        Dim _ydirection As Integer = 1
        ' The snake is rebuilt on each call in the rotated frame. It spans the min and max fields
        ' of _extremes, which is fed every square, and its pass counts come from the sums rather
        ' than the column count.
        _cart.SnakePolyline = New Polyline
        'x 
        For z = 0 To _cell_addedx
            ' Vertical passes alternate direction, up when _xdirection is positive and down otherwise.
            ' Consecutive passes thus join into a serpentine one square apart, starting at min_x.
            If _xdirection > 0 Then
                _pt1 = New Point2d(_extremes.min_x + _cart.SquareSize * z, _extremes.min_y)
                _pt2 = New Point2d(_extremes.min_x + _cart.SquareSize * z, _extremes.max_y)
            Else
                _pt1 = New Point2d(_extremes.min_x + _cart.SquareSize * z, _extremes.max_y)
                _pt2 = New Point2d(_extremes.min_x + _cart.SquareSize * z, _extremes.min_y)
            End If
            ' Appending at NumberOfVertices adds at the end, so each pass joins the previous
            ' pass's end by a straight segment along min_y or max_y. In the example, sum 6 gives
            ' seven passes at min_x plus 0 to 60.
            _cart.SnakePolyline.AddVertexAt(_cart.SnakePolyline.NumberOfVertices, _pt1, 0.0, 0.0, 0.0)
            _cart.SnakePolyline.AddVertexAt(_cart.SnakePolyline.NumberOfVertices, _pt2, 0.0, 0.0, 0.0)
            _xdirection = _xdirection * -1
        Next
        ' An Integer in a Boolean test is True when nonzero, so this runs only for odd
        ' _cell_addedx. Either way _xdirection leaves this block at -1 and the number of vertical
        ' passes is odd. With _cell_addedx 3 the loop makes 4 passes and returns _xdirection to 1, and
        ' this adds a fifth at min_x + 4 * SquareSize.
        If _cell_addedx Mod 2 Then
            If _xdirection > 0 Then
                _pt1 = New Point2d(_extremes.min_x + _cart.SquareSize * (_cell_addedx + 1), _extremes.min_y)
                _pt2 = New Point2d(_extremes.min_x + _cart.SquareSize * (_cell_addedx + 1), _extremes.max_y)
            Else
                _pt1 = New Point2d(_extremes.min_x + _cart.SquareSize * (_cell_addedx + 1), _extremes.max_y)
                _pt2 = New Point2d(_extremes.min_x + _cart.SquareSize * (_cell_addedx + 1), _extremes.min_y)
            End If
            _cart.SnakePolyline.AddVertexAt(_cart.SnakePolyline.NumberOfVertices, _pt1, 0.0, 0.0, 0.0)
            _cart.SnakePolyline.AddVertexAt(_cart.SnakePolyline.NumberOfVertices, _pt2, 0.0, 0.0, 0.0)
            _xdirection = _xdirection * -1
        End If

        ' _xdirection is always -1 here. So the horizontal passes step down one square each from
        ' max_y, _cell_addedy + 1 of them, alternating direction.
        _ydirection = _xdirection
        'y
        For z = 0 To _cell_addedy
            If _ydirection > 0 Then
                ' Each pass lies z squares below max_y; with sum 2 the passes sit at max_y, max_y
                ' - 10 and max_y - 20. The last vertical pass ends at max_y and the first
                ' horizontal pass starts at min_x, so they are joined along the top edge.
                _pt1 = New Point2d(_extremes.max_x, _extremes.max_y + (_cart.SquareSize * z * _xdirection))
                _pt2 = New Point2d(_extremes.min_x, _extremes.max_y + (_cart.SquareSize * z * _xdirection))
            Else
                _pt1 = New Point2d(_extremes.min_x, _extremes.max_y + (_cart.SquareSize * z * _xdirection))
                _pt2 = New Point2d(_extremes.max_x, _extremes.max_y + (_cart.SquareSize * z * _xdirection))
            End If
            _cart.SnakePolyline.AddVertexAt(_cart.SnakePolyline.NumberOfVertices, _pt1, 0.0, 0.0, 0.0)
            _cart.SnakePolyline.AddVertexAt(_cart.SnakePolyline.NumberOfVertices, _pt2, 0.0, 0.0, 0.0)
            _ydirection = _ydirection * -1
        Next

        ' Left open so the last horizontal pass is not joined back to the first vertex.
        _cart.SnakePolyline.Closed = False

        'rotate
        For Each _cl As CellClass In _cells
            ' Turns each square by +Angle about OriginPoint into the drawing's orientation; the
            ' column centers computed above stay in the unrotated frame.
            _cl.Cell.TransformBy(Matrix3d.Rotation(_cart.Angle, Vector3d.ZAxis, _cart.OriginPoint))
        Next

        _cart.SnakePolyline.TransformBy(Matrix3d.Rotation(_cart.Angle, Vector3d.ZAxis, _cart.OriginPoint))

        _cart.Boundary.TransformBy(Matrix3d.Rotation(_cart.Angle, Vector3d.ZAxis, _cart.OriginPoint))

        ' The cells reach _cart only after all rotations, replacing any earlier list.
        _cart.Cells = _cells

    End Sub


    ''' <summary>
    ''' Returns True only when the point lies in a face of the region built from the polyline. A
    ''' point on an edge or vertex returns that entity instead of a face, so it counts as outside.
    ''' Any exception while building or testing the region gives False.
    ''' </summary>
    Friend Shared Function IsPointInsidePLine(ByVal _pline As Polyline, ByVal _point As Point3d) As Boolean

        Dim _rgn As Region = Nothing
        Dim _pls As New DBObjectCollection
        Dim _sPtLocation As BoundaryRepresentation.PointContainment = BoundaryRepresentation.PointContainment.Outside

        Try
            ' Sets Closed on the caller's own polyline, and the change remains after the call
            ' returns; the region is built from a closed loop.
            _pline.Closed = True
            _pls.Add(_pline)
            ' Only the first region in the returned collection is tested.
            _rgn = CType(Region.CreateFromCurves(_pls)(0), Region)
            Using _brep As New BoundaryRepresentation.Brep(_rgn)
                Using _ent As BoundaryRepresentation.BrepEntity = _brep.GetPointContainment(_point, _sPtLocation)
                    Dim _face As BoundaryRepresentation.Face = _
                        TryCast(_ent, BoundaryRepresentation.Face)
                    If _face IsNot Nothing Then Return True
                End Using
            End Using
        Catch ex As System.Exception
            Return False
        Finally
            ' The region is disposed on every path, including the early True return from inside
            ' the Using blocks.
            If _rgn IsNot Nothing Then _rgn.Dispose()
        End Try

        Return False

    End Function

End Class
