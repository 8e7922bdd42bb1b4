' Helpers for grid cells laid over Civil 3D surfaces: they turn feature lines into 2D outlines,
' test whether points or cells fall on the surfaces, and compute signed bounded volumes. Surface
' coverage is tested the same way throughout: FindElevationAtXY is called, and any exception
' counts as "not on the surface". Cell centroids drive the elevation lookups and the cut/fill
' sign, while GetBoundedVolumesResult passes a closed vertex ring to a TIN volume surface and
' retries with a cleaned outline if that throws. BlockCreating keeps one elevations block
' definition in the drawing, creating it once and afterwards only refreshing its attribute
' definitions from the text settings.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Partial Class GeneralClass
    ''' <summary>
    ''' Returns a 2D outline of the feature line's base curve, with elevations dropped; a 3D base
    ''' curve is rebuilt vertex by vertex into a new Polyline.
    ''' </summary>
    Friend Shared Function ConvertFeatureLineToPoltline(_featureline As FeatureLine, _trans As Transaction, _btr As BlockTableRecord) As Polyline
        Dim flbasecurve = _featureline.BaseCurve
        If TypeOf flbasecurve Is Polyline Then
            ' The caller receives the feature line's own base curve object here, not a new
            ' polyline.
            Return CType(flbasecurve, Polyline)
        Else
            Dim newpline As New Polyline
            ' Any base curve that is not a Polyline is cast to Polyline3d, so a different curve
            ' type throws InvalidCastException.
            Dim fl3d = CType(flbasecurve, Polyline3d)
            ' The 3D curve is added to the block and the transaction before its vertex ids are
            ' opened through the transaction, and it is erased again once they are copied.
            _btr.AppendEntity(fl3d)
            _trans.AddNewlyCreatedDBObject(fl3d, True)
            Dim pv As PolylineVertex3d
            For Each v As ObjectId In fl3d
                pv = _trans.GetObject(v, OpenMode.ForRead)
                ' Inserting at NumberOfVertices appends, so vertex order is kept; bulge and widths
                ' are zero, so every segment of the result is straight.
                newpline.AddVertexAt(newpline.NumberOfVertices, New Point2d(pv.Position.X, pv.Position.Y), 0, 0, 0)
            Next
            fl3d.Erase(True)
            ' The new polyline is not in the database; the caller must append it if it is to be
            ' drawn.
            Return newpline
        End If
    End Function
    ''' <summary>
    ''' True only when both the base and the compare surface return an elevation at the point's XY;
    ''' the first lookup that throws returns False.
    ''' </summary>
    Friend Shared Function ispointonsurfaces(_cart As CartogrammClass, _point As Point3d) As Boolean
        Try
            _cart.BaseSurface.FindElevationAtXY(_point.X, _point.Y)
        Catch ex As Exception
            Return False
        End Try
        Try
            _cart.CompareSurface.FindElevationAtXY(_point.X, _point.Y)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Same coverage test as ispointonsurfaces, but against a single volume surface.
    ''' </summary>
    Friend Shared Function ispointonvolsurfaces(_surf As TinVolumeSurface, _point As Point3d) As Boolean
        Try
            _surf.FindElevationAtXY(_point.X, _point.Y)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Does nothing unless elevation grouping is on; it then creates the elevations block or
    ''' updates the existing one inside one transaction.
    ''' </summary>
    Friend Shared Sub BlockCreating(_settings As SettingsClass, _angle As Double)
        If _settings.ElevationsGrouping Then
            ' Rotation is forced to zero whatever the caller passes, so all attribute definitions
            ' in the block stay upright.
            _angle = 0
            Using trans As Transaction = Core.Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction
                Dim db As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
                Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForWrite)
                Dim btr As New BlockTableRecord
                ' For an existing block only its attribute definitions are rewritten from the
                ' current settings; the circle and any other geometry are left as they are.
                If bt.Has(NameElevationsBlock) Then
                    btr = trans.GetObject(bt(NameElevationsBlock), OpenMode.ForWrite)
                    For Each btrobjectid As ObjectId In btr
                        Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity = trans.GetObject(btrobjectid, OpenMode.ForWrite)
                        ' Only exact AttributeDefinition objects are matched, and only the tags
                        ' FG, EG and DELTA are changed; other tags pass through untouched.
                        If ent.GetType Is GetType(AttributeDefinition) Then
                            Dim attdef As AttributeDefinition = ent
                            Select Case attdef.Tag
                                Case "FG"
                                    attdef.Prompt = "FG"
                                    attdef.Verifiable = True
                                    attdef.LockPositionInBlock = True
                                    ' FG sits above and right of the insertion point at (1,
                                    ' 0.3331), with default left justification.
                                    attdef.Position = New Point3d(1, 0.3331, 0)
                                    attdef.Height = Settings.FGPointText.TextHeight
                                    attdef.Oblique = 0.26
                                    attdef.WidthFactor = 0.8
                                    attdef.Rotation = _angle
                                    Dim styleid = GetTextStyleIDByName(trans, Settings.FGPointText.TextStyle)
                                    ' The text style is assigned only when a style with the
                                    ' configured name was found; otherwise the definition keeps
                                    ' its current style.
                                    If styleid <> Nothing Then
                                        attdef.TextStyleId = styleid
                                    End If
                                    attdef.Layer = NameLayerFGPoints
                                    attdef.TextString = "0.00"
                                Case "EG"
                                    attdef.Prompt = "EG"
                                    attdef.Verifiable = True
                                    attdef.LockPositionInBlock = True
                                    ' EG mirrors FG below the axis at (1, -0.3331).
                                    attdef.Position = New Point3d(1, -0.3331, 0)
                                    attdef.Height = Settings.EGPointText.TextHeight
                                    attdef.Oblique = 0.26
                                    attdef.WidthFactor = 0.8
                                    attdef.Rotation = _angle
                                    Dim styleid = GetTextStyleIDByName(trans, Settings.EGPointText.TextStyle)
                                    If styleid <> Nothing Then
                                        attdef.TextStyleId = styleid
                                    End If
                                    attdef.Layer = NameLayerEGPoints
                                    attdef.TextString = "0.00"
                                    attdef.Justify = AttachmentPoint.TopLeft
                                    ' With a non-default justification the alignment point governs
                                    ' placement, so setting it to Position pins the text's
                                    ' top-left corner there.
                                    attdef.AlignmentPoint = attdef.Position
                                Case "DELTA"
                                    attdef.Prompt = "Delta"
                                    attdef.Verifiable = True
                                    attdef.LockPositionInBlock = True
                                    ' DELTA sits left of the marker at (-1, 0.3331); BaseRight
                                    ' makes its text end at that point, growing leftward away from
                                    ' the circle.
                                    attdef.Position = New Point3d(-1, 0.3331, 0)
                                    attdef.Height = Settings.DeltaPointText.TextHeight
                                    attdef.Oblique = 0.26
                                    attdef.WidthFactor = 0.8
                                    attdef.Rotation = _angle
                                    Dim styleid = GetTextStyleIDByName(trans, Settings.DeltaPointText.TextStyle)
                                    If styleid <> Nothing Then
                                        attdef.TextStyleId = styleid
                                    End If
                                    attdef.Layer = NameLayerDeltaPoints
                                    attdef.TextString = "0.00"
                                    attdef.Justify = AttachmentPoint.BaseRight
                                    attdef.AlignmentPoint = attdef.Position
                            End Select
                        End If
                    Next
                Else
                    ' The new record is added to the block table and registered with the
                    ' transaction before it is named and given its attributes.
                    bt.Add(btr)
                    trans.AddNewlyCreatedDBObject(btr, True)
                    btr.Name = NameElevationsBlock
                    btr.Origin = Point3d.Origin
                    btr.BlockScaling = BlockScaling.Uniform
                    btr.Units = UnitsValue.Meters
                    btr.Explodable = True
                    Dim circ As Circle = New Circle
                    circ.Center = Point3d.Origin
                    ' A 0.2-radius circle at the block origin marks the point itself.
                    circ.Radius = 0.2
                    Dim atrdeffg As AttributeDefinition = New AttributeDefinition()
                    atrdeffg.Tag = "FG"
                    atrdeffg.Prompt = "FG"
                    atrdeffg.Verifiable = True
                    atrdeffg.LockPositionInBlock = True
                    atrdeffg.Position = New Point3d(1, 0.3331, 0)
                    atrdeffg.Height = Settings.FGPointText.TextHeight
                    atrdeffg.Oblique = 0.26
                    atrdeffg.WidthFactor = 0.8
                    atrdeffg.Rotation = _angle
                    Dim styleid = GetTextStyleIDByName(trans, Settings.FGPointText.TextStyle)
                    If styleid <> Nothing Then
                        atrdeffg.TextStyleId = styleid
                    End If
                    atrdeffg.Layer = NameLayerFGPoints
                    atrdeffg.TextString = "0.00"

                    Dim atrdefeg As AttributeDefinition = New AttributeDefinition()
                    atrdefeg.Tag = "EG"
                    atrdefeg.Prompt = "EG"
                    atrdefeg.Verifiable = True
                    atrdefeg.LockPositionInBlock = True
                    atrdefeg.Position = New Point3d(1, -0.3331, 0)
                    atrdefeg.Height = Settings.EGPointText.TextHeight
                    atrdefeg.Oblique = 0.26
                    atrdefeg.WidthFactor = 0.8
                    atrdefeg.Rotation = _angle
                    styleid = GetTextStyleIDByName(trans, Settings.EGPointText.TextStyle)
                    If styleid <> Nothing Then
                        atrdefeg.TextStyleId = styleid
                    End If
                    atrdefeg.Layer = NameLayerEGPoints
                    atrdefeg.TextString = "0.00"
                    atrdefeg.Justify = AttachmentPoint.TopLeft
                    atrdefeg.AlignmentPoint = atrdefeg.Position

                    Dim atrdefdelta As AttributeDefinition = New AttributeDefinition()
                    atrdefdelta.Tag = "DELTA"
                    atrdefdelta.Prompt = "Delta"
                    atrdefdelta.Verifiable = True
                    atrdefdelta.LockPositionInBlock = True
                    atrdefdelta.Position = New Point3d(-1, 0.3331, 0)
                    atrdefdelta.Height = Settings.DeltaPointText.TextHeight
                    atrdefdelta.Oblique = 0.26
                    atrdefdelta.WidthFactor = 0.8
                    atrdefdelta.Rotation = _angle
                    styleid = GetTextStyleIDByName(trans, Settings.DeltaPointText.TextStyle)
                    If styleid <> Nothing Then
                        atrdefdelta.TextStyleId = styleid
                    End If
                    atrdefdelta.Layer = NameLayerDeltaPoints
                    atrdefdelta.TextString = "0.00"
                    atrdefdelta.Justify = AttachmentPoint.BaseRight
                    atrdefdelta.AlignmentPoint = atrdefdelta.Position

                    ' Every new entity is both appended to the block and registered with the
                    ' transaction so it is saved on commit.
                    btr.AppendEntity(circ)
                    trans.AddNewlyCreatedDBObject(circ, True)
                    btr.AppendEntity(atrdefdelta)
                    trans.AddNewlyCreatedDBObject(atrdefdelta, True)
                    btr.AppendEntity(atrdefeg)
                    trans.AddNewlyCreatedDBObject(atrdefeg, True)
                    btr.AppendEntity(atrdeffg)
                    trans.AddNewlyCreatedDBObject(atrdeffg, True)
                End If
                ' Commit is required; disposing the transaction at End Using without it would roll
                ' back every change above.
                trans.Commit()
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Returns the surface elevation at the cell's centroid, or 0 when the centroid cannot be
    ''' computed or lies off the surface.
    ''' </summary>
    Friend Shared Function checkvolume(_square As Polyline, _surface As TinSurface) As Double
        Try
            Dim squarecentroid As Point3d = GetCentriod3d(_square)
            Return _surface.FindElevationAtXY(squarecentroid.X, squarecentroid.Y)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns -1 when the base surface is above the compare surface at the centroid, and 1
    ''' otherwise; a failed lookup also yields 1.
    ''' </summary>
    Friend Shared Function getsign(_cell As Polyline, _basesurf As TinSurface, _comparesurf As TinSurface) As Integer
        Dim cellcentr As Point3d = Nothing
        Try
            cellcentr = GetCentriod3d(_cell)
            Dim basezval = _basesurf.FindElevationAtXY(cellcentr.X, cellcentr.Y)
            Dim comparezval = _comparesurf.FindElevationAtXY(cellcentr.X, cellcentr.Y)
            If basezval > comparezval Then
                Return -1
            Else
                Return 1
            End If
        Catch ex As Exception
            Return 1
        End Try
    End Function
    ''' <summary>
    ''' Builds a closed vertex ring from the boundary in the same way as GetBoundedVolumesResult.
    ''' </summary>
    Friend Shared Function GetBoundedVolumes(_surf As TinVolumeSurface, _bound As Polyline) As SurfaceVolumeInfo
        Dim volinfo As New SurfaceVolumeInfo
        Dim PtCol As New Point3dCollection
        For i As Integer = 0 To _bound.NumberOfVertices - 1
            PtCol.Add(_bound.GetPoint3dAt(i))
        Next
        Dim first = New Point3d, last = New Point3d
        ' A boundary with no vertices makes Item(0) throw here.
        first = PtCol.Item(0)
        last = PtCol.Item(PtCol.Count - 1)
        ' Only X and Y are compared, so a ring whose ends differ only in Z counts as closed.
        If first.X <> last.X Or first.Y <> last.Y Then
            PtCol.Add(New Point3d(first.X, first.Y, first.Z))
        End If
        Return volinfo
    End Function
    ''' <summary>
    ''' Returns the cell's net volume with its sign taken from which surface is higher at the
    ''' centroid; 0 is returned only when both the direct and the cleaned-outline attempts throw.
    ''' </summary>
    Friend Shared Function GetBoundedVolumesResult(_surf As TinVolumeSurface, _bound As Polyline, _btr As Object, _trans As Object, _cart As CartogrammClass, _setts As SettingsClass) As Double
        ' Sets Closed on the caller's polyline itself, not on a copy.
        _bound.Closed = True
        Dim resultvol As Double, rawresult As Double
        Dim cellcentr As Point2d
        Dim zvalbase As Double
        Dim zvalsurf As Double
        Dim volinfo As New SurfaceVolumeInfo
        Dim PtCol As New Point3dCollection
        For i As Integer = 0 To _bound.NumberOfVertices - 1
            PtCol.Add(_bound.GetPoint3dAt(i))
        Next
        Dim first = New Point3d, last = New Point3d
        first = PtCol.Item(0)
        last = PtCol.Item(PtCol.Count - 1)
        If first.X <> last.X Or first.Y <> last.Y Then
            PtCol.Add(New Point3d(first.X, first.Y, first.Z))
        End If
        Try
            volinfo = _surf.GetBoundedVolumes(PtCol)
            ' Net volume is Fill minus Cut; for example Fill 12 and Cut 5 give 7.
            rawresult = volinfo.Fill - volinfo.Cut
            Try
                ' Only the magnitude of the net volume is kept: with base 100.2 and compare 100.5
                ' the 7 stays +7, and with base 100.5 and compare 100.2 it becomes -7. If a lookup
                ' throws, the sign of Fill minus Cut is left as is.
                cellcentr = GetCentriod2d(_bound)
                zvalbase = _cart.BaseSurface.FindElevationAtXY(cellcentr.X, cellcentr.Y)
                zvalsurf = _cart.CompareSurface.FindElevationAtXY(cellcentr.X, cellcentr.Y)
                If zvalbase < zvalsurf Then
                    rawresult = Math.Abs(rawresult)
                Else
                    rawresult = Math.Abs(rawresult) * -1
                End If
            Catch ex As Exception
            End Try
            resultvol = rawresult
        Catch ex As Exception
            ' Fallback for when the volume call rejects the raw boundary: the outline is passed
            ' through cleanuppline and closed, and the ring is rebuilt from it.
            Try
                Dim plcl As New Polyline
                plcl = cleanuppline(_bound)
                plcl.Closed = True
                PtCol = New Point3dCollection
                For i As Integer = 0 To plcl.NumberOfVertices - 1
                    PtCol.Add(plcl.GetPoint3dAt(i))
                Next
                first = PtCol.Item(0)
                last = PtCol.Item(PtCol.Count - 1)
                If first.X <> last.X Or first.Y <> last.Y Then
                    PtCol.Add(New Point3d(first.X, first.Y, first.Z))
                End If
                volinfo = _surf.GetBoundedVolumes(PtCol)
                rawresult = volinfo.Fill - volinfo.Cut
                Try
                    ' The sign is still taken at the centroid of the original boundary, not of the
                    ' cleaned outline.
                    cellcentr = GetCentriod2d(_bound)
                    zvalbase = _cart.BaseSurface.FindElevationAtXY(cellcentr.X, cellcentr.Y)
                    zvalsurf = _cart.CompareSurface.FindElevationAtXY(cellcentr.X, cellcentr.Y)
                    If zvalbase < zvalsurf Then
                        rawresult = Math.Abs(rawresult)
                    Else
                        rawresult = Math.Abs(rawresult) * -1
                    End If
                Catch ex2 As Exception
                End Try
                resultvol = rawresult
                Return resultvol
            Catch ex2 As Exception
                ' Returning 0 means the cell adds nothing when neither outline produces a volume.
                Return 0
            End Try
        End Try
        Return resultvol
    End Function
    ''' <summary>
    ''' True when any qualifying vertex of the cell, or failing that its centroid, has an elevation
    ''' on the volume surface.
    ''' </summary>
    Friend Shared Function IsAreaHasVolume(_cart As CartogrammClass, _square As Polyline, _volsurf As TinVolumeSurface) As Boolean
        Dim hasvolume As Boolean = False
        Dim sqrpt As Point3d
        Try
            For i As Integer = 0 To _square.NumberOfVertices - 1
                sqrpt = _square.GetPoint3dAt(i)
                ' Vertices within 0.0001 of the main boundary are skipped.
                If IsPointOnPolyline(_cart.Boundary, sqrpt, 0.0001) = False Then
                    ' A vertex is tested once for each hide entity it is not on, so with an empty
                    ' BoundaryHide no vertex is tested and the centroid check alone decides.
                    For Each hideentity In _cart.BoundaryHide
                        If IsPointOnPolyline(hideentity, sqrpt, 0.0001) = False Then
                            Try
                                _volsurf.FindElevationAtXY(sqrpt.X, sqrpt.Y)
                                hasvolume = True
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                End If
            Next
            ' Centroid fallback for cells none of whose qualifying vertices hit the volume
            ' surface.
            If hasvolume = False Then
                Dim centroid As Point3d = GetCentriod3d(_square)
                Try
                    _volsurf.FindElevationAtXY(centroid.X, centroid.Y)
                    hasvolume = True
                Catch ex As Exception
                End Try
            End If
            Return hasvolume
        Catch ex As Exception
            ' An exception from the vertex or boundary checks returns whatever had been found up
            ' to that point.
            Return hasvolume
        End Try
    End Function
    ''' <summary>
    ''' Decides coverage by a point lookup when the centroid lies inside the cell, and by bounded
    ''' volumes otherwise.
    ''' </summary>
    Friend Shared Function IsAreaHasVolume2(_square As Polyline, _volsurf As TinVolumeSurface, _btr As BlockTableRecord, _trans As Transaction) As Boolean
        Dim sqrcentroid As Point3d = GetCentriod3d(_square)
        ' For a convex cell the centroid is inside, so a single elevation lookup there decides the
        ' result.
        If IsPointInsidePLine(_square, sqrcentroid) Then
            Try
                _volsurf.FindElevationAtXY(sqrcentroid.X, sqrcentroid.Y)
            Catch ex As Exception
                Return False
            End Try
            Return True
        Else
            Dim PtCol As New Point3dCollection
            For i As Integer = 0 To _square.NumberOfVertices - 1
                PtCol.Add(_square.GetPoint3dAt(i))
            Next
            ' The first vertex is appended unconditionally, so an outline that already repeats its
            ' start point gets it twice.
            PtCol.Add(_square.GetPoint3dAt(0))
            Dim volinfo As SurfaceVolumeInfo
            Try
                volinfo = _volsurf.GetBoundedVolumes(PtCol)
            Catch ex As Exception
                Return False
            End Try
            ' Both Cut and Fill must be non-zero: Cut 0 with Fill 3 returns False, and Cut 2 with
            ' Fill 3 returns True.
            If volinfo.Cut <> 0 And volinfo.Fill <> 0 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
End Class
