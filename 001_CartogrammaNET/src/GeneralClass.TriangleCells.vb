' Splits the cartogram into final cells by loading several kinds of geometry into a temporary
' Civil 3D site as parcel segments and reading back the parcels the site forms from them. The
' geometry is the current cells, the surface's major contours, each splitter type, every border
' polyline and the original boundary. Borders and contours come from the COM volume surface as COM
' polylines; each is converted to a .NET polyline, copied, and then deleted. Contours pass through
' cleanupcontours before they reach the site. getfinalcells_triangles needs an open transaction
' and the block table record that temporary entities are appended to.
Imports Autodesk.AECC.Interop
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop

Partial Class GeneralClass
    Inherits System.Object

    ''' <summary>
    ''' Collects .NET copies of the surface's plan-view borders. ExtractBorder returns a late-bound
    ''' array, so LBound/UBound give its range.
    ''' </summary>
    Friend Shared Function extractallborders(_volsurf As Land.AeccTinVolumeSurface, _trans As Transaction, _btr As BlockTableRecord) As List(Of Autodesk.AutoCAD.DatabaseServices.Polyline)
        Dim _polylines As New List(Of Autodesk.AutoCAD.DatabaseServices.Polyline)
        Dim _polyline As Autodesk.AutoCAD.DatabaseServices.Polyline

        Dim _borders As Object = _volsurf.ExtractBorder(Land.AeccDisplayOrientation.aeccDisplayOrientationPlan)
        For i As Integer = LBound(_borders) To UBound(_borders)
            _polyline = New Autodesk.AutoCAD.DatabaseServices.Polyline
            _polyline = PLineCOMtoNET(_borders(i), _trans)

            ' The border is converted and copied before its COM entity is deleted on the next
            ' line.
            _polylines.Add(plinedublicate(_polyline))
            _borders(i).Delete()
        Next

        Return _polylines
    End Function

    ''' <summary>
    ''' Drops each vertex nearer than _value to the last vertex kept. For example,
    ''' (0,0),(0.0005,0),(1,0),(1,1) with the default 0.001 becomes (0,0),(1,0),(1,1).
    ''' </summary>
    Friend Shared Sub cleanupcontours(ByRef _contours As List(Of Autodesk.AutoCAD.DatabaseServices.Polyline), Optional _value As Double = 0.001)

        Dim _point As Point2d
        Dim _newcontours As New List(Of Autodesk.AutoCAD.DatabaseServices.Polyline)
        Dim _newcontour As Polyline
        For Each _contour As Polyline In _contours
            ' Polylines with zero or one vertex are skipped and do not appear in the result.
            If _contour.NumberOfVertices > 1 Then
                _newcontour = New Polyline
                _newcontour.AddVertexAt(0, _contour.GetPoint2dAt(0), 0, 0, 0)
                For i As Integer = 1 To _contour.NumberOfVertices - 1
                    _point = _contour.GetPoint2dAt(i)
                    ' The distance is measured to the last kept vertex, not the previous original
                    ' one, so a run of close points collapses onto the first point of the run.
                    If _newcontour.GetPoint2dAt(_newcontour.NumberOfVertices - 1).GetDistanceTo(_point) >= _value Then
                        ' Bulge and widths are written as 0, so any arc segments become straight.
                        _newcontour.AddVertexAt(_newcontour.NumberOfVertices, _point, 0, 0, 0)
                    End If
                Next
                _newcontour.Closed = _contour.Closed
                ' Only results with three or more vertices survive, so two-point contours are
                ' discarded too.
                If _newcontour.NumberOfVertices > 2 Then
                    _newcontours.Add(_newcontour)
                End If

            End If
        Next
        ' The caller's list is replaced through ByRef rather than edited in place.
        _contours = _newcontours
    End Sub
    Friend Shared Sub getfinalcells_triangles(_aeccdoc As UiLand.AeccDocument, _trans As Transaction, _btr As BlockTableRecord, ByRef _cart As CartogrammClass,
                                              _volsurfcom As Land.AeccTinVolumeSurface, _volsurfnet As Autodesk.Civil.DatabaseServices.TinVolumeSurface, ByRef _statusdialog As StatusDialog)

        Dim _number As Integer
        Dim _site As Land.AeccSite
        Dim _pline As Polyline
        Dim _id As ObjectId
        Dim _contours As Object
        Dim _cell As CellClass

        ' The site name starts as the current date-time text.
        Dim _date As Date = Now
        Dim _str As String = _date.ToString
        Dim _repeat As Boolean
        Do
            _repeat = False
            For Each _site In _aeccdoc.Sites
                ' After " (1)" is appended, the scan restarts, so a second clash gives "... (1)
                ' (1)".
                If _site.Name = _str Then
                    _str &= " (1)"
                    _repeat = True
                    Exit For
                End If
            Next
        Loop While _repeat
        _site = _aeccdoc.Sites.Add(_str)

        ' Only major contours are extracted, with -10 and 10 passed as the range arguments.
        _contours = _volsurfcom.ExtractContour(Land.AeccDisplayOrientation.aeccDisplayOrientationPlan, Land.AeccSurfaceFilterType.aeccSFMajorContours, -10, 10)
        _statusdialog.SetStep1()

        For i As Integer = LBound(_contours) To UBound(_contours)
            _pline = PLineCOMtoNET(_contours(i), _trans)
            _cart.Contours.Add(plinedublicate(_pline))
            _contours(i).Delete()
        Next
        cleanupcontours(_cart.Contours)

        _statusdialog.SetStep1()

        Dim counter As Integer = 0

        ' This loop reads the incoming cell list; _cart.Cells is replaced with the filtered
        ' parcels further down.
        For Each _cell In _cart.Cells

            _pline = plinedublicate(_cell.Cell)
            ' Each source follows the same pattern: append a copy to the block table record,
            ' reopen it for write, pass its COM object to AddFromEntity, then erase the temporary
            ' entity.
            _id = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_id, OpenMode.ForWrite)
            _pline.ColorIndex = 1
            _site.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
            _pline.Erase(True)

            _statusdialog.SetLoop1Value(counter, _cart.Cells.Count)
        Next


        counter = 0
        For Each _contour In _cart.Contours
            _pline = plinedublicate(_contour)
            _id = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_id, OpenMode.ForWrite)
            _site.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
            _pline.Erase(True)

            _statusdialog.SetLoop1Value(counter, _cart.Contours.Count)
        Next

        If _cart.Contours.Count = 0 Then
            ' An empty source still advances the status dialog through SetAddStep1 with 10.
            _statusdialog.SetAddStep1(10)
        End If


        counter = 0
        For Each _polyline As Polyline In _cart.Splitters.Polylines
            _pline = New Polyline
            For i As Integer = 0 To _polyline.NumberOfVertices - 1
                ' Inserting at index 0 reverses the vertex order. All bulges are 0, so the traced
                ' path stays the same.
                _pline.AddVertexAt(0, New Point2d(_polyline.GetPoint2dAt(i).X, _polyline.GetPoint2dAt(i).Y), 0, 0, 0)
            Next
            _pline.Closed = _polyline.Closed
            _pline = plinedublicate(_pline)
            _id = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_id, OpenMode.ForWrite)
            _site.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
            _pline.Erase(True)

            _statusdialog.SetLoop1Value(counter, _cart.Splitters.Polylines.Count)
        Next

        If _cart.Splitters.Polylines.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If

        counter = 0
        For Each _line As Line In _cart.Splitters.Lines
            _pline = New Polyline
            _pline.AddVertexAt(0, New Point2d(_line.StartPoint.X, _line.StartPoint.Y), 0, 0, 0)
            ' The end point is inserted in front of the start point, so the two-vertex polyline
            ' runs from end to start.
            _pline.AddVertexAt(0, New Point2d(_line.EndPoint.X, _line.EndPoint.Y), 0, 0, 0)
            _pline = plinedublicate(_pline)
            _id = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_id, OpenMode.ForWrite)
            _site.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
            _pline.Erase(True)

            _statusdialog.SetLoop1Value(counter, _cart.Splitters.Lines.Count)
        Next

        If _cart.Splitters.Lines.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If


        counter = 0
        For Each _alignment As Autodesk.Civil.DatabaseServices.Alignment In _cart.Splitters.Alignments
            Dim _polyline As Polyline
            _polyline = New Polyline
            ' The polyline is opened from the id that GetPolyline returns, copied, and then
            ' erased.
            _polyline = _trans.GetObject(_alignment.GetPolyline, OpenMode.ForWrite)
            _pline = plinedublicate(_polyline)
            _polyline.Erase(True)
            _id = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_id, OpenMode.ForWrite)
            _site.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
            _pline.Erase(True)


            _statusdialog.SetLoop1Value(counter, _cart.Splitters.Alignments.Count)
        Next

        If _cart.Splitters.Alignments.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If


        counter = 0
        For Each _ftl In _cart.Splitters.FeatureLines
            Dim _aeccftl As Land.AeccLandFeatureLine = _ftl.AcadObject
            Dim _pline1 As New Polyline
            Dim _pointarray() As Double
            ' GetPoints returns a flat array of x,y,z triples. Stepping by 3 takes x and y and
            ' drops the elevation; for example, [x0,y0,z0,x1,y1,z1] yields two vertices, in
            ' reverse order.
            _pointarray = _aeccftl.GetPoints(Land.AeccLandFeatureLinePointType.aeccLandFeatureLinePointAll)
            _pline = New Polyline
            For i As Integer = 0 To _pointarray.Length - 1 Step 3
                _pline.AddVertexAt(0, New Point2d(_pointarray(i), _pointarray(i + 1)), 0, 0, 0)
            Next
            _pline = plinedublicate(_pline)
            _id = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_id, OpenMode.ForWrite)
            _site.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
            _pline.Erase(True)


            _statusdialog.SetLoop1Value(counter, _cart.Splitters.FeatureLines.Count)
        Next

        If _cart.Splitters.FeatureLines.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If


        counter = 0
        For Each _polyline As Polyline In _cart.AllBorders
            _pline = plinedublicate(_polyline)
            _id = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_id, OpenMode.ForWrite)
            _pline.ColorIndex = 1
            _site.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
            _pline.Erase(True)

            _statusdialog.SetLoop1Value(counter, _cart.AllBorders.Count)
        Next

        If _cart.AllBorders.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If

        ' The original boundary is added last, outside any loop.
        _pline = plinedublicate(_cart.BoundaryOriginal)
        _id = _btr.AppendEntity(_pline)
        _pline = _trans.GetObject(_id, OpenMode.ForWrite)
        _pline.ColorIndex = 1
        _site.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
        _pline.Erase(True)

        _number = 0
        ' A fresh list receives the filtered parcels. The previous cells were used only as
        ' segments.
        _cart.Cells = New List(Of CellClass)
        For Each _parc As Land.AeccParcel In _site.Parcels
            Dim _ncell As New CellClass
            _ncell = getcellfromparcel(_parc)
            ' A parcel is kept only if its area is at most 1.1 times the squared cell size (for
            ' SquareSize 10, up to 110), it has volume on the surface, and it lies inside the
            ' original boundary. AndAlso evaluates the cheap area test first.
            If _ncell.Cell.Area <= _cart.SquareSize * _cart.SquareSize * 1.1 AndAlso
               IsAreaHasVolume2(_ncell.Cell, _volsurfnet, _btr, _trans) AndAlso
               isPlineInsideBoundary3(_cart.BoundaryOriginal, _ncell.Cell, _btr, _trans) Then
                _cart.Cells.Add(_ncell)
            End If
            _statusdialog.SetLoop1Value(_number, _site.Parcels.Count)
        Next

        ' Removing the site also removes its parcels, so the cells must be read out before this
        ' line.
        _aeccdoc.Sites.Remove(_site)
        _statusdialog.SetStep1()

    End Sub

End Class
