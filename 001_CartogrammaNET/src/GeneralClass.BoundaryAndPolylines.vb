' Geometry helpers for a cartogram built on Civil 3D surfaces. The border polylines of a base TIN
' surface and a compare TIN surface are combined into the cartogram boundary. The grid origin is
' then repositioned relative to that boundary, and grid XLines are ordered along a line that
' crosses the grid. Other routines copy, clean and convert polylines, test whether a cell lies on
' a surface, and drape polylines on a volume surface through the COM model space. Point lookups
' match within a fixed 0.001 tolerance or the configured minimum distance.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports CartogrammaNET.ConstantModule
Imports System.Windows.Input
Imports System.Collections
Partial Friend Class GeneralClass
    Friend Shared Sub MoveOriginPointInsideBoundary(ByRef Cart As CartogrammClass,
                                                                                  ByRef btr As BlockTableRecord,
                                                                                  ByRef trans As Transaction, _db As Database)
        ' The editor is needed only for the current UCS, which is used to compare the origin and
        ' the closest boundary point in user coordinates.
        Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        ' NewOriginPoint starts as the origin flattened to Z = 0, so it is still set when the
        ' origin lies on or inside the boundary and the method returns early.
        Cart.NewOriginPoint = New Point3d(Cart.OriginPoint.X, Cart.OriginPoint.Y, 0)
        ' On-boundary is tested first with tolerance 0.0001, because a point exactly on the edge
        ' may not count as inside for IsPointInsideBoundary.
        If IsPointOnPolyline(Cart.Boundary, Cart.OriginPoint, 0.0001) Then
            Exit Sub
        Else
            If IsPointInsideBoundary(Cart.Boundary, Cart.OriginPoint, btr, trans) Then
                Exit Sub
            Else
                ' With extend set to True, the closest point may lie on the extension of an end
                ' segment. Only the sign of its offset from the origin is used below.
                Dim plinesegpoint As Point3d = Cart.Boundary.GetClosestPointTo(Cart.OriginPoint, True)
                Dim PlineSegPtUCS As Point3d = plinesegpoint.TransformBy(ed.CurrentUserCoordinateSystem.Inverse)
                Dim OriginPointX As Double = Cart.OriginPoint.TransformBy(ed.CurrentUserCoordinateSystem.Inverse).X
                Dim OriginPointY As Double = Cart.OriginPoint.TransformBy(ed.CurrentUserCoordinateSystem.Inverse).Y

                ' Step direction in radians: the angle of the UCS X axis in the world XY plane,
                ' plus the cartogram's own rotation.
                Dim ANGLE As Double = ed.CurrentUserCoordinateSystem.CoordinateSystem3d.Xaxis.AngleOnPlane(New Plane(Point3d.Origin, Vector3d.ZAxis))
                ANGLE = ANGLE + Cart.Angle
                Dim DirX As Integer = 1
                Dim DirY As Integer = 1
                Dim SINANGLE As Double = Math.Sin(ANGLE)
                Dim COSANGLE As Double = Math.Cos(ANGLE)
                ' When the sine is zero both factors become 1, so the step is diagonal. For
                ' example, SquareSize 10, origin (0,0) and closest point (5,-3) give DirX 1 and
                ' DirY -1, and the first step lands at (10,-10).
                If Math.Sin(ANGLE) = 0 Or Math.Sin(ANGLE) = 0 Then

                    SINANGLE = 1
                    COSANGLE = 1
                End If

                ' DirX and DirY are the signs of the offset from the origin toward the boundary,
                ' measured in UCS. The steps move the origin along that quadrant.
                If PlineSegPtUCS.X - OriginPointX < 0 Then
                    DirX = -1
                End If
                If PlineSegPtUCS.Y - OriginPointY < 0 Then
                    DirY = -1
                End If
                Dim NewOriginX As Double
                Dim NewOriginY As Double
                ' When the signs differ, sine and cosine swap roles between X and Y, so the step
                ' follows the rotated grid axes in that quadrant.
                If DirX * DirY < 0 Then
                    NewOriginX = Cart.OriginPoint.X + Cart.SquareSize * SINANGLE * DirX
                    NewOriginY = Cart.OriginPoint.Y + Cart.SquareSize * COSANGLE * DirY
                Else
                    NewOriginX = Cart.OriginPoint.X + Cart.SquareSize * COSANGLE * DirX
                    NewOriginY = Cart.OriginPoint.Y + Cart.SquareSize * SINANGLE * DirY
                End If
                ' Stepping continues by one SquareSize while the candidate reports inside the
                ' boundary. The result is the first stepped point that is not inside, which may be
                ' the first step itself.
                While IsPointInsideBoundary(Cart.Boundary, New Point3d(NewOriginX, NewOriginY, 0), btr, trans)
                    If DirX * DirY < 0 Then
                        NewOriginX = NewOriginX + Cart.SquareSize * SINANGLE * DirX
                        NewOriginY = NewOriginY + Cart.SquareSize * COSANGLE * DirY

                    Else
                        NewOriginX = NewOriginX + Cart.SquareSize * COSANGLE * DirX
                        NewOriginY = NewOriginY + Cart.SquareSize * SINANGLE * DirY
                    End If
                End While
                Cart.NewOriginPoint = New Point3d(NewOriginX, NewOriginY, 0)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the polyline's vertices as a closed ring: the first point is appended unless the
    ''' last vertex already matches it in X and Y. Z is not compared and bulges are ignored. At
    ''' least one vertex is required, because index 0 is read.
    ''' </summary>
    Friend Shared Function getpoint3dcollectionfrompolyline(_pline As Polyline) As Point3dCollection
        Dim p3dcollection As New Point3dCollection
        For i = 0 To _pline.NumberOfVertices - 1
            p3dcollection.Add(_pline.GetPoint3dAt(i))
        Next

        Dim firstpoint As New Point3d
        Dim lastpoint As New Point3d
        firstpoint = p3dcollection(0)
        lastpoint = p3dcollection(p3dcollection.Count - 1)

        If firstpoint.X <> lastpoint.X Or firstpoint.Y <> lastpoint.Y Then
            p3dcollection.Add(New Point3d(firstpoint.X, firstpoint.Y, firstpoint.Z))
        End If

        Return p3dcollection
    End Function
    ''' <summary>
    ''' Tests whether a cell touches the surface by sampling midpoints between each vertex and the
    ''' vertex two places further on. For a quadrilateral, these are the midpoints of its diagonals.
    ''' </summary>
    Friend Shared Function iscellonsurf(ByVal _cell As Polyline, _surf As Autodesk.Civil.DatabaseServices.TinSurface) As Boolean

        ' Cells with fewer than three vertices make this loop empty, so they return False.
        For i = 0 To _cell.NumberOfVertices - 3
            Dim pt1 As Point2d = _cell.GetPoint2dAt(i)
            Dim pt2 As Point2d = _cell.GetPoint2dAt(i + 2)
            Dim x As Double = (pt1.X + pt2.X) / 2
            Dim y As Double = (pt1.Y + pt2.Y) / 2
            Dim point As New Point3d(x, y, 0)
            Try
                ' Only sample points inside the cell count. FindElevationAtXY throws when the
                ' point is off the surface, the exception is swallowed, and the next sample is
                ' tried.
                If IsPointInsidePLine(_cell, point) Then
                    _surf.FindElevationAtXY(x, y)
                    Return True
                End If
            Catch ex As Exception
            End Try
        Next
        Return False
    End Function
    ''' <summary>
    ''' Builds a 3D polyline in COM model space whose vertices take their Z from the volume surface.
    ''' Vertices where the elevation lookup fails are left out.
    ''' </summary>
    Friend Shared Function plinecomfromnet(_plinenet As Polyline, _acaddoc As AcadDocument, _tempsurf As Autodesk.Civil.DatabaseServices.TinVolumeSurface) As Acad3DPolyline
        Dim pointcoord As New List(Of Double)
        For i = 0 To _plinenet.NumberOfVertices - 1
            Dim vertexcoords As New List(Of Double)
            Dim point As Point2d = _plinenet.GetPoint2dAt(i)
            Dim z As Double
            Try
                z = _tempsurf.FindElevationAtXY(point.X, point.Y)
                vertexcoords.Add(point.X)
                vertexcoords.Add(point.Y)
                vertexcoords.Add(z)
            Catch ex As Exception
            End Try

            ' A vertex off the surface leaves vertexcoords short of three values.
            If vertexcoords.Count = 3 Then
                pointcoord.AddRange(vertexcoords.ToArray)
            End If
        Next

        ' The coordinate list grows in triples, so more than 3 values means at least two vertices.
        ' A single-vertex or empty result returns Nothing instead of a degenerate 3D polyline.
        If pointcoord.Count > 3 Then
            Return _acaddoc.ModelSpace.Add3DPoly(pointcoord.ToArray)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Converts a parcel into a CellClass. Every parcel loop becomes a closed polyline built from
    ''' the start points of its segments, so arcs become chords.
    ''' </summary>
    Friend Shared Function getcellfromparcel(_parcel As Autodesk.AECC.Interop.Land.AeccParcel) As CellClass
        Dim parcelloop As Autodesk.AECC.Interop.Land.AeccParcelLoop
        Dim lLoops As New List(Of Polyline)
        For i = 0 To _parcel.ParcelLoops.Count - 1
            parcelloop = _parcel.ParcelLoops(i)
            Dim lLoop As New Polyline
            For j = 0 To parcelloop.Count - 1
                Dim sideel As Autodesk.AECC.Interop.Land.AeccParcelSegmentElement = parcelloop(j)
                lLoop.AddVertexAt(lLoop.NumberOfVertices, New Point2d(sideel.StartX, sideel.StartY), 0, 0, 0)
            Next
            lLoop.Closed = True
            lLoops.Add(lLoop)
        Next
        Dim indOuter As Integer = 0
        ' The loop with the largest area is taken as the outer ring. At least one loop is
        ' required, because lLoops(0) is read. On equal areas, the earlier loop wins.
        Dim maxarea As Double = lLoops(0).Area
        For i = 1 To lLoops.Count - 1
            Dim crarea As Double = lLoops(i).Area
            If crarea > maxarea Then
                maxarea = crarea
                indOuter = i
            End If
        Next
        Dim ccell As New CellClass
        For i = 0 To lLoops.Count - 1
            If i = indOuter Then
                ccell = New CellClass(lLoops(i), -1)
                Exit For
            End If
        Next

        ' Every loop except the outer one goes into the cell's Loops collection.
        For i = 0 To lLoops.Count - 1
            If Not i = indOuter Then
                ccell.Loops.Add(lLoops(i))
            End If
        Next
        Return ccell
    End Function
    ''' <summary>
    ''' Deletes the first Civil 3D surface style whose name matches. If Delete throws, the search
    ''' continues in case another style has the same name.
    ''' </summary>
    Friend Shared Sub DeleteSurfStyle(_stylename As String)
        Dim aeccDoc As Autodesk.AECC.Interop.UiLand.AeccDocument
        aeccDoc = CType(CType(Application.AcadApplication, AcadApplication).GetInterfaceObject(c_AeccVersion), Autodesk.AECC.Interop.UiLand.AeccApplication).ActiveDocument
        For i = 0 To aeccDoc.SurfaceStyles.Count - 1
            If aeccDoc.SurfaceStyles(i).Name = _stylename Then
                Try
                    aeccDoc.SurfaceStyles(i).Delete()
                Catch ex As Exception
                    Continue For
                End Try

                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds each intersection point of the two polylines as a vertex of the first polyline, and
    ''' also of the second when _insert2 is True. The tolerance is 0.001.
    ''' </summary>
    Friend Shared Sub insertintersectionpoints(ByRef _pline1 As Polyline,
                                              ByRef _pline2 As Polyline,
                                              Optional ByVal _insert2 As Boolean = False)
        Dim Point3dCol As New Point3dCollection
        Point3dCol = GetIntersectionPointsPLinePLine2(_pline1, _pline2, Intersect.OnBothOperands)

        For Each _point In Point3dCol
            InsertPointIntoPline(_pline1, _point, 0.001)
            If _insert2 Then
                InsertPointIntoPline(_pline2, _point, 0.001)
            End If

        Next

    End Sub
    ''' <summary>
    ''' Returns a new, closed polyline that keeps a vertex only when it is more than 0.001 from the
    ''' last kept vertex. Bulges and widths are set to zero. The input must have at least one
    ''' vertex.
    ''' </summary>
    Friend Shared Function cleanuppline(_pline As Polyline) As Polyline
        Dim cleanedpline As New Polyline
        Dim ipoint As Point2d = New Point2d
        ipoint = Nothing
        cleanedpline.AddVertexAt(0, _pline.GetPoint2dAt(0), 0, 0, 0)
        ipoint = (cleanedpline.GetPoint2dAt(cleanedpline.NumberOfVertices - 1))
        For i = 1 To _pline.NumberOfVertices - 1
            Dim dist As Double = ipoint.GetDistanceTo(_pline.GetPoint2dAt(i))

            If dist > 0.001 Then
                cleanedpline.AddVertexAt(cleanedpline.NumberOfVertices, _pline.GetPoint2dAt(i), 0, 0, 0)
                ipoint = (cleanedpline.GetPoint2dAt(cleanedpline.NumberOfVertices - 1))
            End If
        Next
        cleanedpline.Closed = True
        Return cleanedpline
    End Function
    ''' <summary>
    ''' Copies vertices, bulges and the Closed flag into a new polyline outside any database. Widths
    ''' are reset to zero.
    ''' </summary>
    Friend Shared Function plinedublicate(_pline As Polyline) As Polyline
        Dim outpline As New Polyline
        For i = 0 To _pline.NumberOfVertices - 1
            outpline.AddVertexAt(i, _pline.GetPoint2dAt(i), _pline.GetBulgeAt(i), 0, 0)
        Next

        outpline.Closed = _pline.Closed

        Return outpline
    End Function

    ''' <summary>
    ''' Reorders XLines by where they cross a line through the grid. A probe XLine runs from the
    ''' origin at Cart.Angle. The farthest crossing on each side of the origin becomes Host1 or
    ''' Host2. The XLines are then sorted by distance from Host2's end along the line from Host2's
    ''' end to Host1's end.
    ''' </summary>
    Friend Shared Sub SortXLines(ByRef XLines As List(Of XLine), Cart As CartogrammClass, ByRef btr As Object, ByRef trans As Object)

        ' Create a SortedList with the distance as
        ' Key and cline XLine as Value
        Dim sorted As New SortedList()
        Dim value As IList = Nothing
        Dim intersection As Point3dCollection
        Dim x As XLine
        '---------------Define basepoint and secondpoint ---------------
        Dim basepoint As Point3d = Cart.OriginPoint
        Dim secondpoint As Point3d = New Point3d(basepoint.X + (Cart.SquareSize * Math.Cos(Cart.Angle)), basepoint.Y + (Cart.SquareSize * Math.Sin(Cart.Angle)), 0)
        '---------------Create xline ---------------
        Dim checkxline As New XLine
        checkxline.BasePoint = basepoint
        checkxline.SecondPoint = secondpoint

        Dim lengthHost1 As Double = 0
        Dim lengthHost2 As Double = 0

        Dim Host1 As Line = Nothing
        Dim Host2 As Line = Nothing

        '---------------Cycle to find Host1 and Host2 ---------------
        For Each cline In XLines

            intersection = New Point3dCollection
            intersection = GetIntersectionPointsXLineXLine(cline, checkxline, Intersect.OnBothOperands)

            ' Parallel XLines yield no intersection and are ignored when choosing the hosts.
            If intersection.Count = 1 Then

                Dim line As New Line
                line.StartPoint = Cart.OriginPoint
                line.EndPoint = intersection(0)
                '---------------Find Host1 ---------------
                If line.Angle < Math.PI Then
                    If line.Length > lengthHost1 Then
                        lengthHost1 = line.Length
                        Host1 = line
                    End If

                Else
                    If line.Length > lengthHost2 Then
                        lengthHost2 = line.Length
                        Host2 = line
                    End If
                End If

            End If

        Next

        ' If either side has no crossing, XLines is left unchanged.
        If Not Host1 Is Nothing And Not Host2 Is Nothing Then
            '---------------Cycle to sort XLines by distance ---------------
            checkxline = New XLine
            checkxline.BasePoint = Host2.EndPoint
            checkxline.SecondPoint = Host1.EndPoint
            For Each cline In XLines
                intersection = GetIntersectionPointsXLineXLine(cline, checkxline, Intersect.OnBothOperands)

                If intersection.Count = 1 Then
                    Try
                        ' SortedList rejects duplicate keys. An XLine whose crossing distance
                        ' equals an earlier one throws, is skipped, and is dropped from the
                        ' result, as are XLines that do not cross the host line.
                        sorted.Add(TwoPoints3dDistance(checkxline.BasePoint,
                                                       intersection(0)), cline)
                    Catch ex As Exception
                        Continue For
                    End Try

                End If

            Next


            XLines = New List(Of XLine)
            ' Copy the sorted values
            ' back into XLines
            value = sorted.GetValueList()

            For i = 0 To value.Count - 1
                x = New XLine
                x = value(i)
                XLines.Add(x)
            Next i
        End If

    End Sub
    ''' <summary>
    ''' Reads each vertex of the 3D polyline and keeps only its X and Y. Every vertex is inserted at
    ''' index 0, so the 2D polyline lists the vertices in reverse order.
    ''' </summary>
    Friend Shared Function Pline3dToPline2d(ByVal Pline3D As Polyline3d, ByVal btr As BlockTableRecord, ByVal trans As Transaction) As Polyline
        Dim Pline2D As New Polyline
        Dim iArray As ObjectId() = Pline3D.Cast(Of ObjectId).ToArray()
        Dim vertex As PolylineVertex3d
        For i = 0 To iArray.Length - 1
            vertex = iArray(i).GetObject(OpenMode.ForRead)
            Pline2D.AddVertexAt(0, New Point2d(vertex.Position.X, vertex.Position.Y), 0.0, 0.0, 0.0)
        Next

        Return Pline2D
    End Function
    Friend Shared Sub GetBoundary(ByRef Cart As CartogrammClass, ByRef btr As Object, ByRef Trans As Transaction, CartID As String)
        Dim baseboundary As New Polyline
        Dim compareboundary As New Polyline

        Dim BaseBoundaryId As New ObjectIdCollection
        Dim CompareBoundaryId As New ObjectIdCollection

        Try
            ' If extraction fails, the ID collection stays empty and the method exits below,
            ' leaving Cart.Boundary and WithOutBoundary unchanged.
            BaseBoundaryId = CType(Cart.BaseSurface, Autodesk.Civil.DatabaseServices.TinSurface).ExtractBorder(Autodesk.Civil.SurfaceExtractionSettingsType.Model)
        Catch ex As Exception

        End Try

        Dim lPline As New List(Of Polyline)
        For Each _id In BaseBoundaryId

            Dim _entity As Entity = _id.GetObject(OpenMode.ForWrite)
            Dim tempplinestr As String = _entity.GetType.ToString.ToLower
            Select Case tempplinestr
                Case "autodesk.autocad.databaseservices.polyline"
                    Dim _pline As New Polyline
                    _pline = _id.GetObject(OpenMode.ForWrite)
                    lPline.Add(_pline)
                ' A 3D border is replaced by a new 2D polyline, and the extracted 3D entity is
                ' erased. A 2D border is used as the database object itself.
                Case "autodesk.autocad.databaseservices.polyline3d"
                    Dim _pline As New Polyline
                    _pline = Pline3dToPline2d(_id.GetObject(OpenMode.ForWrite), btr, Trans)
                    _entity.Erase(True)
                    lPline.Add(_pline)
            End Select
        Next

        If lPline.Count = 0 Then
            Exit Sub
        Else
            baseboundary = lPline(0)
        End If

        ' Of several extracted borders, the one with the largest area is taken as the surface's
        ' boundary.
        For Each _pline In lPline
            If _pline.Area > baseboundary.Area Then
                baseboundary = _pline
            End If
        Next

        Try
            CompareBoundaryId = CType(Cart.CompareSurface, Autodesk.Civil.DatabaseServices.TinSurface).ExtractBorder(Autodesk.Civil.SurfaceExtractionSettingsType.Model)
        Catch ex As Exception

        End Try

        lPline = New List(Of Polyline)
        For Each _id In CompareBoundaryId

            Dim _entity As Entity = _id.GetObject(OpenMode.ForWrite)
            Dim tempplinestr As String = _entity.GetType.ToString.ToLower
            Select Case tempplinestr
                Case "autodesk.autocad.databaseservices.polyline"
                    Dim _pline As New Polyline
                    _pline = _id.GetObject(OpenMode.ForWrite)
                    lPline.Add(_pline)
                Case "autodesk.autocad.databaseservices.polyline3d"
                    Dim _pline As New Polyline
                    _pline = Pline3dToPline2d(_id.GetObject(OpenMode.ForWrite), btr, Trans)
                    _entity.Erase(True)
                    lPline.Add(_pline)
            End Select
        Next

        If lPline.Count = 0 Then
            Exit Sub
        Else
            compareboundary = lPline(0)
        End If

        For Each _pline In lPline
            If _pline.Area > compareboundary.Area Then
                compareboundary = _pline
            End If
        Next
        ' Both surface borders are combined with an intersect operation in CropSquare, and then
        ' with any boundary already set on the cartogram.
        CropSquare(compareboundary, baseboundary, BooleanOperationType.BoolIntersect, btr, Trans, False)

        If Not Cart.Boundary Is Nothing Then
            CropSquare(baseboundary, Cart.Boundary, BooleanOperationType.BoolIntersect, btr, Trans, False)
            Cart.WithOutBoundary = False
        Else
            ' Without a user boundary, the base surface border becomes the boundary, and
            ' WithOutBoundary records that case.
            Cart.Boundary = baseboundary
            Cart.WithOutBoundary = True
        End If
        Cart.Boundary.Layer = NameLayerMesh
        ' A boundary converted from a 3D border is not yet in the database, so it is appended
        ' here. Borders already in the database are not appended again.
        If Cart.Boundary.Database Is Nothing Then
            AppendEntity(Cart.Boundary, btr, Trans, 7, 0)
        End If
        ' The boundary is left open for write, so later steps can modify it within the same
        ' transaction.
        If Not Cart.Boundary.IsWriteEnabled Then
            Cart.Boundary.UpgradeOpen()
        End If


    End Sub

    ''' <summary>
    ''' Matches on X and Y only, ignoring Z, with an inclusive tolerance of 0.001.
    ''' </summary>
    Friend Shared Function IsPoint3dCollectionHasPoint2d(ByVal PointCollection As List(Of Point3d), ByVal Point As Point2d) As Boolean
        For Each _point In PointCollection
            If TwoPoints2dDistance(New Point2d(_point.X, _point.Y), Point) <= 0.001 Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Full 3D distance match with an inclusive tolerance of 0.001.
    ''' </summary>
    Friend Shared Function IsPoint3dCollectionHasPoint(ByVal PointCollection As List(Of Point3d), ByVal Point As Point3d) As Boolean
        For Each _point In PointCollection
            If TwoPoints3dDistance(_point, Point) <= 0.001 Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' A point counts as present when it is strictly closer than the configured minimum distance,
    ''' which is set in Settings rather than fixed.
    ''' </summary>
    Friend Shared Function IsPoint3dCollectionHasPointMinDist(ByVal PointCollection As List(Of Point3d), ByVal Point As Point3d) As Boolean
        For Each _point In PointCollection
            If TwoPoints3dDistance(_point, Point) < ConstantModule.Settings.MinPointsDistValue Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
