' Draws cartogram hatches and clips polylines against one another using AutoCAD regions.
' drawhatches walks the cart's HatchLoops in one transaction and builds one fill or cut hatch per
' contour in the current space, tagging each with the cart ID. CropSquare and CropSquare2 turn two
' closed polylines into regions and apply a boolean operation. They then explode the result and
' turn it back into polylines through ConvertRegionToPolyline. SplitSquare cuts a cell along a
' contour, adds the pieces to the shared Cells list and replaces the cell's own outline with what
' is left.
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Partial Friend Class GeneralClass
    Friend Shared Sub drawhatches(cart As CartogrammClass)
        ' Once any hatch fails to build, neither branch tries another hatch for the rest of the
        ' loop, so the UnableHatch message appears at most once per call.
        Dim erroroccured As Boolean = False
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim hatch As Hatch
        ' These three collections are reused for every contour and are cleared before each hatch
        ' gets its loops.
        Dim outerobjectids As New ObjectIdCollection
        Dim InnerHoleObjectIds As New ObjectIdCollection
        Dim InnerTextObjectIds As New ObjectIdCollection
        ' Every hatch for the cart is committed together at the end; the per-contour Try swallows
        ' anything that escapes, so the commit still runs.
        Using trans As Transaction = db.TransactionManager.StartTransaction
            ' CurrentSpaceId puts the hatches in whichever space is active when the command runs.
            Dim BTR As BlockTableRecord = trans.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
            For Each hatchcontour As hatchloopsclass In cart.HatchLoops
                Try
                    ' IsFill picks the fill or the cut settings, colour and layer; each kind is
                    ' drawn only while its Enabled flag is set.
                    If hatchcontour.IsFill Then
                        If cart.HatchFill.Enabled And Not erroroccured Then
                            Try
                                hatch = New Hatch()
                                ' The scale is set before SetHatchPattern because the pattern is
                                ' generated with the scale in effect at that moment.
                                hatch.PatternScale = Settings.FillHatch.HatchScale
                                hatch.SetHatchPattern(HatchPatternType.PreDefined, cart.HatchFill.Name)
                                hatch.Color = Color.FromRgb(cart.HatchFill.Color_R, cart.HatchFill.Color_G, cart.HatchFill.Color_B)
                                hatch.Layer = NameLayerHatchFill
                                BTR.AppendEntity(hatch)
                                trans.AddNewlyCreatedDBObject(hatch, True)
                                XDataClass.WriteCartIDToEntity(hatch, cart.ID, 0, trans, BTR)
                                ' Settings hold the angle in degrees, and it is converted to
                                ' radians, e.g. 45 becomes 45·π/180 ≈ 0.7854.
                                hatch.PatternAngle = Settings.FillHatch.HatchAngle * Math.PI / 180.0
                                outerobjectids.Clear()
                                InnerTextObjectIds.Clear()
                                InnerHoleObjectIds.Clear()

                                outerobjectids.Add(hatchcontour.Outer)
                                ' A default ObjectId means the contour has no text to keep clear
                                ' of.
                                If hatchcontour.Inner_Text <> Nothing Then
                                    InnerTextObjectIds.Add(hatchcontour.Inner_Text)
                                End If

                                ' The fill branch adds the outer boundary as a Default loop, while
                                ' the cut branch uses External.
                                hatch.AppendLoop(HatchLoopTypes.Default, outerobjectids)

                                If hatchcontour.Inner_Text <> Nothing Then
                                    ' The Textbox loop leaves the area around the text unhatched.
                                    hatch.AppendLoop(HatchLoopTypes.Textbox, InnerTextObjectIds)
                                End If
                                ' Each hole is appended as its own loop inside its own Try, so a
                                ' hole that cannot form a loop is skipped and the rest of the
                                ' hatch is kept.
                                For Each id As ObjectId In hatchcontour.Inner
                                    Dim x As New ObjectIdCollection
                                    x.Add(id)
                                    Try
                                        hatch.AppendLoop(HatchLoopTypes.Default, x)
                                    Catch ex As Exception
                                    End Try
                                Next


                            Catch ex As Exception
                                ' A hatch is already in the database before its loops are added.
                                ' If it fails before getting any loop, it is erased; one that has
                                ' at least one loop stays in the drawing.
                                If hatch IsNot Nothing AndAlso Not hatch.ObjectId.IsNull AndAlso Not hatch.IsErased AndAlso hatch.NumberOfLoops = 0 Then hatch.Erase()
                                erroroccured = True
                                MsgBox(CurrentLanguage.Messages.UnableHatch, MsgBoxStyle.Exclamation)
                                ' The fill branch also shows the exception text and stack trace;
                                ' the cut branch shows only the first message.
                                MsgBox(ex.Message + vbLf + ex.StackTrace)
                            End Try
                        End If
                    Else
                        If cart.HatchCut.Enabled And Not erroroccured Then
                            Try
                                hatch = New Hatch()
                                hatch.PatternScale = Settings.CutHatch.HatchScale
                                hatch.SetHatchPattern(HatchPatternType.PreDefined, cart.HatchCut.Name)
                                hatch.Color = Color.FromRgb(cart.HatchCut.Color_R, cart.HatchCut.Color_G, cart.HatchCut.Color_B)
                                hatch.Layer = NameLayerHatchCut
                                BTR.AppendEntity(hatch)
                                trans.AddNewlyCreatedDBObject(hatch, True)
                                XDataClass.WriteCartIDToEntity(hatch, cart.ID, 0, trans, BTR)
                                hatch.PatternAngle = Settings.CutHatch.HatchAngle * Math.PI / 180.0
                                outerobjectids.Clear()
                                InnerTextObjectIds.Clear()
                                InnerHoleObjectIds.Clear()

                                outerobjectids.Add(hatchcontour.Outer)
                                If hatchcontour.Inner_Text <> Nothing Then
                                    InnerTextObjectIds.Add(hatchcontour.Inner_Text)
                                End If

                                For Each id As ObjectId In hatchcontour.Inner
                                    InnerHoleObjectIds.Add(id)
                                Next

                                ' The cut hatch marks its outer boundary as External; the holes
                                ' below still go in one at a time, as in the fill branch.
                                hatch.AppendLoop(HatchLoopTypes.External, outerobjectids)
                                If hatchcontour.Inner_Text <> Nothing Then
                                    hatch.AppendLoop(HatchLoopTypes.Textbox, InnerTextObjectIds)
                                End If
                                For Each id As ObjectId In hatchcontour.Inner
                                    Dim templist As New ObjectIdCollection
                                    templist.Add(id)
                                    Try
                                        hatch.AppendLoop(HatchLoopTypes.Default, templist)
                                    Catch ex As Exception
                                    End Try
                                Next

                            Catch ex As Exception
                                If hatch IsNot Nothing AndAlso Not hatch.ObjectId.IsNull AndAlso Not hatch.IsErased AndAlso hatch.NumberOfLoops = 0 Then hatch.Erase()
                                erroroccured = True
                                MsgBox(CurrentLanguage.Messages.UnableHatch, MsgBoxStyle.Exclamation)
                            End Try
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next

            trans.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Builds an open lightweight polyline through the points in order, dropping Z and using zero
    ''' bulge and width; for example, three points give three vertices with no closing segment.
    ''' </summary>
    Friend Shared Function PLineFromPoint3dCollection(Points As Point3dCollection) As Polyline
        Dim ret As New Polyline
        Dim i As Integer = 0
        For Each en As Point3d In Points
            ret.AddVertexAt(i, New Point2d(en.X, en.Y), 0, 0, 0)
            i += 1
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Returns the pieces of Square after Mode is applied against Boundary. When errorsreport is
    ''' False, the first piece replaces the caller's Square and is removed from the list, and the
    ''' temporary region is erased. When it is True, all pieces are returned, the region stays in
    ''' the drawing and exceptions are shown. A zero-area boundary or result gives an empty list
    ''' with Square unchanged.
    ''' </summary>
    Friend Shared Function CropSquare(Boundary As Polyline, ByRef Square As Polyline, Mode As BooleanOperationType, ByRef btr As Object, ByRef trans As Transaction, Optional errorsreport As Boolean = False) As List(Of Polyline)
        Dim squareregion As Region = Nothing
        Try
            Dim boundaryregion As New Region()
            Dim tempobjectscollection As New DBObjectCollection
            tempobjectscollection.Add(Boundary)
            Dim tempobjectscollection2 As New DBObjectCollection
            ' A single closed polyline yields one region, and only the first region returned is
            ' used.
            boundaryregion = Region.CreateFromCurves(tempobjectscollection)(0)
            ' A degenerate boundary with no area ends the method with an empty list.
            If boundaryregion.Area > 0 Then
                squareregion = New Region()
                tempobjectscollection = New DBObjectCollection
                tempobjectscollection.Add(Square)
                tempobjectscollection2 = New DBObjectCollection
                squareregion = Region.CreateFromCurves(tempobjectscollection)(0)
                ' The square region is put in the drawing here and erased afterwards, unless
                ' errorsreport is set.
                AppendEntity(squareregion, btr, trans, 7, 0)
                ' The square region is changed in place, and Mode decides whether the overlap is
                ' kept or the boundary is cut away.
                squareregion.BooleanOperation(Mode, boundaryregion)
                tempobjectscollection = New DBObjectCollection
                If squareregion.Area > 0 Then
                    ' Exploding the result gives the loop curves that ConvertRegionToPolyline
                    ' joins back into polylines.
                    squareregion.Explode(tempobjectscollection)
                    If Not errorsreport Then
                        squareregion.Erase(True)
                    End If
                    Dim Plines As New List(Of Polyline)
                    Plines = ConvertRegionToPolyline(tempobjectscollection, btr, trans)
                    ' The caller's Square is replaced by the first resulting polyline, so it now
                    ' holds the cropped shape.
                    Square = Plines(0)
                    If Not errorsreport Then
                        Plines.RemoveAt(0)
                    End If
                    Return Plines
                End If
                If Not errorsreport Then
                    squareregion.Erase(True)
                End If
            End If
        Catch ex As Exception
            ' If an exception hits after the square region has been added to the drawing, it is
            ' removed here so that no stray region is left behind.
            If Not errorsreport AndAlso squareregion IsNot Nothing AndAlso Not squareregion.ObjectId.IsNull AndAlso Not squareregion.IsErased Then squareregion.Erase(True)
            If errorsreport Then MsgBox(ex.Message + vbLf + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
        Return New List(Of Polyline)
    End Function
    ''' <summary>
    ''' Always subtracts Boundary from Square and appends every resulting polyline to plines.
    ''' Nothing is appended when the boundary has no area or nothing of the square is left. On any
    ''' exception, the untouched Square is appended instead, so the caller never loses the shape.
    ''' </summary>
    Friend Shared Sub CropSquare2(Boundary As Polyline, Square As Polyline, btr As Object, trans As Transaction, ByRef plines As List(Of Polyline))
        Dim Cropped As New List(Of Polyline)
        Try
            Dim boundaryregion As New Region()
            Dim squareregion As New Region()

            Dim boundarycurves As New DBObjectCollection
            Dim squarecurves As New DBObjectCollection
            Dim boundaryregions As New DBObjectCollection

            Dim squareregions As New DBObjectCollection


            boundarycurves.Add(Boundary)
            squarecurves.Add(Square)

            ' Unlike CropSquare, neither region is added to the drawing here.
            boundaryregions = Region.CreateFromCurves(boundarycurves)
            squareregions = Region.CreateFromCurves(squarecurves)

            boundaryregion = boundaryregions.Item(0)
            squareregion = squareregions.Item(0)


            If boundaryregion.Area > 0 Then
                squareregion.BooleanOperation(BooleanOperationType.BoolSubtract, boundaryregion)

                If squareregion.Area > 0 Then
                    squarecurves = New DBObjectCollection
                    squareregion.Explode(squarecurves)
                    Cropped = ConvertRegionToPolyline(squarecurves, btr, trans)
                End If
            End If
        Catch ex As Exception
            Cropped.Add(Square)
        End Try
        plines.AddRange(Cropped.ToArray)
    End Sub

    ''' <summary>
    ''' Splits a cell along a contour that crosses it. Each pair of crossing points bounds a piece
    ''' built from a contour stretch joined to an arc of the cell outline. That piece is added to
    ''' Cells and subtracted from the cell's region. The rest of the region becomes Square.Cell, and
    ''' any further parts of it become new cells in the same column.
    ''' </summary>
    Friend Shared Sub SplitSquare(ByRef Cells As List(Of CellClass), Contour As Polyline, ByRef Square As CellClass, ByRef btr As Object, ByRef trans As Transaction)
        Dim SPoint As New Autodesk.AutoCAD.Geometry.Point3d
        Dim EPoint As New Autodesk.AutoCAD.Geometry.Point3d
        Dim SIndex As Integer = 0
        Dim EIndex As Integer = 0
        Dim SLine As Line = Nothing
        Dim ELine As Line = Nothing
        Dim SELine As Line = Nothing
        Dim d_SLine As Double = 0
        Dim d_ELine As Double = 0
        Dim pointsList As New Autodesk.AutoCAD.Geometry.Point3dCollection
        ' These are the crossings of the cell outline with the contour, counting only points on
        ' both polylines.
        pointsList = GetIntersectionPointsPLinePLine(Square.Cell, Contour, Autodesk.AutoCAD.DatabaseServices.Intersect.OnBothOperands)

        IPointsCleanUp(pointsList, Square.Cell, Contour)
        ' Each crossing is inserted as a vertex into both polylines, with a 0.001 tolerance, so
        ' vertex indices can later address the exact crossing points.
        For Each point As Object In pointsList
            InsertPointIntoPline(Square.Cell, point, 0.001)
            InsertPointIntoPline(Contour, point, 0.001)
        Next
        Dim tCpline As New Polyline
        Dim ListPlinesofCells As New List(Of Polyline)
        Dim tobjectscollection As New DBObjectCollection
        Dim Transitorysquareregion As New DBObjectCollection
        Dim differenceregion As New Region
        Try
            tobjectscollection.Add(Square.Cell)
            ' The remainder starts as the whole cell. If no region can be built from it, the
            ' method returns without adding any cells.
            differenceregion = Region.CreateFromCurves(tobjectscollection)(0)
        Catch ex As Exception
            Exit Sub
        End Try

        ' Points are taken in pairs (i, i+1) as the entry and exit of the contour. With an odd
        ' count such as 3, the pass at i=2 reads a missing item, so that pass is skipped by the
        ' Catch.
        If pointsList.Count > 1 Then
            For i As Integer = 0 To pointsList.Count - 1 Step 2
                Try
                    tobjectscollection = New DBObjectCollection
                    Transitorysquareregion = New DBObjectCollection
                    Dim mTempPointsRegion As New Region()

                    tCpline = New Polyline
                    SPoint = Contour.GetClosestPointTo(pointsList.Item(i), False)
                    EPoint = Contour.GetClosestPointTo(pointsList.Item(i + 1), False)
                    d_SLine = GetPointIndex(Contour, SPoint)
                    d_ELine = GetPointIndex(Contour, EPoint)

                    ' The indices are ordered so that the vertex walks below always run forward
                    ' from SIndex to EIndex.
                    If d_SLine < d_ELine Then
                        SIndex = d_SLine
                        EIndex = d_ELine
                    Else
                        SIndex = d_ELine
                        EIndex = d_SLine
                    End If

                    SLine = New Line
                    SLine.StartPoint = Contour.GetPoint3dAt(0)
                    SLine.EndPoint = SPoint

                    ELine = New Line
                    ELine.StartPoint = Contour.GetPoint3dAt(0)
                    ELine.EndPoint = EPoint

                    SELine = New Line
                    SELine.StartPoint = SPoint
                    SELine.EndPoint = EPoint

                    Dim tempindex As Integer = 0
                    ' This picks the contour stretch that lies inside the cell. If the contour
                    ' starts on the outline, SIndex..EIndex is taken only when vertex 1 is inside;
                    ' otherwise tCpline stays empty. If it starts inside, the stretch wraps past
                    ' vertex 0 (EIndex..end, then 0..SIndex). If it starts outside, SIndex..EIndex
                    ' is taken.
                    If IsPointOnPolyline(Square.Cell, Contour.GetPoint3dAt(0), 0.0001) Then
                        If IsPointInsideBoundary(Square.Cell, Contour.GetPoint3dAt(1), btr, trans) Then
                            For j As Integer = SIndex To EIndex
                                tCpline.AddVertexAt(tempindex, Contour.GetPoint2dAt(j), Contour.GetBulgeAt(j), 0, 0)
                                tempindex += 1
                            Next
                        End If
                    Else
                        If IsPointInsideBoundary(Square.Cell, Contour.GetPoint3dAt(0), btr, trans) Then
                            For j As Integer = EIndex To Contour.NumberOfVertices - 1
                                tCpline.AddVertexAt(tempindex, Contour.GetPoint2dAt(j), Contour.GetBulgeAt(j), 0, 0)
                                tempindex += 1
                            Next
                            For j As Integer = 0 To SIndex
                                tCpline.AddVertexAt(tempindex, Contour.GetPoint2dAt(j), Contour.GetBulgeAt(j), 0, 0)
                                tempindex += 1
                            Next
                        Else
                            For j As Integer = SIndex To EIndex
                                tCpline.AddVertexAt(tempindex, Contour.GetPoint2dAt(j), Contour.GetBulgeAt(j), 0, 0)
                                tempindex += 1
                            Next
                        End If
                    End If

                    ' The same crossing pair is now located on the cell outline to pick the arc
                    ' that closes the piece.
                    SPoint = Square.Cell.GetClosestPointTo(pointsList.Item(i), False)
                    EPoint = Square.Cell.GetClosestPointTo(pointsList.Item(i + 1), False)
                    d_SLine = GetPointIndex(Square.Cell, SPoint)
                    d_ELine = GetPointIndex(Square.Cell, EPoint)

                    If d_SLine < d_ELine Then
                        SIndex = d_SLine
                        EIndex = d_ELine
                    Else
                        SIndex = d_ELine
                        EIndex = d_SLine
                    End If

                    SLine = New Line
                    SLine.StartPoint = Square.Cell.GetPoint3dAt(0)
                    SLine.EndPoint = SPoint

                    ELine = New Line
                    ELine.StartPoint = Square.Cell.GetPoint3dAt(0)
                    ELine.EndPoint = EPoint

                    SELine = New Line
                    SELine.StartPoint = SPoint
                    SELine.EndPoint = EPoint

                    tempindex = 0

                    Dim CrossedSquarePline As New Polyline

                    ' The wrapped arc is chosen when the chord is at least as long as the distance
                    ' from vertex 0 to either end. For a 10×10 square with vertex 0 at (0,0) and
                    ' crossings at (0,5) and (10,5), the chord is 10 and the start distance is 5,
                    ' so the arc wraps from EIndex to the end and on from 0 to SIndex.
                    If SELine.Length >= SLine.Length Or SELine.Length >= ELine.Length Then
                        For j As Integer = EIndex To Square.Cell.NumberOfVertices - 1
                            CrossedSquarePline.AddVertexAt(tempindex, Square.Cell.GetPoint2dAt(j), Square.Cell.GetBulgeAt(j), 0, 0)
                            tempindex += 1
                        Next
                        For j As Integer = 0 To SIndex
                            CrossedSquarePline.AddVertexAt(tempindex, Square.Cell.GetPoint2dAt(j), Square.Cell.GetBulgeAt(j), 0, 0)
                            tempindex += 1
                        Next
                    Else
                        For j As Integer = SIndex To EIndex
                            CrossedSquarePline.AddVertexAt(tempindex, Square.Cell.GetPoint2dAt(j), Square.Cell.GetBulgeAt(j), 0, 0)
                            tempindex += 1
                        Next
                    End If
                    Try
                        ' The join needs the arc and the contour stretch to share endpoints; if it
                        ' fails, the pair is skipped and no cell is added.
                        tCpline.JoinEntity(CrossedSquarePline)
                    Catch ex As Exception
                        Continue For
                    End Try
                    ' Closing the joined outline lets it become a region that can be cut from the
                    ' remainder.
                    tCpline.Closed = True
                    Transitorysquareregion.Add(tCpline)
                    mTempPointsRegion = Region.CreateFromCurves(Transitorysquareregion)(0)

                    differenceregion.BooleanOperation(BooleanOperationType.BoolSubtract, mTempPointsRegion)
                Catch ex As Exception
                    Continue For
                End Try
                ' This is reached only when the whole pass succeeded; the new cell keeps the
                ' square's column index.
                Cells.Add(New CellClass(tCpline, Square.ColumnIndex))
            Next
        End If

        Dim q As New List(Of Polyline)
        Dim B As New DBObjectCollection
        ' When nothing of the cell is left, q stays empty and Square.Cell keeps its outline,
        ' including the inserted crossing vertices.
        If differenceregion.Area > 0 Then
            differenceregion.Explode(B)
            q = ConvertRegionToPolyline(B, btr, trans)
        End If
        For i As Integer = 0 To q.Count - 1
            ListPlinesofCells.Add(q(i))
        Next
        If ListPlinesofCells.Count > 0 Then
            ' The first remaining piece takes over the square's outline, and each further piece
            ' becomes a new cell in the same column.
            Square.Cell = ListPlinesofCells(0)
            If ListPlinesofCells.Count > 1 Then
                For i As Integer = 1 To ListPlinesofCells.Count - 1
                    Cells.Add(New CellClass(ListPlinesofCells(i), Square.ColumnIndex))
                Next
            End If
        End If
    End Sub
End Class
