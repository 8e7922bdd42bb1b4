' Turns a cartogram's square cells into final cells cut along the elevation-0 contour of a volume
' surface, using a Civil 3D site as the splitting engine. Every cell, splitter, border and
' boundary polyline is copied into the drawing, given to the site as a parcel segment and erased,
' so the site's parcels become the intersected pieces that are read back as cells. A TIN surface
' is then built with the cells as breaklines. Its contours are trimmed to border crossings and
' snake points and fed back to the site as further segments. The resulting parcels, filtered by
' size, volume and boundary, replace _cart.Cells before the site and breakline objects are
' removed.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.ApplicationServices.Application

Partial Class GeneralClass
    ''' <summary>
    ''' Needs an open transaction and _btr open for write, since temporary polylines are appended to
    ''' it. _cart is changed in place: Cells is rebuilt twice, Contours is extended then rebuilt,
    ''' and SquareVolumeSurface is set. The order matters because parcels only reflect segments
    ''' added before they are read.
    ''' </summary>
    Friend Shared Sub getfinalcells_squared(ByVal _aeccdoc As Autodesk.AECC.Interop.UiLand.AeccDocument, ByVal _db As Database, _
                                              ByVal _trans As Transaction, ByVal _btr As BlockTableRecord, _
                                              ByRef _cart As CartogrammClass, ByVal _volumesurface As Autodesk.Civil.DatabaseServices.TinVolumeSurface, _
                                              ByRef _statusdialog As StatusDialog)

        Dim _assite As AeccSite

        Dim _pline As Polyline

        Dim _i As Integer

        Dim _parcel As AeccParcel
        Dim _oid As ObjectId
        Dim _sitename As String

        Dim _point3d As Point3d
        Dim _point2d As Point2d

        Dim _point1 As Point3d
        Dim _point2 As Point3d
        Dim _pointmiddle As Point3d

        Dim _plinefeatureline As Polyline

        Dim _contourintersections As Point3dCollection
        Dim _contourcursor As Polyline

        Dim _surfacename As String

        Dim assobjnew As List(Of Autodesk.AutoCAD.Interop.Common.AcadEntity)

        Dim _tinsurface As AeccTinSurface
        Dim _datacreation As AeccTinCreationData
        Dim _stylenew As AeccSurfaceStyle
        Dim surfoids As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection

        ' The site name is the current time; on a clash " (1)" is appended and GoTo restarts the
        ' scan over all sites, so repeated clashes give "x (1) (1)" and so on until none match.
        _sitename = Now.ToString

laccdoc:        For Each _assite In _aeccdoc.Sites
            If _assite.Name = _sitename Then
                _sitename += " (1)"
                GoTo laccdoc
            End If
        Next

        _assite = _aeccdoc.Sites.Add(_sitename)

        _i = 0
        For Each item In _cart.Cells
            ' Each copy is appended and reopened so it is database resident and exposes AcadObject
            ' for the COM AddFromEntity call; the copy is then erased so no extra polyline stays
            ' in the drawing.
            _pline = plinedublicate(item.Cell)
            _oid = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_oid, OpenMode.ForWrite)
            _pline.ColorIndex = 1

            _assite.ParcelSegments.AddFromEntity(_pline.AcadObject, False)

            _pline.Erase(True)
            _statusdialog.SetLoop1Value(_i, _cart.Cells.Count, 10)
        Next

        _i = 0
        For Each _plineold In _cart.Splitters.Polylines
            _pline = New Polyline
            ' Inserting every vertex at index 0 reverses the vertex order, and bulges and widths
            ' are written as 0, so arcs in the source become straight segments.
            For l = 0 To _plineold.NumberOfVertices - 1
                _pline.AddVertexAt(0, New Point2d(_plineold.GetPoint2dAt(l).X, _plineold.GetPoint2dAt(l).Y), 0, 0, 0)
            Next
            _pline.Closed = _plineold.Closed
            _pline = plinedublicate(_pline)

            _oid = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_oid, OpenMode.ForWrite)

            _assite.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
            _pline.Erase(True)
            _statusdialog.SetLoop1Value(_i, _cart.Splitters.Polylines.Count, 10)
        Next
        ' When the list is empty the loop body never runs, so SetAddStep1(10) is called in its
        ' place; the same pattern follows each splitter loop.
        If _cart.Splitters.Polylines.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If

        _i = 0
        For Each _lineold In _cart.Splitters.Lines
            _pline = New Polyline
            ' Both points go to index 0, so the result runs from EndPoint to StartPoint; Z is
            ' dropped.
            _pline.AddVertexAt(0, New Point2d(_lineold.StartPoint.X, _lineold.StartPoint.Y), 0, 0, 0)
            _pline.AddVertexAt(0, New Point2d(_lineold.EndPoint.X, _lineold.EndPoint.Y), 0, 0, 0)
            _pline = plinedublicate(_pline)

            _oid = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_oid, OpenMode.ForWrite)

            _assite.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
            _pline.Erase(True)
            _statusdialog.SetLoop1Value(_i, _cart.Splitters.Lines.Count, 10)
        Next
        If _cart.Splitters.Lines.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If

        _i = 0
        For Each _alig In _cart.Splitters.Alignments

            _pline = New Polyline
            ' GetPolyline creates a polyline in the drawing; it is duplicated and that generated
            ' one erased at once.
            Dim _polyline As Polyline = _trans.GetObject(_alig.GetPolyline, OpenMode.ForWrite)
            _pline = plinedublicate(_polyline)
            _polyline.Erase(True)

            _oid = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_oid, OpenMode.ForWrite)

            _assite.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
            _pline.Erase(True)
            _statusdialog.SetLoop1Value(_i, _cart.Splitters.Alignments.Count, 10)
        Next
        If _cart.Splitters.Alignments.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If

        _i = 0
        For Each _fl In _cart.Splitters.FeatureLines
            Dim aeccfl As AeccLandFeatureLine = _fl.AcadObject

            Dim _cfeaturelines As New Polyline
            ' GetPoints returns a flat array of X, Y, Z triples, so stepping by 3 reads X at f and
            ' Y at f+1; a 6-element array gives two vertices. Elevations are dropped and, being
            ' inserted at index 0, the vertices end up reversed.
            Dim _pointsarray As Double() = aeccfl.GetPoints(Autodesk.AECC.Interop.Land.AeccLandFeatureLinePointType.aeccFullPoints)

            _plinefeatureline = New Polyline
            For f = 0 To _pointsarray.Length - 1 Step 3
                _plinefeatureline.AddVertexAt(0, New Point2d(_pointsarray(f), _pointsarray(f + 1)), 0, 0, 0)
            Next

            _plinefeatureline = plinedublicate(_plinefeatureline)

            _oid = _btr.AppendEntity(_plinefeatureline)
            _plinefeatureline = _trans.GetObject(_oid, OpenMode.ForWrite)

            _assite.ParcelSegments.AddFromEntity(_plinefeatureline.AcadObject, False)
            _plinefeatureline.Erase(True)
            _statusdialog.SetLoop1Value(_i, _cart.Splitters.FeatureLines.Count, 10)
        Next
        If _cart.Splitters.FeatureLines.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If

        ' The boundary entity itself is added, without a copy, and is not erased.
        _assite.ParcelSegments.AddFromEntity(_cart.Boundary.AcadObject, False)


        _i = 0
        For Each _pline In _cart.AllBorders
            _pline = plinedublicate(_pline)

            _oid = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_oid, OpenMode.ForWrite)
            _pline.ColorIndex = 1
            _assite.ParcelSegments.AddFromEntity(_pline.AcadObject, False)

            _pline.Erase(True)
            _statusdialog.SetLoop1Value(_i, _cart.AllBorders.Count, 10)
        Next

        ' BoundaryOriginal is added too, so parcels are also closed along it.
        _pline = plinedublicate(_cart.BoundaryOriginal)

        _oid = _btr.AppendEntity(_pline)
        _pline = _trans.GetObject(_oid, OpenMode.ForWrite)
        _pline.ColorIndex = 1
        _assite.ParcelSegments.AddFromEntity(_pline.AcadObject, False)

        _pline.Erase(True)

        If _cart.AllBorders.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If



        ' The site's parcels now hold the pieces formed by all segments above; only those that
        ' isPlineInsideBoundary3 places inside BoundaryOriginal become the new cells.
        _cart.Cells = New List(Of CellClass)
        For Each _parcel In _assite.Parcels

            Dim _cellparcel As New CellClass
            _cellparcel = getcellfromparcel(_parcel)

            If isPlineInsideBoundary3(_cart.BoundaryOriginal, _cellparcel.Cell, _btr, _trans) Then
                _cart.Cells.Add(_cellparcel)
            End If
            _statusdialog.SetLoop1Value(_i, _assite.Parcels.Count, 10)
        Next

        ' Same unique-name scheme for the surface; ids that are not TIN surfaces throw on
        ' DirectCast and are skipped by the empty Catch.
        _surfacename = Now.ToString

        surfoids = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument.GetSurfaceIds
laccdoc0:       For Each item In surfoids
            Try
                If DirectCast(_trans.GetObject(item, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.TinSurface).Name = _surfacename Then
                    _surfacename += " (1)"
                    GoTo laccdoc0
                End If
            Catch ex As System.Exception

            End Try
        Next

        ' The surface starts on layer 0 with the first existing surface style and is switched to
        ' the new style below.
        _datacreation = New AeccTinCreationData With {.BaseLayer = "0", .Layer = "0", .Name = _surfacename, .Style = _aeccdoc.SurfaceStyles.Item(0).Name}
        _tinsurface = _aeccdoc.Surfaces.AddTinSurface(_datacreation)

        Dim styleindex As Integer
        ' NewStyleName is declared outside this method; "_1" is appended and the scan restarted
        ' until no style has that name.
        NewStyleName = Now.ToString
laccdoc2:       For styleindex = 0 To _aeccdoc.SurfaceStyles.Count - 1
            If _aeccdoc.SurfaceStyles.Item(styleindex).Name = NewStyleName Then
                NewStyleName += "_1"
                GoTo laccdoc2
            End If
        Next

        _stylenew = _aeccdoc.SurfaceStyles.Add(NewStyleName)

        'switch vertical scale to flat one
        _stylenew.BoundaryStyle.DisplayExteriorBoundaries = True
        _stylenew.BoundaryStyle.DisplayInteriorBoundaries = True
        _stylenew.BoundaryStyle.Display3dType = AeccDisplay3dType.aeccFlattenElevations
        _stylenew.BoundaryStyle.DisplayStylePlan.Visible = True

        _stylenew.ContourStyle.Display3dType = AeccDisplay3dType.aeccFlattenElevations
        _stylenew.ContourStyle.MinorContourInterval = 500
        _stylenew.ContourStyle.MajorContourInterval = 1000
        _stylenew.ContourStyle.BaseElevationInterval = 0
        _stylenew.ContourStyle.MajorContourDisplayStylePlan.Visible = True
        _stylenew.ContourStyle.MinorContourDisplayStylePlan.Visible = True
        _tinsurface.Style = _stylenew

        assobjnew = New List(Of Autodesk.AutoCAD.Interop.Common.AcadEntity)
        ' plinecomfromnet turns each cell into a COM polyline using _volumesurface; cells giving
        ' Nothing are skipped. The list is kept so these breakline entities can be deleted at the
        ' end.
        For Each item In _cart.Cells
            Dim plinenet = plinecomfromnet(item.Cell, _aeccdoc, _volumesurface)
            If plinenet IsNot Nothing Then
                plinenet.Closed = True
                assobjnew.Add(plinenet)
            End If
        Next

        _tinsurface.Breaklines.AddStandardBreakline(assobjnew.ToArray, "Sample Standard Break", 0.1)

        ' The outer boundary clips the surface to _cart.Boundary; the surface is stored on _cart
        ' and is not removed with the site.
        _tinsurface.Boundaries.Add(_cart.Boundary.AcadObject, "1", AeccBoundaryType.aeccBoundaryOuter, True, 0.1)
        _cart.SquareVolumeSurface = _tinsurface

        Dim _countoursarray As Object
        ' With base 0 and major interval 1000 set above, the only major level inside the -10..10
        ' range is elevation 0.
        _countoursarray = _tinsurface.ExtractContour(AeccDisplayOrientation.aeccDisplayOrientationPlan, AeccSurfaceFilterType.aeccSFMajorContours, -10, 10)

        _statusdialog.SetStep1()
        ' Each extracted COM contour is converted to a .NET polyline, a copy is appended to
        ' _cart.Contours, and the COM original is deleted. Contours is not cleared first, so
        ' earlier entries remain until the rebuild below.
        For f = LBound(_countoursarray) To UBound(_countoursarray)
            Dim pl = PLineCOMtoNET(_countoursarray(f), _trans)
            _cart.Contours.Add(plinedublicate(pl))
            _countoursarray(f).Delete()
        Next

        _statusdialog.SetStep1()


        Dim _contournew As Polyline

        Dim _contourscollnew As New List(Of Polyline)

        For nn = 0 To _cart.Contours.Count - 1
            _contourcursor = _cart.Contours(nn)

            ' Border crossings are gathered before any vertices are inserted, so
            ' _contourintersections holds only the points where the contour meets a border.
            _contourintersections = New Point3dCollection
            Dim _borderintersectionresult As New Point3dCollection

            For Each _pline In _cart.AllBorders
                _borderintersectionresult = GetIntersectionPointsPLinePLine(_contourcursor, _pline, Intersect.OnBothOperands)
                For Each _pcopoi In _borderintersectionresult
                    _contourintersections.Add(_pcopoi)
                Next
            Next

            'contour intersection with snake
            insertintersectionpoints(_contourcursor, _cart.SnakePolyline, False)

            ' The snake and border crossings are now inserted as contour vertices, so they can be
            ' matched against _contourintersections and the snake below.
            For Each _pline In _cart.AllBorders
                insertintersectionpoints(_contourcursor, _pline, True)
            Next

            ' The rebuilt polyline keeps, in order, only vertices matching a border crossing
            ' within 0.001 or lying on the snake within 0.0001, so the parts between them become
            ' straight segments. A contour crossing a border at A, touching the snake at S and
            ' crossing another border at B becomes A, S, B.
            If _contourcursor.NumberOfVertices > 2 Then
                _contournew = New Polyline

                For v = 0 To _contourcursor.NumberOfVertices - 1
                    _point2d = _contourcursor.GetPoint2dAt(v)
                    _point3d = _contourcursor.GetPoint3dAt(v)

                    If ispointinpointcollection(_point2d, _contourintersections) Then
                        _contournew.AddVertexAt(_contournew.NumberOfVertices, _point2d, 0, 0, 0)
                    ElseIf IsPointOnPolyline(_cart.SnakePolyline, _point3d, 0.0001) Then
                        _contournew.AddVertexAt(_contournew.NumberOfVertices, _point2d, 0, 0, 0)
                    End If
                Next

                ' A closed contour, with start and end within 0.001, is closed again by repeating
                ' the first kept vertex at the end.
                If TwoPoints3dDistance(_contourcursor.StartPoint, _contourcursor.EndPoint) <= 0.001 AndAlso _contournew.NumberOfVertices > 0 Then
                    _contournew.AddVertexAt(_contournew.NumberOfVertices, _contournew.GetPoint2dAt(0), 0, 0, 0)
                End If

                _contourscollnew.Add(_contournew)
            End If
        Next

        _point3d = New Point3d
        _point1 = New Point3d
        _point2 = New Point3d

        ' Only contours with at least two vertices whose first segment's midpoint lies on
        ' _volumesurface are kept; for (0,0) and (4,2) the tested point is (2,1) at Z 0.
        _cart.Contours = New List(Of Polyline)
        For Each _contourcursor In _contourscollnew
            If _contourcursor.NumberOfVertices > 1 Then

                _point1 = _contourcursor.GetPoint3dAt(0)
                _point2 = _contourcursor.GetPoint3dAt(1)
                _pointmiddle = New Point3d((_point1.X + _point2.X) / 2, (_point1.Y + _point2.Y) / 2, 0)

                If ispointonvolsurfaces(_volumesurface, _pointmiddle) Then
                    _cart.Contours.Add(_contourcursor)
                End If

            End If
        Next

        _i = 0
        ' The trimmed contours become further parcel segments, splitting the existing parcels
        ' along them.
        For Each _contourcursor In _cart.Contours
            _pline = plinedublicate(_contourcursor)
            _oid = _btr.AppendEntity(_pline)
            _pline = _trans.GetObject(_oid, OpenMode.ForWrite)
            _assite.ParcelSegments.AddFromEntity(_pline.AcadObject, False)
            _pline.Erase(True)
            _statusdialog.SetLoop1Value(_i, _cart.Contours.Count, 10)
        Next
        If _cart.Contours.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If


        ' Final cells are parcels no larger than 1.1 times the square area (size 10 allows 110),
        ' with volume per IsAreaHasVolume2 and inside _cart.Boundary. AndAlso stops at the first
        ' failing test, so the area check runs before the other two.
        _cart.Cells = New List(Of CellClass)
        For Each _parcel In _assite.Parcels
            Dim _cellparcel As New CellClass

            _cellparcel = getcellfromparcel(_parcel)
            If _cellparcel.Cell.Area <= _cart.SquareSize * _cart.SquareSize * 1.1 AndAlso IsAreaHasVolume2(_cellparcel.Cell, _volumesurface, _btr, _trans) AndAlso isPlineInsideBoundary3(_cart.Boundary, _cellparcel.Cell, _btr, _trans) Then
                _cart.Cells.Add(getcellfromparcel(_parcel))
            End If

            _statusdialog.SetLoop1Value(_i, _assite.Parcels.Count, 10)
        Next

        ' The breakline polylines are deleted and the site is removed only after the cells have
        ' been read from its parcels.
        For Each item In assobjnew
            item.Delete()
        Next

        _aeccdoc.Sites.Remove(_assite)
        _statusdialog.SetStep1()
    End Sub

    ''' <summary>
    ''' A linear scan that compares only X and Y: each 3D point is projected to 2D, and a match
    ''' within _aaprox (default 0.001) returns True, while an empty collection returns False. With
    ''' the default, (1,1) matches (1.0005,1,7) but not (1.002,1,0).
    ''' </summary>
    Friend Shared Function ispointinpointcollection(ByVal _point As Point2d, _
                                               ByVal _pointscollection As Point3dCollection, _
                                               Optional ByVal _aaprox As Double = 0.001) As Boolean

        For Each i In _pointscollection
            If ConvertPoint3dToPoint2d(i).GetDistanceTo(_point) <= _aaprox Then
                Return True
            End If
        Next

        Return False
    End Function
End Class
