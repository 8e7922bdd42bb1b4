' Provides planar geometry helpers for a cartogram built from polyline cells. Thin wrappers around
' IntersectWith return an empty collection instead of throwing. A routine cuts every cell of a
' CartogrammClass along a null contour, and builders make horizontal and vertical traverse
' segments. The splitter uses the intersection helpers and GetPointIndex, which maps a point to a
' polyline parameter so that vertex ranges on the cell and on the contour can be sliced. Each
' traverse builder casts a ray from a base point and ends the segment either at a crossing with
' the cartogram's XBorder or at a fixed distance.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports AD = Autodesk.AutoCAD.ApplicationServices.Application
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Math
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.Aec

Partial Friend Class GeneralClass
    ''' <summary>
    ''' calculate intersection points of a ray with an polyline
    ''' </summary>
    Friend Shared Function GetIntersectionPointsRayPLine(ByVal Ray As Ray, ByVal PLine2 As Polyline, Optional ByVal ExtendOption As Intersect = 0) As Point3dCollection
        ' Intersections are computed as projected onto the XY plane through the origin, so Z
        ' differences between the ray and the polyline do not prevent a hit.
        Dim RayParallelPlane As New Plane(New Point3d(0, 0, 0), New Vector3d(0, 0, 1))
        Dim IntersectionPoints As New Point3dCollection
        Dim ptr As IntPtr
        ptr = Nothing
        ' Any exception from IntersectWith becomes an empty collection, so callers cannot tell a
        ' failure from a miss.
        Try
            ' The default ExtendOption 0 is Intersect.OnBothOperands, so only points lying on both
            ' the ray and the actual polyline segments are reported.
            Ray.IntersectWith(PLine2, ExtendOption, RayParallelPlane, IntersectionPoints, ptr, Nothing)
        Catch ex As Exception
            Return New Point3dCollection
        End Try
        Return IntersectionPoints
    End Function
    ''' <summary>
    ''' calculate intersection points of a ray with a line
    ''' </summary>
    Friend Shared Function GetIntersectionPointsRayLine(ByVal Ray As Ray, ByVal Line2 As Line, Optional ByVal ExtendOption As Intersect = 0) As Point3dCollection
        Dim RayParallelPlane As New Plane(New Point3d(0, 0, 0), New Vector3d(0, 0, 1))
        Dim IntersectionPoints As New Point3dCollection
        Dim ptr As IntPtr
        ptr = Nothing
        Try
            ' Same projection and error handling as the polyline variant; with the default option
            ' a point beyond the line's end points is not reported.
            Ray.IntersectWith(Line2, ExtendOption, RayParallelPlane, IntersectionPoints, ptr, Nothing)
        Catch ex As Exception
            Return New Point3dCollection
        End Try
        Return IntersectionPoints
    End Function
    ''' <summary>
    ''' calculate intersection points
    ''' </summary>
    Friend Shared Function GetIntersectionPointsPLineXLine(ByVal XLine As Xline, ByVal PLine2 As Polyline, Optional ByVal ExtendOption As Intersect = 0) As Point3dCollection
        Dim XLineParallelPlane As New Plane(New Point3d(0, 0, 0), New Vector3d(0, 0, 1))
        Dim IntersectionPoints As New Point3dCollection
        Dim ptr As IntPtr
        ptr = Nothing
        Try
            ' Same pattern as the ray helpers, with an infinite Xline as the first operand.
            XLine.IntersectWith(PLine2, ExtendOption, XLineParallelPlane, IntersectionPoints, ptr, Nothing)
        Catch ex As Exception
            Return New Point3dCollection
        End Try
        Return IntersectionPoints
    End Function
    ''' <summary>
    ''' calculate intersection points
    ''' </summary>
    Friend Shared Function GetIntersectionPointsXLineXLine(ByVal XLine As Xline, ByVal XLine2 As Xline, Optional ByVal ExtendOption As Intersect = 0) As Point3dCollection
        Dim XLineParallelPlane As New Plane(New Point3d(0, 0, 0), New Vector3d(0, 0, 1))
        Dim IntersectionPoints As New Point3dCollection
        Dim ptr As IntPtr
        ptr = Nothing
        Try
            ' Both operands are infinite, so the extend option does not limit the result; parallel
            ' Xlines give no points.
            XLine.IntersectWith(XLine2, ExtendOption, XLineParallelPlane, IntersectionPoints, ptr, Nothing)
        Catch ex As Exception
            Return New Point3dCollection
        End Try
        Return IntersectionPoints
    End Function
    ''' <summary>
    ''' split cell
    ''' </summary>
    Friend Shared Function SplitCellByNullContour(ByVal NullContour As Polyline, ByRef Cart As CartogrammClass, ByRef btr As Object, ByRef trans As Object) As Boolean
        ' Splits each cell crossed by NullContour. Crossings are inserted as vertices into both
        ' the cell and the contour, so NullContour is changed in place. The cell is rebuilt from
        ' its own arcs plus the contour stretches that lie inside it, and each inside stretch also
        ' yields a new cell. New cells are appended only after the main loop, so this call never
        ' splits them again. The function returns True in every case.
        Dim currCell As Polyline
        Dim IntersectionPoints As New Point3dCollection
        Dim Ind1 As Double
        Dim Ind2 As Double
        Dim curPoint1 As Point3d
        Dim curPoint2 As Point3d
        Dim Subscript1 As Integer
        Dim Subscript2 As Integer
        Dim pline As Polyline
        Dim joinedPline As New Polyline
        Dim subPline1 As Polyline
        Dim subPline2 As Polyline
        Dim newcells As New List(Of Polyline)
        ' The upper bound is fixed when the loop starts, and Cart.Cells only grows after the loop
        ' ends.
        For i As Integer = 0 To Cart.Cells.Count - 1
            pline = New Polyline()
            Dim crossingsbyindex As New SortedList
            currCell = Cart.Cells(i).Cell
            ' A cell with no crossings keeps its outline and goes straight to the inner-loop test
            ' at the end of the iteration.
            IntersectionPoints = GetIntersectionPointsPLinePLine(currCell, NullContour, 0)
            If IntersectionPoints.Count > 0 Then
                For j As Integer = 0 To IntersectionPoints.Count - 1
                    ' Inserting each crossing as a vertex into both polylines lets the later
                    ' GetPointIndex plus CInt lookups slice whole vertex ranges.
                    InsertPointIntoPline(currCell, IntersectionPoints(j), 0.001)
                    InsertPointIntoPline(NullContour, IntersectionPoints(j), 0.001)
                Next j
                For j As Integer = 0 To IntersectionPoints.Count - 1
                    Try
                        ' A duplicate index makes Add throw, which the empty Catch swallows, so
                        ' crossings mapping to the same contour vertex count once; a failing
                        ' GetPointIndex yields index 0.
                        Dim ind As Integer = CInt(GetPointIndex(NullContour, IntersectionPoints(j)))
                        crossingsbyindex.Add(ind, NullContour.GetPoint3dAt(ind))
                    Catch ex As Exception
                    End Try
                Next j
                ' The SortedList orders the crossings by their contour index, so crossings(0) and
                ' crossings(last) are the first and last crossings along the contour. At least one Add
                ' must have succeeded, or crossings(0) throws.
                Dim crossings As IList = crossingsbyindex.GetValueList
                ' Only the first and last crossings along the contour set the span of the cell
                ' that the rebuilt outline starts from.
                curPoint1 = currCell.GetClosestPointTo(CType(crossings(0), Autodesk.AutoCAD.Geometry.Point3d), False)
                curPoint2 = currCell.GetClosestPointTo(CType(crossings(crossings.Count - 1), Autodesk.AutoCAD.Geometry.Point3d), False)
                Ind1 = GetPointIndex(currCell, curPoint1)
                Ind2 = GetPointIndex(currCell, curPoint2)
                ' The subscripts are ordered so the slices below always run from the lower to the
                ' higher cell vertex.
                If Ind1 < Ind2 Then
                    Subscript1 = CInt(Ind1)
                    Subscript2 = CInt(Ind2)
                Else
                    Subscript1 = CInt(Ind2)
                    Subscript2 = CInt(Ind1)
                End If
                Dim tmpray1 As New Line
                tmpray1.StartPoint = currCell.GetPoint3dAt(0)
                tmpray1.EndPoint = curPoint1
                Dim tmpray2 As New Line
                tmpray2.StartPoint = currCell.GetPoint3dAt(0)
                tmpray2.EndPoint = curPoint2
                Dim ln As New Line
                ln.StartPoint = curPoint1
                ln.EndPoint = curPoint2
                Dim Count As Integer = 0
                ' If the chord between the two points is at least as long as either distance from
                ' cell vertex 0 to them, the outline wraps: Subscript2 to the last vertex, then 0
                ' to Subscript1. Example: vertex 0 at (0,0) and points at (10,0) and (0,10) give a
                ' chord of about 14.1, which exceeds 10, so the wrapping arc is used.
                If ln.Length >= tmpray1.Length Or ln.Length >= tmpray2.Length Then
                    For k As Integer = Subscript2 To currCell.NumberOfVertices - 1
                        pline.AddVertexAt(Count, currCell.GetPoint2dAt(k), 0, 0, 0)
                        Count += 1
                    Next k
                    For k As Integer = 0 To Subscript1
                        pline.AddVertexAt(Count, currCell.GetPoint2dAt(k), 0, 0, 0)
                        Count += 1
                    Next k
                Else
                    For k As Integer = Subscript1 To Subscript2
                        pline.AddVertexAt(Count, currCell.GetPoint2dAt(k), 0, 0, 0)
                        Count += 1
                    Next k
                End If
                ' Each pair of consecutive crossings along the contour gives one contour stretch
                ' and a matching cell arc.
                For j As Integer = 0 To crossings.Count - 2
                    Ind1 = GetPointIndex(NullContour, CType(crossings(j), Autodesk.AutoCAD.Geometry.Point3d))
                    Ind2 = GetPointIndex(NullContour, CType(crossings(j + 1), Autodesk.AutoCAD.Geometry.Point3d))
                    subPline1 = New Polyline
                    subPline2 = New Polyline
                    ' AddVertexAt(0) prepends, so subPline2 holds the contour stretch from Ind2
                    ' back to Ind1; if Ind1 > Ind2 the loop does not run and the stretch stays
                    ' empty.
                    For k As Double = Ind1 To Ind2
                        subPline2.AddVertexAt(0, NullContour.GetPoint2dAt(CInt(k)), 0, 0, 0)
                    Next k
                    Ind1 = GetPointIndex(currCell, CType(crossings(j), Autodesk.AutoCAD.Geometry.Point3d))
                    Ind2 = GetPointIndex(currCell, CType(crossings(j + 1), Autodesk.AutoCAD.Geometry.Point3d))
                    ' The swap keeps Ind1 <= Ind2 for the cell slice.
                    If Ind1 > Ind2 Then
                        Ind1 = GetPointIndex(currCell, CType(crossings(j + 1), Autodesk.AutoCAD.Geometry.Point3d))
                        Ind2 = GetPointIndex(currCell, CType(crossings(j), Autodesk.AutoCAD.Geometry.Point3d))
                    End If
                    curPoint1 = currCell.GetPoint3dAt(CInt(Ind1))
                    curPoint2 = currCell.GetPoint3dAt(CInt(Ind2))
                    tmpray1 = New Line
                    tmpray1.StartPoint = currCell.GetPoint3dAt(0)
                    tmpray1.EndPoint = curPoint1
                    tmpray2 = New Line
                    tmpray2.StartPoint = currCell.GetPoint3dAt(0)
                    tmpray2.EndPoint = curPoint2
                    ln = New Line
                    ln.StartPoint = curPoint1
                    ln.EndPoint = curPoint2
                    Count = 0
                    ' The chord test here chooses the opposite arc from the one used for the
                    ' outline above: a long chord takes the direct slice Ind1..Ind2, and a short
                    ' one wraps through vertex 0.
                    If ln.Length >= tmpray1.Length Or ln.Length >= tmpray2.Length Then
                        For k As Double = Ind1 To Ind2
                            subPline1.AddVertexAt(Count, currCell.GetPoint2dAt(CInt(k)), 0, 0, 0)
                            Count += 1
                        Next k
                    Else
                        For k As Double = Ind2 To currCell.NumberOfVertices - 1
                            subPline1.AddVertexAt(Count, currCell.GetPoint2dAt(CInt(k)), 0, 0, 0)
                            Count += 1
                        Next k
                        For k As Double = 0 To Ind1
                            subPline1.AddVertexAt(Count, currCell.GetPoint2dAt(CInt(k)), 0, 0, 0)
                            Count += 1
                        Next k
                    End If

                    Ind1 = GetPointIndex(NullContour, CType(crossings(j), Autodesk.AutoCAD.Geometry.Point3d))
                    Ind2 = GetPointIndex(NullContour, CType(crossings(j + 1), Autodesk.AutoCAD.Geometry.Point3d))
                    ' The contour point midway between two consecutive crossings decides which
                    ' side this stretch lies on. For example, Ind1 = 4 and Ind2 = 7 give the point
                    ' at parameter 5.5. If it is inside the cell, the stretch closes the kept outline and also
                    ' forms a new cell with the cell arc. If it is outside, only the cell arc is
                    ' joined.
                    If IsPointInsideBoundary(currCell, NullContour.GetPointAtParameter((Ind1 + Ind2) / 2), btr, trans) Then
                        Try
                            pline.JoinEntity(subPline2)
                        Catch ex As Exception
                            ' If the join fails, both pieces are passed to AppendEntity with
                            ' colours 5 and 55, and the loop goes on with the unjoined outline.
                            pline.ColorIndex = 5
                            AppendEntity(pline, btr, trans, 7, 0)
                            subPline2.ColorIndex = 55
                            AppendEntity(subPline2, btr, trans, 7, 0)
                        End Try
                        joinedPline = New Polyline
                        For k As Integer = 0 To subPline2.NumberOfVertices - 1
                            joinedPline.AddVertexAt(k, subPline2.GetPoint2dAt(k), 0, 0, 0)
                        Next k
                        ' joinedPline now refers to subPline2 itself, so the cell arc is joined
                        ' onto the contour stretch object and that object becomes the new cell.
                        joinedPline = subPline2
                        joinedPline.JoinEntity(subPline1)
                        newcells.Add(joinedPline)
                    Else
                        ' An outside stretch adds nothing from the contour; only the cell arc
                        ' extends the kept outline.
                        pline.JoinEntity(subPline1)
                    End If
                Next j
                ' The outline is replaced even when some joins in the loop failed.
                Cart.Cells(i).Cell = pline
            End If
            ' This test also runs for cells with no crossings. When it holds, a copy of the
            ' contour, including its inserted vertices, is stored as an inner loop of the cell.
            If IsPLineInsideBoundary(Cart.Cells(i).Cell, NullContour, btr, trans, False, False) = True Then
                pline = New Polyline
                For k As Integer = 0 To NullContour.NumberOfVertices - 1
                    pline.AddVertexAt(k, NullContour.GetPoint2dAt(k), 0, 0, 0)
                Next k
                Cart.Cells(i).Loops.Add(pline)
            End If
        Next i
        For i As Integer = 0 To newcells.Count - 1
            Try
                ' New cells get -1 as the second CellClass argument, and any exception while
                ' adding one is ignored, which drops that cell.
                Cart.Cells.Add(New CellClass(newcells(i), -1))
            Catch ex As Exception
            End Try
        Next i
        Return True
    End Function
    ''' <summary>
    ''' Get the Index of the closest point on a curve to a given point.
    ''' </summary>
    Friend Shared Function GetPointIndex(ByVal Pline As Polyline, ByVal Point As Point3d) As Double
        ' For a Polyline the parameter equals the vertex index at a vertex and is fractional
        ' between vertices; for example, the midpoint of the segment from vertex 2 to vertex 3
        ' gives 2.5. Any failure returns 0, the parameter of the first vertex.
        Dim cp As Point3d
        Try
            cp = Pline.GetClosestPointTo(Point, False)
            Return Pline.GetParameterAtPoint(cp)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Only X and Y are used, so (0,0,5) and (3,4,0) are 5 apart.
    ''' </summary>
    Friend Shared Function TwoPoints3dDistance(ByVal Point1 As Autodesk.AutoCAD.Geometry.Point3d, ByVal Point2 As Autodesk.AutoCAD.Geometry.Point3d) As Double
        Return Math.Sqrt(Math.Pow(Point1.X - Point2.X, 2) + Math.Pow(Point1.Y - Point2.Y, 2))
    End Function

    Friend Shared Function TwoPoints2dDistance(ByVal Point1 As Autodesk.AutoCAD.Geometry.Point2d, ByVal Point2 As Autodesk.AutoCAD.Geometry.Point2d) As Double
        Return Math.Sqrt(Math.Pow(Point1.X - Point2.X, 2) + Math.Pow(Point1.Y - Point2.Y, 2))
    End Function
    ''' <summary>
    ''' Same planar formula for the project's own point type.
    ''' </summary>
    Friend Shared Function TwoPoints2dDistance(ByVal Point1 As SimplePoint2dClass, ByVal Point2 As SimplePoint2dClass) As Double
        Return Math.Sqrt(Math.Pow(Point1.X - Point2.X, 2) + Math.Pow(Point1.Y - Point2.Y, 2))
    End Function
    ''' <summary>
    ''' Get horizontal Travers
    ''' </summary>
    Friend Shared Function GetHorizontalTravers0(ByVal Cart As CartogrammClass, ByVal BasePoint As Autodesk.AutoCAD.Geometry.Point3d, ByVal SecondPoint As Autodesk.AutoCAD.Geometry.Point3d, ByRef btr As Object, ByRef trans As Object) As Polyline
        ' Casts a ray from BasePoint through SecondPoint and ends the traverse at a crossing with
        ' the cartogram's XBorder, after dropping crossings where the ray only grazes a Boundary
        ' corner. It returns Nothing if no crossing remains.
        Dim RayParallelPlane As New Plane(New Point3d(0, 0, 0), New Vector3d(0, 0, 1))
        Dim IntersectionPoints As New Point3dCollection
        Dim tmpPoints As New Point3dCollection
        Dim Ray As New Autodesk.AutoCAD.DatabaseServices.Ray
        Ray.BasePoint = BasePoint
        Ray.SecondPoint = SecondPoint
        ' Copying XBorder with bulge 0 and Closed = True makes the closing edge count and treats
        ' every segment as straight.
        Dim tmppline As New Polyline
        For i As Integer = 0 To Cart.XBorder.NumberOfVertices - 1
            tmppline.AddVertexAt(i, Cart.XBorder.GetPoint2dAt(i), 0, 0, 0)
        Next i
        tmppline.Closed = True
        IntersectionPoints = GetIntersectionPointsRayPLine(Ray, tmppline, 0)
        For i As Integer = IntersectionPoints.Count - 1 To 0 Step -1
            For j As Integer = 0 To Cart.Boundary.NumberOfVertices - 1
                ' Exact coordinate equality is required, so a crossing that differs from a corner
                ' only by rounding is kept as an ordinary crossing.
                If IntersectionPoints(i).X = Cart.Boundary.GetPoint3dAt(j).X And IntersectionPoints(i).Y = Cart.Boundary.GetPoint3dAt(j).Y Then
                    Dim lne As New Line
                    ' The test line spans the corner's two neighbours and wraps at the ends; for
                    ' example, for j = 0 it runs from the last vertex to vertex 1.
                    Select Case j
                        Case Is = 0
                            lne.StartPoint = Cart.Boundary.GetPoint3dAt(Cart.Boundary.NumberOfVertices - 1)
                            lne.EndPoint = Cart.Boundary.GetPoint3dAt(j + 1)
                        Case Is = Cart.Boundary.NumberOfVertices - 1
                            lne.StartPoint = Cart.Boundary.GetPoint3dAt(j - 1)
                            lne.EndPoint = Cart.Boundary.GetPoint3dAt(0)
                        Case Else
                            lne.StartPoint = Cart.Boundary.GetPoint3dAt(j - 1)
                            lne.EndPoint = Cart.Boundary.GetPoint3dAt(j + 1)
                    End Select
                    tmpPoints = GetIntersectionPointsRayLine(Ray, lne)
                    If tmpPoints.Count = 0 Then
                        ' The ray only touches this corner, so the point is removed. The loop runs
                        ' backwards, so the points not yet visited keep their indices.
                        IntersectionPoints.RemoveAt(i)
                    End If
                    ' Once a corner matches, no further corners are checked for this point.
                    Exit For
                End If
            Next j
        Next i

        If IntersectionPoints.Count = 0 Then
            Return Nothing
        Else
            Dim Travers As New Polyline
            ' The end point is whichever crossing comes first in the collection returned by
            ' IntersectWith, and Z is dropped from both ends.
            Travers.AddVertexAt(0, New Point2d(BasePoint.X, BasePoint.Y), 0, 0, 0)
            Travers.AddVertexAt(1, New Point2d(IntersectionPoints(0).X, IntersectionPoints(0).Y), 0, 0, 0)
            Dim Vertices(1) As Point2d
            Vertices(0) = Travers.GetPoint2dAt(0)
            Vertices(1) = Travers.GetPoint2dAt(1)
            Return Travers
        End If
    End Function
    ''' <summary>
    ''' Builds a straight traverse of fixed length _dist from BasePoint toward SecondPoint, without
    ''' looking at any border. For example, base (0,0), second (1,0) and _dist 10 give an end at
    ''' (10,0).
    ''' </summary>
    Friend Shared Function GetHorizontalTravers2(ByVal BasePoint As Autodesk.AutoCAD.Geometry.Point3d, ByVal SecondPoint As Autodesk.AutoCAD.Geometry.Point3d, ByRef btr As Object, ByRef trans As Object, ByVal _dist As Double) As Polyline
        Dim RayParallelPlane As New Plane(New Point3d(0, 0, 0), New Vector3d(0, 0, 1))
        Dim IntersectionPoints As New Point3dCollection
        Dim tmpPoints As New Point3dCollection
        Dim Ray As New Autodesk.AutoCAD.DatabaseServices.Ray
        Ray.BasePoint = BasePoint
        Ray.SecondPoint = SecondPoint
        Dim tmpPoint As Point3d = Ray.GetPointAtDist(_dist)
        Dim Travers As New Polyline
        Travers.AddVertexAt(0, New Point2d(BasePoint.X, BasePoint.Y), 0, 0, 0)
        Travers.AddVertexAt(1, New Point2d(tmpPoint.X, tmpPoint.Y), 0, 0, 0)
        Return Travers
    End Function
    ''' <summary>
    ''' Get vertical Travers
    ''' </summary>
    Friend Shared Function GetVerticalTravers0(ByVal Cart As CartogrammClass, ByVal BasePoint As Autodesk.AutoCAD.Geometry.Point3d, ByVal SecondPoint As Autodesk.AutoCAD.Geometry.Point3d) As Polyline
        ' Same as GetHorizontalTravers0 but with no corner filtering, so a ray touching an XBorder
        ' vertex may end the traverse there.
        Dim IntersectionPoints As New Point3dCollection
        Dim Ray As New Autodesk.AutoCAD.DatabaseServices.Ray
        Ray.BasePoint = BasePoint
        Ray.SecondPoint = SecondPoint
        Dim tmppline As New Polyline
        For i As Integer = 0 To Cart.XBorder.NumberOfVertices - 1
            tmppline.AddVertexAt(i, Cart.XBorder.GetPoint2dAt(i), 0, 0, 0)
        Next i
        tmppline.Closed = True
        IntersectionPoints = GetIntersectionPointsRayPLine(Ray, tmppline, 0)

        If IntersectionPoints.Count = 0 Then
            Return Nothing
        Else
            Dim Travers As New Polyline
            Travers.AddVertexAt(0, New Point2d(BasePoint.X, BasePoint.Y), 0, 0, 0)
            Travers.AddVertexAt(1, New Point2d(IntersectionPoints(0).X, IntersectionPoints(0).Y), 0, 0, 0)
            Dim Vertices(1) As Point2d
            Vertices(0) = Travers.GetPoint2dAt(0)
            Vertices(1) = Travers.GetPoint2dAt(1)
            Return Travers
        End If
    End Function
    ''' <summary>
    ''' Get vertical Travers
    ''' </summary>
    Friend Shared Function GetVerticalTravers2(ByVal BasePoint As Autodesk.AutoCAD.Geometry.Point3d, ByVal SecondPoint As Autodesk.AutoCAD.Geometry.Point3d, ByVal _dist As Double) As Polyline
        ' Same fixed-length construction as GetHorizontalTravers2; the direction comes only from
        ' the two points.
        Dim IntersectionPoints As New Point3dCollection
        Dim Ray As New Autodesk.AutoCAD.DatabaseServices.Ray
        Ray.BasePoint = BasePoint
        Ray.SecondPoint = SecondPoint
        Dim tmppoint As Point3d = Ray.GetPointAtDist(_dist)
        Dim Travers As New Polyline
        Travers.AddVertexAt(0, New Point2d(BasePoint.X, BasePoint.Y), 0, 0, 0)
        Travers.AddVertexAt(1, New Point2d(tmppoint.X, tmppoint.Y), 0, 0, 0)
        Return Travers
    End Function
End Class
