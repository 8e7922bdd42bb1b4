' Shared, stateless geometry helpers for building and analysing AutoCAD and Civil 3D drawing
' objects. They copy polylines, points and xlines into a caller-supplied block table record and
' transaction, and test whether a grid square crosses a boundary or covers volume on two surfaces.
' They also insert a vertex into a polyline while keeping arc segments curved, and turn regions,
' lines and arcs into joined polylines. Centroids come from temporary Regions, and intersection
' points come from IntersectWith wrappers. The caller owns the open transaction and must commit it
' for the appended entities to persist.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports NFDAD = Autodesk.Aec.PropertyData.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.EditorInput
Imports System.Math
Imports System.Windows.Controls
Imports Autodesk.AutoCAD.Windows

Partial Class GeneralClass
    ''' <summary>
    ''' Builds a fresh polyline from PLine's 2D vertices and bulges with zero widths, so the source
    ''' is never added to the database. btr and trans are Object, so AppendEntity and
    ''' AddNewlyCreatedDBObject are resolved by late binding at run time and must exist on the
    ''' objects passed in.
    ''' </summary>
    Friend Shared Sub AppendNewPline(PLine As Polyline, ByRef btr As Object, ByRef trans As Object, ColorIndex As Integer, lw As Integer, Optional Closed As Boolean = True)
        Dim _Pline As New Polyline
        For iRowVertex As Integer = 0 To PLine.NumberOfVertices - 1
            _Pline.AddVertexAt(iRowVertex, PLine.GetPoint2dAt(iRowVertex), PLine.GetBulgeAt(iRowVertex), 0, 0)
        Next
        For iRowVertex As Integer = 0 To PLine.NumberOfVertices - 1
            _Pline.SetBulgeAt(iRowVertex, PLine.GetBulgeAt(iRowVertex))
        Next

        ' Closed defaults to True, so an open source polyline comes out closed unless the caller
        ' passes False.
        _Pline.Closed = Closed
        _Pline.ColorIndex = ColorIndex
        _Pline.LineWeight = CType(lw, LineWeight)
        btr.AppendEntity(_Pline)
        trans.AddNewlyCreatedDBObject(_Pline, True)
    End Sub
    ''' <summary>
    ''' Appends a DBPoint at the given 3D point with the given colour, using the same late-bound btr
    ''' and trans calls as AppendNewPline.
    ''' </summary>
    Friend Shared Sub AppendNewPoint(_point As Point3d, ByRef btr As Object, ByRef trans As Object, ColorIndex As Integer)
        Dim __point As New DBPoint(_point)
        __point.ColorIndex = ColorIndex
        btr.AppendEntity(__point)
        trans.AddNewlyCreatedDBObject(__point, True)
    End Sub
    ''' <summary>
    ''' Copies only the base point and second point, so the new xline has the source's position and
    ''' direction but takes its colour and lineweight from the arguments.
    ''' </summary>
    Friend Shared Sub AppendNewXline(XLine As Xline, ByRef btr As Object, ByRef trans As Object, ColorIndex As Integer, lw As Integer)
        Dim _Xline As New Xline
        _Xline.BasePoint = XLine.BasePoint
        _Xline.SecondPoint = XLine.SecondPoint
        _Xline.ColorIndex = ColorIndex
        _Xline.LineWeight = CType(lw, LineWeight)
        btr.AppendEntity(_Xline)
        trans.AddNewlyCreatedDBObject(_Xline, True)
    End Sub
    ''' <summary>
    ''' Counts only real crossings of the two outlines with neither extended, so a square lying
    ''' wholly inside or outside the boundary returns False.
    ''' </summary>
    Friend Shared Function IsSquareIntersectBoundary(Boundary As Polyline, Square As Polyline) As Boolean
        Dim pts As New Point3dCollection
        If GetIntersectionPointsPLinePLine2(Boundary, Square, Intersect.OnBothOperands).Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Treats Square's vertices as a closed polygon and asks both the base and the compare surface
    ''' for bounded volumes against elevation 0.
    ''' </summary>
    Friend Shared Function IsSquareIntersectBoundary2(Cart As CartogrammClass, Square As Polyline, ByRef btr As Object, ByRef trans As Object) As Boolean

        Dim objPoint3dCollection As New Point3dCollection
        For I As Integer = 0 To Square.NumberOfVertices - 1
            objPoint3dCollection.Add(Square.GetPoint3dAt(I))
        Next

        Dim baseinfo As SurfaceVolumeInfo = Cart.BaseSurface.GetBoundedVolumes(objPoint3dCollection, 0)
        Dim baseinfo2 As SurfaceVolumeInfo = Cart.CompareSurface.GetBoundedVolumes(objPoint3dCollection, 0)

        ' True only when each surface reports some cut or fill inside the polygon; a square over
        ' either surface alone returns False.
        If (Abs(baseinfo.Cut) > 0 Or Abs(baseinfo.Fill) > 0) AndAlso (Abs(baseinfo2.Cut) > 0 Or Abs(baseinfo2.Fill) > 0) Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' With fewer than two vertices the point is simply appended. Otherwise it is inserted into the
    ''' segment nearest to it, and the two halves get new bulges when that segment is an arc.
    ''' </summary>
    Friend Shared Sub InsertPointIntoPline(ByRef _pline As Polyline, _point As Point3d, Optional _approx As Double = 0.001)
        If _pline.NumberOfVertices = 0 Then
            _pline.AddVertexAt(0, ConvertPoint3dToPoint2d(_point), 0, 0, 0)
        ElseIf _pline.NumberOfVertices = 1 Then
            _pline.AddVertexAt(1, ConvertPoint3dToPoint2d(_point), 0, 0, 0)
        Else
            Try
                ' The integer part of the closest point's parameter is the index of the segment
                ' that holds it.
                Dim cp As Point3d = _pline.GetClosestPointTo(_point, False)
                Dim parameter As Double = _pline.GetParameterAtPoint(cp)

                Dim ptnew As New Point2d(_point.X, _point.Y)
                ' On a closed polyline the closing segment ends at vertex 0.
                Dim ln As New Line(_pline.GetPoint3dAt(Truncate(Floor(parameter))), _pline.GetPoint3dAt((Truncate(Floor(parameter)) + 1) Mod _pline.NumberOfVertices))
                Dim cp_ As Point3d = _pline.GetClosestPointTo(New Point3d((ln.StartPoint.X + ln.EndPoint.X) / 2, (ln.StartPoint.Y + ln.EndPoint.Y) / 2, 0), False)
                Dim ln2 As New Line(New Point3d((ln.StartPoint.X + ln.EndPoint.X) / 2, (ln.StartPoint.Y + ln.EndPoint.Y) / 2, 0), cp_)

                ' ln4 and ln5 are the chords from the segment start to the closest point and from
                ' there to the segment end. ln6 and ln7 measure, from each chord's midpoint, the
                ' distance to the polyline, which serves as each sub-arc's sagitta.
                Dim ln4 As New Line(_pline.GetPoint3dAt(Truncate(Floor(parameter))), cp)
                Dim ln5 As New Line(cp, _pline.GetPoint3dAt((Truncate(Floor(parameter)) + 1) Mod _pline.NumberOfVertices))
                Dim cp_2 As Point3d = _pline.GetClosestPointTo(New Point3d((ln4.StartPoint.X + ln4.EndPoint.X) / 2, (ln4.StartPoint.Y + ln4.EndPoint.Y) / 2, 0), False)
                Dim ln6 As New Line(New Point3d((ln4.StartPoint.X + ln4.EndPoint.X) / 2, (ln4.StartPoint.Y + ln4.EndPoint.Y) / 2, 0), cp_2)
                Dim cp_3 As Point3d = _pline.GetClosestPointTo(New Point3d((ln5.StartPoint.X + ln5.EndPoint.X) / 2, (ln5.StartPoint.Y + ln5.EndPoint.Y) / 2, 0), False)
                Dim ln7 As New Line(New Point3d((ln5.StartPoint.X + ln5.EndPoint.X) / 2, (ln5.StartPoint.Y + ln5.EndPoint.Y) / 2, 0), cp_3)


                Dim b4 As Double
                Dim b5 As Double
                ' Bulge equals sagitta divided by half-chord, so 2 × sagitta / chord. For example,
                ' a sub-chord of 4 with a sagitta of 1 gives a bulge of 0.5, negated when the
                ' original arc runs clockwise.
                If _pline.GetBulgeAt(Truncate(Floor(parameter))) = 0 Then
                    b4 = 0
                    b5 = 0
                ElseIf _pline.GetBulgeAt(Truncate(Floor(parameter))) > 0 Then
                    b4 = (ln6.Length * 2) / ln4.Length
                    b5 = (ln7.Length * 2) / ln5.Length
                Else
                    b4 = -1 * ln6.Length * 2 / ln4.Length
                    b5 = -1 * ln7.Length * 2 / ln5.Length
                End If

                ' The insertion index is the vertex after the segment start. For example, on
                ' (0,0),(10,0),(10,10) the point (4,0.1) has its closest point at parameter 0.4,
                ' so i_ is 1.
                Dim i_ As Integer = Truncate(Floor(parameter)) + 1
                If i_ > 0 Then
                    ' No vertex is added when the segment's start vertex already lies within
                    ' _approx of the point.
                    If _pline.GetPoint2dAt(i_ - 1).GetDistanceTo(ConvertPoint3dToPoint2d(_point)) < _approx Then
                        Return
                    End If
                End If
                ' The second proximity check looks at the vertex at i_ + 1, and runs only when i_
                ' is below NumberOfVertices − 2.
                If i_ < _pline.NumberOfVertices - 2 Then
                    If _pline.GetPoint2dAt(i_ + 1).GetDistanceTo(ConvertPoint3dToPoint2d(_point)) < _approx Then
                        Return
                    End If
                End If
                ' The inserted vertex is the given point's X and Y, not the projected closest
                ' point, so a point off the polyline reshapes it.
                _pline.AddVertexAt(i_, ptnew, 0, 0, 0)
                ' The original bulge index is still that of the first half. The bulge at index + 1
                ' belongs to the new vertex and so to the second half.
                If Not _pline.GetBulgeAt(Truncate(Floor(parameter))) = 0 Then
                    _pline.SetBulgeAt(Truncate(Floor(parameter)), b4)
                    _pline.SetBulgeAt(Truncate(Floor(parameter)) + 1, b5)
                End If
            Catch ex As Exception

            End Try

        End If
    End Sub
    Friend Shared Function ConvertPoint2dToPoint3d(_point As Point2d, Optional _elevation As Double = 0) As Point3d
        Return New Point3d(_point.X, _point.Y, _elevation)
    End Function
    Friend Shared Function ConvertPoint3dToPoint2d(_point As Point3d) As Point2d
        Return New Point2d(_point.X, _point.Y)
    End Function
    ''' <summary>
    ''' Explodes regions into curves, turns each Arc and Line into a two-vertex polyline, then
    ''' chains those pieces into as few polylines as JoinEntity allows. Each chain is one entry of
    ''' the returned list.
    ''' </summary>
    Friend Shared Function ConvertRegionToPolyline(ByRef Objects As DBObjectCollection, ByRef btr As Object, ByRef trans As Transaction) As List(Of Polyline)
        Dim tempPline As New Polyline
        Dim tempPlineOutput As New List(Of Polyline)
        Dim tempObjects As New DBObjectCollection
        For Each obj In Objects
            Dim ObjType As String = obj.GetType.ToString
            If ObjType = "Autodesk.AutoCAD.DatabaseServices.Region" Then
                Dim Reg = CType(obj, Region)
                Dim objs As New DBObjectCollection
                Reg.Explode(objs)
                For Each o In objs
                    tempObjects.Add(o)
                Next
            End If
        Next
        ' Objects is ByRef, so when any region was exploded the caller's collection reference is
        ' replaced by the exploded pieces, and objects that were not regions are dropped.
        If tempObjects.Count > 0 Then
            Objects = tempObjects
        End If

        ' Types other than Arc and Line still add an empty polyline to the list.
        For Each obj In Objects
            tempPline = New Polyline
            Dim ObjType As String = obj.GetType.ToString
            If ObjType = "Autodesk.AutoCAD.DatabaseServices.Arc" Then
                Dim Arc = CType(obj, Arc)
                tempPline.AddVertexAt(0, New Point2d(Arc.StartPoint.X, Arc.StartPoint.Y), 0, 0, 0)
                tempPline.AddVertexAt(1, New Point2d(Arc.EndPoint.X, Arc.EndPoint.Y), 0, 0, 0)

                Dim p1Old As Point3d = Arc.StartPoint
                Dim p4 As Point3d = Arc.EndPoint
                Dim p1 As Point3d = New Point3d((p1Old.X + p4.X) / 2, (p1Old.Y + p4.Y) / 2, 0)
                ' The arc's midpoint: the point closest to the chord's midpoint is an end of an arc
                ' larger than a semicircle.
                Dim cp As Point3d = Arc.GetPointAtParameter((Arc.StartParam + Arc.EndParam) / 2)
                Dim parameter As Double = Arc.GetParameterAtPoint(cp)

                ' Bulge is sagitta over half-chord. For a semicircle of radius 5 from (5,0) to
                ' (−5,0), the chord midpoint is (0,0), the arc midpoint is (0,5), and the bulge is
                ' 5 / 5 = 1.
                Dim bulge As Double = TwoPoints3dDistance(p1, cp) / (TwoPoints3dDistance(p1Old, p4) * 0.5)

                Dim ln As New Line(p1Old, p4)
                Dim ln2 As New Line(p1Old, cp)
                ' Arcs with a bulge of 0.0001 or less keep a zero bulge and are stored as straight
                ' segments.
                If bulge > 0.0001 Then
                    ' The sign of the turn from the chord to the start-to-midpoint direction gives
                    ' the arc's direction, and so the sign of the bulge. The sine keeps that sign
                    ' when the two directions lie on either side of angle zero.
                    Dim roteAngle As Double = Sin(ln.Angle - ln2.Angle)
                    If roteAngle > 0 Then

                        tempPline.SetBulgeAt(0, bulge)
                    ElseIf roteAngle < 0 Then
                        tempPline.SetBulgeAt(0, bulge * -1)
                    End If
                End If
            ElseIf ObjType = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                Dim Line = CType(obj, Line)
                tempPline.AddVertexAt(0, New Point2d(Line.StartPoint.X, Line.StartPoint.Y), 0, 0, 0)
                tempPline.AddVertexAt(1, New Point2d(Line.EndPoint.X, Line.EndPoint.Y), 0, 0, 0)
            End If
            tempPlineOutput.Add(tempPline)
        Next
        Dim tempPLineCollection As New List(Of Polyline)
        Dim tempPLineCollection2 As New List(Of Polyline)
        Dim MasterOutput As New List(Of Polyline)
        ' Needs at least one piece; an empty list makes index 0 throw.
        tempPline = tempPlineOutput(0)

        For i = 1 To tempPlineOutput.Count - 1
            tempPLineCollection.Add(tempPlineOutput(i))
        Next

NewLoop:
        ' JoinEntity throws when a piece does not meet the chain's ends, and the Catch moves on to
        ' the next piece. After a successful join the list is rebuilt without that piece and the
        ' scan restarts, because the chain's new ends may now meet pieces that failed before.
        For Each lines In tempPLineCollection
            Try
                tempPline.JoinEntity(lines)
                tempPLineCollection2 = New List(Of Polyline)
                For Each lines2 In tempPLineCollection
                    If lines2 <> lines Then
                        tempPLineCollection2.Add(lines2)
                    End If
                Next
                tempPLineCollection = New List(Of Polyline)
                For Each lines2 In tempPLineCollection2
                    tempPLineCollection.Add(lines2)
                Next
                lines.Erase(True)
                GoTo NewLoop
            Catch ex As Exception

            End Try

        Next
        ' The chain's colour index is set to the number of pieces still unjoined when the chain
        ' stopped growing.
        tempPline.ColorIndex = tempPLineCollection.Count
        MasterOutput.Add(tempPline)
        ' Leftover pieces start a new chain from the first one, and the scan repeats until every
        ' piece has been placed in some chain.
        If tempPLineCollection.Count > 0 Then
            tempPline = New Polyline
            tempPline = tempPLineCollection(0)
            tempPLineCollection2 = New List(Of Polyline)
            For x = 1 To tempPLineCollection.Count - 1
                tempPLineCollection2.Add(tempPLineCollection(x))
            Next
            tempPLineCollection = New List(Of Polyline)

            For Each l In tempPLineCollection2
                tempPLineCollection.Add(l)
            Next

            GoTo NewLoop
        End If


        Return MasterOutput
    End Function
    ''' <summary>
    ''' Builds a temporary Region from the polyline and returns its centroid with Z set to 0,
    ''' whatever the polyline's elevation.
    ''' </summary>
    Friend Shared Function GetCentriod3d(Pline As Polyline) As Point3d
        Dim Reg As New Region
        Dim RegProp As New RegionAreaProperties
        Try
            Reg = New Region
            Dim PlineCol As New DBObjectCollection
            PlineCol.Add(Pline)
            Dim ObjCol As New DBObjectCollection
            ' CreateFromCurves needs a closed loop; if it throws, the error is swallowed and Reg
            ' stays the blank Region created above.
            Reg = Region.CreateFromCurves(PlineCol)(0)
        Catch ex As Exception

        End Try

        ' Area properties are taken in the WCS XY plane, with the origin and the X and Y axes as
        ' the reference system.
        RegProp = Reg.AreaProperties(New Point3d(), Vector3d.XAxis, Vector3d.YAxis)
        Return New Point3d(RegProp.Centroid.X, RegProp.Centroid.Y, 0)
    End Function
    ''' <summary>
    ''' Same Region-based centroid as GetCentriod3d, returned as a 2D point.
    ''' </summary>
    Friend Shared Function GetCentriod2d(Pline As Polyline) As Point2d
        Dim Reg As New Region
        Dim RegProp As New RegionAreaProperties
        Try
            Reg = New Region
            Dim PlineCol As New DBObjectCollection
            PlineCol.Add(Pline)
            Dim ObjCol As New DBObjectCollection
            Reg = Region.CreateFromCurves(PlineCol)(0)
        Catch ex As Exception

        End Try

        RegProp = Reg.AreaProperties(New Point3d(), Vector3d.XAxis, Vector3d.YAxis)
        Return New Point2d(RegProp.Centroid.X, RegProp.Centroid.Y)
    End Function
    ''' <summary>
    ''' Intersects the two polylines as projected onto the XY plane, so differing elevations do not
    ''' prevent a hit. With a single hit, PLine2's end vertices can also be added to the result.
    ''' </summary>
    Friend Shared Function GetIntersectionPointsPLinePLine(PLine1 As Polyline, PLine2 As Polyline, Optional ExtendOption As Intersect = Intersect.OnBothOperands) As Point3dCollection
        Dim Plan As Plane = New Plane(New Point3d(0, 0, 0), New Vector3d(0, 0, 1))
        Dim ptcol As New Point3dCollection
        Dim vVoid As System.IntPtr = New Global.System.IntPtr
        Try
            ' The two IntPtr arguments are zero graphics-system markers, which means the whole
            ' entities are intersected.
            PLine1.IntersectWith(PLine2, ExtendOption, Plan, ptcol, vVoid, New IntPtr)
            If ptcol.Count > 0 Then
                ' With two or more hits the parameters are read but the collection is returned
                ' unchanged.
                If ptcol.Count > 1 Then
                    Dim pcloc11 As Double = PLine1.GetParameterAtPoint(ptcol(0))
                    Dim pcloc12 As Double = PLine1.GetParameterAtPoint(ptcol(1))

                Else
                    ' With exactly one intersection, PLine2's first and last vertices are added
                    ' when they lie on PLine1 within 0.0001.
                    If IsPointOnPolyline(PLine1, PLine2.GetPoint3dAt(0), 0.0001) Then
                        ptcol.Add(PLine2.GetPoint3dAt(0))
                    End If
                    If IsPointOnPolyline(PLine1, PLine2.GetPoint3dAt(PLine2.NumberOfVertices - 1), 0.0001) Then
                        ptcol.Add(PLine2.GetPoint3dAt(PLine2.NumberOfVertices - 1))
                    End If
                End If

            End If
        Catch ex As Exception
            ' Any failure in the intersection yields an empty collection rather than an exception.
            GetIntersectionPointsPLinePLine = New Point3dCollection
            Exit Function
        End Try
        GetIntersectionPointsPLinePLine = ptcol
    End Function

    ''' <summary>
    ''' Plain XY-projected intersection with no extra endpoint handling; failures return an empty
    ''' collection.
    ''' </summary>
    Friend Shared Function GetIntersectionPointsPLinePLine2(PLine1 As Polyline, PLine2 As Polyline, Optional ExtendOption As Intersect = Intersect.OnBothOperands) As Point3dCollection
        Dim Plan As Plane = New Plane(New Point3d(0, 0, 0), New Vector3d(0, 0, 1))
        Dim ptcol As New Point3dCollection
        Dim vVoid As System.IntPtr = New Global.System.IntPtr
        Try
            PLine1.IntersectWith(PLine2, ExtendOption, Plan, ptcol, vVoid, New IntPtr)


        Catch ex As Exception
            GetIntersectionPointsPLinePLine2 = New Point3dCollection
            Exit Function
        End Try
        GetIntersectionPointsPLinePLine2 = ptcol
    End Function


End Class
