' Builds the cartogram's point set in Cart.Points from four sources in order. The sources are the
' vertices of the original cells, the crossings of original cells with every border, the crossings
' of the current cells with each kind of splitter, and the thinned boundary vertices. The first
' three are checked for duplicates against Cart.Points and kept only when inside or on the
' boundary. The boundary vertices are gathered in their own list, appended last and also stored as
' Cart.BorderPoints. The status dialog's second bar is sized up front to match the number of steps
' the loops report.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry


Partial Friend Class GeneralClass
    Friend Shared Sub FindingPointLocations(ByRef Cart As CartogrammClass, ByVal _surf As Autodesk.Civil.DatabaseServices.TinVolumeSurface, ByRef btr As Object, ByRef trans As Object, ByRef _statusdialog As StatusDialog)
        ' One step per original cell in each of the first two passes, one per current cell, one
        ' after the splitter filter and one per boundary vertex; e.g. 3 original cells, 4 cells
        ' and 5 vertices give 6 + 4 + 1 + 5 = 16.
        _statusdialog.SetMax2(Cart.CellsOriginal.Count * 2 + Cart.Cells.Count + 1 + Cart.Boundary.NumberOfVertices)
        _statusdialog.Update()
        Dim cBorderPoints As New List(Of Point3d)
        Dim splittersIntPoints As New List(Of Point3d)
        Dim pt As Point3d
        For Each cel As CellClass In Cart.CellsOriginal
            For i As Integer = 0 To cel.Cell.NumberOfVertices - 1
                pt = cel.Cell.GetPoint3dAt(i)
                ' A corner shared by neighbouring cells is added once; the 0.0001 on-line test
                ' keeps corners lying exactly on the outline, which the inside test may not
                ' accept.
                If IsPoint3dCollectionHasPoint(Cart.Points, pt) = False Then
                    If IsPointInsideBoundary(Cart.BoundaryOriginal, pt, btr, trans) = True Or IsPointOnPolyline(Cart.BoundaryOriginal, pt, 0.0001) = True Then
                        Cart.Points.Add(pt)
                    End If
                End If
            Next
            _statusdialog.SetStep2()
        Next

        For Each cel As CellClass In Cart.CellsOriginal
            For Each bord As Polyline In Cart.AllBorders
                Dim intpnts As Point3dCollection
                ' Crossings with borders are kept, as the corners are, inside the boundary or on it.
                intpnts = GetIntersectionPointsPLinePLine(cel.Cell, bord, Intersect.OnBothOperands)
                If intpnts.Count > 0 Then
                    For Each pnt In intpnts
                        If IsPoint3dCollectionHasPoint(Cart.Points, CType(pnt, Point3d)) = False AndAlso (IsPointInsideBoundary(Cart.BoundaryOriginal, CType(pnt, Point3d), btr, trans) Or IsPointOnPolyline(Cart.BoundaryOriginal, CType(pnt, Point3d), 0.0001)) Then Cart.Points.Add(CType(pnt, Point3d))
                    Next
                End If
            Next
            _statusdialog.SetStep2()
        Next

        Dim intdPoints As New Point3dCollection
        Dim splitterIntPoints As New Point3dCollection
        ' Both markers are only output arguments of IntersectWith; their values are not read.
        Dim thisgsmarker As IntPtr
        Dim othergsmarker As IntPtr
        ' Splitters are tested against the current cells, not the original ones; hits pile up in
        ' intdPoints unfiltered, so a crossing shared by two cells is collected twice and sorted
        ' out after the loop.
        For Each cel As CellClass In Cart.Cells
            'Lines
            For Each spl As Line In Cart.Splitters.Lines
                Dim ln As New Line(spl.StartPoint, spl.EndPoint)
                splitterIntPoints = New Point3dCollection
                ln.IntersectWith(cel.Cell, Intersect.OnBothOperands, splitterIntPoints, thisgsmarker, othergsmarker)
                If splitterIntPoints.Count > 0 Then
                    For Each pnt In splitterIntPoints
                        intdPoints.Add(CType(pnt, Point3d))
                    Next
                End If
            Next
            'Poylines
            For Each spl As Polyline In Cart.Splitters.Polylines
                Dim pl As New Polyline
                pl = PlineDublicate(spl)
                ' The duplicate is flattened to elevation zero before intersecting; the splitter
                ' itself is not changed here.
                pl.Elevation = 0
                splitterIntPoints = New Point3dCollection
                pl.IntersectWith(cel.Cell, Intersect.OnBothOperands, splitterIntPoints, thisgsmarker, othergsmarker)
                If splitterIntPoints.Count > 0 Then
                    For Each pnt In splitterIntPoints
                        intdPoints.Add(CType(pnt, Point3d))
                    Next
                End If
            Next
            'Alignments
            For Each spl As Autodesk.Civil.DatabaseServices.Alignment In Cart.Splitters.Alignments
                splitterIntPoints = New Point3dCollection
                spl.IntersectWith(cel.Cell, Intersect.OnBothOperands, splitterIntPoints, thisgsmarker, othergsmarker)
                If splitterIntPoints.Count > 0 Then
                    For Each pnt In splitterIntPoints
                        intdPoints.Add(CType(pnt, Point3d))
                    Next
                End If
            Next
            'Feature Liness
            For Each spl As Autodesk.Civil.DatabaseServices.FeatureLine In Cart.Splitters.FeatureLines
                ' Feature lines are intersected through a polyline converted from them with the
                ' same transaction and block table record.
                Dim splitterLine = ConvertFeatureLineToPoltline(spl, trans, btr)
                splitterIntPoints = New Point3dCollection
                splitterLine.IntersectWith(cel.Cell, Intersect.OnBothOperands, splitterIntPoints, thisgsmarker, othergsmarker)
                If splitterIntPoints.Count > 0 Then
                    For Each pnt In splitterIntPoints
                        intdPoints.Add(CType(pnt, Point3d))
                    Next
                End If
            Next
            _statusdialog.SetStep2()
        Next

        For Each pnt In intdPoints
            If IsPoint3dCollectionHasPoint(Cart.Points, CType(pnt, Point3d)) = False Then
                ' The on-line test here uses the current boundary, while the inside test still
                ' uses the original one.
                If IsPointOnPolyline(Cart.Boundary, CType(pnt, Point3d), 0.0001) Then Cart.Points.Add(CType(pnt, Point3d)) Else If IsPointInsideBoundary(Cart.BoundaryOriginal, CType(pnt, Point3d), btr, trans) Then Cart.Points.Add(CType(pnt, Point3d))
            End If
        Next
        _statusdialog.SetStep2()
        If Cart.Boundary.NumberOfVertices > 0 Then
            ' The first vertex seeds the list so the distance check always has a last point; when
            ' the loop reaches vertex 0 again it is skipped.
            cBorderPoints.Add(Cart.Boundary.GetPoint3dAt(0))
            Dim pnt As Point3d
            For i As Integer = 0 To Cart.Boundary.NumberOfVertices - 1

                pnt = Cart.Boundary.GetPoint3dAt(i)

                If Settings.MinPointsDist = True Then
                    ' Distance is measured from the last kept point, not the previous vertex: with
                    ' a limit of 1, vertices (0,0), (0.5,0), (2,0) keep (0,0) and (2,0).
                    If cBorderPoints.Last.DistanceTo(pnt) > Settings.MinPointsDistValue Then
                        If IsPoint3dCollectionHasPoint(cBorderPoints, pnt) = False Then cBorderPoints.Add(pnt)
                    End If
                Else
                    If IsPoint3dCollectionHasPoint(cBorderPoints, pnt) = False Then cBorderPoints.Add(pnt)
                End If
                _statusdialog.SetStep2()
            Next
        End If
        Cart.Points.AddRange(cBorderPoints.ToArray)

        ' BorderPoints gets the thinned list itself, the same points just copied into Cart.Points.
        Cart.BorderPoints = cBorderPoints
        _statusdialog.Update()
    End Sub

End Class
