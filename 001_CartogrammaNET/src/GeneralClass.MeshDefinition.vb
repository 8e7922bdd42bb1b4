' Builds the cartogram mesh for one CartogrammClass inside the caller's transaction and then draws
' it. It creates the boundary and initial cells and snapshots them as the originals. It collects
' cross points, turns the Hide and Outer boundaries of both surfaces into polylines, and builds
' temporary volume surfaces. It derives the final cells by the triangle or square method, assigns
' columns, places the table points and appends contours and cells with the cartogram ID. Point
' location and drawing run next, and only after them are the temporary surfaces and styles deleted
' and the boundary elevation restored.
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.IO
Imports Autodesk.AutoCAD
Imports System.Windows
Imports Autodesk.AutoCAD.Interop

Partial Friend Class GeneralClass
    

#Region "Mesh definition"

    ''' <summary>
    ''' Define cartogramm mesh and create cell parameters
    ''' </summary>
    ''' <param name="Cart">Cartogramm object</param>
    ''' <param name="_statusdialog">Status dialog object</param>
    ''' <param name="_civildoc">Civil document object</param>
    Friend Shared Sub MeshDefinition(ByRef DB As Database, ByVal Trans As Transaction, ByRef Cart As CartogrammClass,
                              ByRef _statusdialog As StatusDialog, ByVal _civildoc As CivilDocument)
        Dim ModelSpace As BlockTableRecord
        Dim BlockTable As BlockTable

        Dim cnt As Integer
        Dim Points() As Point2dCollection
        Dim ColumnCnt As Integer
        Dim Xcoord As Double
        Dim Count0 As Integer
        Dim Elev As Double

        'Add status dialog
        _statusdialog.Label_step1.Text = CurrentLanguage.PBText
        _statusdialog.Label_step2.Text = CurrentLanguage.PBText2
        _statusdialog.Label_step3.Text = CurrentLanguage.PBText3
        _statusdialog.Update()
        _statusdialog.SetMax1(163)

        ' The boundary is flattened to elevation 0 for the mesh work. Its real elevation is kept
        ' in the shared BoundaryElevation field and written back at the end only when
        ' WithOutBoundary is False.
        If Not Cart.Boundary Is Nothing Then
            BoundaryElevation = Cart.Boundary.Elevation
            Cart.Boundary.Elevation = 0
        End If

        'Get cad application
        Dim acadapp As Autodesk.AutoCAD.Interop.AcadApplication = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, Autodesk.AutoCAD.Interop.AcadApplication)
        Dim activeAcadDoc As Autodesk.AutoCAD.Interop.AcadDocument = acadapp.ActiveDocument
        ' The COM Civil document obtained here is what both final-cell builders receive as land1.
        Dim apl As Autodesk.AECC.Interop.UiLand.AeccApplication = acadapp.GetInterfaceObject(c_AeccVersion)
        Dim land1 As Autodesk.AECC.Interop.UiLand.AeccDocument = apl.ActiveDocument

        Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor

        'Get block tablt
        BlockTable = Trans.GetObject(DB.BlockTableId, OpenMode.ForWrite)
        'Get model space
        ModelSpace = Trans.GetObject(BlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


        ' setAngles is the angle of the current UCS X axis in the world XY plane plus the
        ' cartogram's own angle. For example, a UCS X axis at 90 degrees with Cart.Angle 0.1 gives
        ' about 1.6708 radians. Every rotation below uses this value, with its negative taking
        ' geometry into the grid-aligned frame.
        Dim m As Matrix3d = ed.CurrentUserCoordinateSystem
        Dim cs As CoordinateSystem3d = m.CoordinateSystem3d
        Dim setAngles As Double = cs.Xaxis.AngleOnPlane(
   New Plane(Point3d.Origin, Vector3d.ZAxis))
        setAngles = setAngles + Cart.Angle
        'Set angle

        '2. Create boundary
        GetBoundary(Cart, ModelSpace, Trans, Cart.ID)
        _statusdialog.SetStep1()
        Dim PLines As New List(Of Polyline)
        Dim PLines2 As New List(Of Polyline)
        Dim Xlines As New List(Of Xline)
        _statusdialog.SetStep1()
        'Create initial cells
        Dim ColumnList As New List(Of cartcolumnclass)
        CreateInitialCells(Cart, ColumnList, ModelSpace, Trans)
        'Save initial cells
        Cart.CopyCellsToOriginalCells()

        _statusdialog.SetStep1()

        _statusdialog.SetStep1()
        ' -1 marks a minimum that has not been set yet, so the first vertex seen initialises it.
        Dim xmin As Double = -1
        Dim ymin As Double = -1
        Count0 = 0
        'Rotate cells
        For Each cl As CellClass In Cart.Cells
            ' Each cell is rotated into the grid-aligned frame to read its minimum X and Y, then
            ' rotated straight back at the end of the loop so the drawing geometry is unchanged.
            cl.Cell.TransformBy(Matrix3d.Rotation(-setAngles, Vector3d.ZAxis, Cart.NewOriginPoint))
            Dim point As Point2d
            For i = 0 To cl.Cell.NumberOfVertices - 1
                If xmin = -1 Then
                    point = cl.Cell.GetPoint2dAt(i)
                    xmin = point.X
                End If
                If ymin = -1 Then
                    point = cl.Cell.GetPoint2dAt(i)
                    ymin = point.Y
                End If
                If xmin > cl.Cell.GetPoint2dAt(i).X Then
                    point = cl.Cell.GetPoint2dAt(i)
                    xmin = point.X
                End If
                If ymin > cl.Cell.GetPoint2dAt(i).Y Then
                    point = cl.Cell.GetPoint2dAt(i)
                    ymin = point.Y
                End If
            Next
            cl.Cell.TransformBy(Matrix3d.Rotation(setAngles, Vector3d.ZAxis, Cart.NewOriginPoint))
            _statusdialog.SetLoop1Value(Count0, Cart.Cells.Count, 10)
        Next

        ' The corner sits 30 units left of and 20 units below the lowest aligned vertex. For
        ' example, minima (100, 200) give (70, 180), which the DBPoint then rotates back into the
        ' drawing frame.
        xmin = xmin - 30
        ymin = ymin - 20
        Cart.CornerPoint = New Point3d(xmin, ymin, 0)
        Cart.CornerDBPoint = New DBPoint(Cart.CornerPoint)
        Cart.CornerDBPoint.TransformBy(Matrix3d.Rotation(setAngles, Vector3d.ZAxis, Cart.NewOriginPoint))
        Cart.CornerPoint = Cart.CornerDBPoint.Position

        'Calc cross with boundary added
        Dim CellsCount As Integer = Cart.CellsOriginal.Count - 1
        ' CrossPointsOriginal receives every distinct vertex of the original cells plus every
        ' point where a cell crosses the boundary. The IsPoint3dCollectionHasPoint check keeps
        ' shared corners of neighbouring cells from being added twice.
        For i As Integer = 0 To CellsCount
            Dim p As Polyline = Cart.CellsOriginal(i).Cell
            For i1 As Integer = 0 To p.NumberOfVertices - 1
                Dim p3d As Point3d = p.GetPoint3dAt(i1)
                If IsPoint3dCollectionHasPoint(Cart.CrossPointsOriginal, p3d) = False Then
                    Cart.CrossPointsOriginal.Add(p3d)
                End If
            Next
            Dim pts As Point3dCollection = GetIntersectionPointsPLinePLine(p, Cart.Boundary, Intersect.OnBothOperands)
            If pts.Count > 0 Then
                For Each p3d_ As Object In pts
                    If IsPoint3dCollectionHasPoint(Cart.CrossPointsOriginal, p3d_) = False Then
                        Cart.CrossPointsOriginal.Add(p3d_)
                    End If
                Next
            End If
        Next


        'Get cross cells and xlines
        Count0 = 0


        ' Each cell that xline i1 crosses vertically gets column index i1 + 1, and that xline is
        ' coloured with the same index. These indices are overwritten later by the centroid-based
        ' column assignment.
        For i1 As Integer = 0 To Xlines.Count - 1
            For Each cl As CellClass In Cart.Cells
                If IsVerticalIntersectSquare(Xlines(i1), cl.Cell, ModelSpace, Trans) Then
                    cl.ColumnIndex = i1 + 1

                End If
            Next
            Xlines(i1).ColorIndex = i1 + 1
            _statusdialog.SetLoop1Value(Count0, Xlines.Count, 10)
        Next


        Count0 = 0
        ' Hide boundaries go to PLines and Outer boundaries to PLines2, and both kinds are
        ' collected in Cart.BoundaryHide. Show and DataClip boundaries are ignored.
        For i As Integer = 0 To Cart.BaseSurface.BoundariesDefinition.Count - 1

            Select Case Cart.BaseSurface.BoundariesDefinition.Item(i).BoundaryType

                Case SurfaceBoundaryType.Hide
                    For Each b As SurfaceBoundary In Cart.BaseSurface.BoundariesDefinition.Item(i)

                        Dim pl As New Polyline
                        pl = PLineFromPoint3dCollection(b.Vertices)

                        AppendEntity(pl, ModelSpace, Trans, 7, 0)

                        PLines.Add(pl)

                        Cart.BoundaryHide.Add(pl)
                    Next
                Case SurfaceBoundaryType.Outer
                    For Each b As SurfaceBoundary In Cart.BaseSurface.BoundariesDefinition.Item(i)
                        Dim pl As New Polyline
                        pl = PLineFromPoint3dCollection(b.Vertices)
                        AppendEntity(pl, ModelSpace, Trans, 7, 0)

                        PLines2.Add(pl)

                        Cart.BoundaryHide.Add(pl)

                    Next


                Case SurfaceBoundaryType.Show

                Case SurfaceBoundaryType.DataClip

            End Select


            _statusdialog.SetLoop1Value(Count0, Cart.BaseSurface.BoundariesDefinition.Count, 10)
        Next
        ' With no boundary definitions the loop reports nothing, so the progress bar is advanced
        ' by the same 10 that the loop would otherwise contribute.
        If Cart.BaseSurface.BoundariesDefinition.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If

        'Begin_new_surface
        Count0 = 0
        ' The compare surface is handled exactly like the base surface, and its boundaries are
        ' added to the same lists.
        For i As Integer = 0 To Cart.CompareSurface.BoundariesDefinition.Count - 1

            Select Case Cart.CompareSurface.BoundariesDefinition.Item(i).BoundaryType

                Case SurfaceBoundaryType.Hide

                    For Each b As SurfaceBoundary In Cart.CompareSurface.BoundariesDefinition.Item(i)
                        Dim pl As New Polyline
                        pl = PLineFromPoint3dCollection(b.Vertices)
                        AppendEntity(pl, ModelSpace, Trans, 7, 0)

                        PLines.Add(pl)

                        Cart.BoundaryHide.Add(pl)
                    Next
                Case SurfaceBoundaryType.Outer
                    For Each b As SurfaceBoundary In Cart.CompareSurface.BoundariesDefinition.Item(i)
                        Dim pl As New Polyline
                        pl = PLineFromPoint3dCollection(b.Vertices)
                        AppendEntity(pl, ModelSpace, Trans, 7, 0)

                        PLines2.Add(pl)

                        Cart.BoundaryHide.Add(pl)
                    Next

                Case SurfaceBoundaryType.Show

                Case SurfaceBoundaryType.DataClip

            End Select


            _statusdialog.SetLoop1Value(Count0, Cart.CompareSurface.BoundariesDefinition.Count, 10)
        Next
        If Cart.CompareSurface.BoundariesDefinition.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If


        ' Two volume surfaces are built: the .NET one is used for the square method, point
        ' location and drawing, and the COM one for the triangle method and for extracting all
        ' borders.
        Dim TinVolumeSurf As TinVolumeSurface = CreateNETVolSurface(Cart)

        Dim TinSurf As AeccTinVolumeSurface = CreateCOMVolSurface(Cart)
        Cart.AllBorders = extractallborders(TinSurf, Trans, ModelSpace)

        ' Triangles builds the final cells from triangles, and every other method uses squares.
        If Cart.CalcMeth = CalculationMethodEnum.Triangles Then
            getfinalcells_triangles(land1, Trans, ModelSpace, Cart, TinSurf, TinVolumeSurf, _statusdialog)

        Else
            getfinalcells_squared(land1, DB, Trans, ModelSpace, Cart, TinVolumeSurf, _statusdialog)

        End If
        ' The final cells are rotated into the aligned frame around OriginPoint, not
        ' NewOriginPoint, so that extents and centroid X values can be compared directly against
        ' the column edges.
        For Each cl As CellClass In Cart.Cells
            cl.Cell.TransformBy(Matrix3d.Rotation(-setAngles, Vector3d.ZAxis, Cart.OriginPoint))
        Next


        ' ResExtents ends up as the extents of the cell with the smallest minimum X. If there are
        ' no cells it keeps its default value.
        Dim ResExtents As Extents3d
        If Cart.Cells.Count > 0 Then
            ResExtents = Cart.Cells.Item(0).Cell.GeometricExtents
        End If
        Dim ResExtents2 As Extents3d
        For i As Integer = 1 To Cart.Cells.Count - 1
            ResExtents2 = Cart.Cells.Item(i).Cell.GeometricExtents
            If ResExtents.MinPoint.X > ResExtents2.MinPoint.X Then
                ResExtents = ResExtents2
            End If
        Next


        _statusdialog.SetStep1()

        For Each xl As Xline In Xlines
            xl.TransformBy(Matrix3d.Rotation(-setAngles, Vector3d.ZAxis, Cart.OriginPoint))
        Next

        _statusdialog.SetStep1()
        _statusdialog.SetStep1()

        Dim Columns As New List(Of Integer)
        Dim Xc As Double
        Dim centriod As New Point3d
        For Each cl As CellClass In Cart.Cells
            ' A centroid of exactly (0, 0) is treated as a failed result and recomputed on a
            ' cleaned-up copy of the cell.
            centriod = GetCentriod3d(cl.Cell)
            If (centriod.X = 0) And (centriod.Y = 0) Then
                centriod = GetCentriod3d(cleanuppline(cl.Cell))
            End If
            Xc = centriod.X
            For Each cc As cartcolumnclass In ColumnList

                ' Column edges are inclusive, so a centroid lying exactly on a shared edge matches
                ' two columns. The later column wins ColumnIndex, while both indices go into
                ' Columns.
                If cc.StartEdge <= Xc And Xc <= cc.EndEdge Then
                    cl.ColumnIndex = cc.Index
                    Columns.Add(cc.Index)
                End If
            Next
        Next

        Columns.Sort()

        _statusdialog.SetStep1()


        ' The boundary is measured in the aligned frame, so BoundMinPoint and BoundMaxPoint are
        ' axis-aligned bounds in that frame.
        Cart.Boundary.TransformBy(Matrix3d.Rotation(-setAngles, Vector3d.ZAxis, Cart.OriginPoint))
        Cart.BoundMinPoint = Cart.Boundary.GeometricExtents.MinPoint
        Cart.BoundMaxPoint = Cart.Boundary.GeometricExtents.MaxPoint
        ' The table points are set from the right edge of the leftmost cell. For example,
        ' MaxPoint.X 150 with SquareSize 20 gives X = 150 - 20 - 30 = 100, with Y 50 below the
        ' boundary for TablePoint and 80 below it for PBTablePoint.
        Cart.TablePoint = New DBPoint(New Point3d(ResExtents.MaxPoint.X - 20 - (Cart.SquareSize * 1.5), Cart.BoundMinPoint.Y - 50, 0))
        Cart.PBTablePoint = New DBPoint(New Point3d(ResExtents.MaxPoint.X - 20 - (Cart.SquareSize * 1.5), Cart.BoundMinPoint.Y - 80, 0))


        'rotate back

        For Each cl As CellClass In Cart.Cells
            ' Cells, boundary, table points and xlines are all rotated back by the same angle
            ' about the same origin, so the positions computed above stay consistent in the
            ' drawing frame.
            cl.Cell.TransformBy(Matrix3d.Rotation(setAngles, Vector3d.ZAxis, Cart.OriginPoint))
        Next
        Cart.Boundary.TransformBy(Matrix3d.Rotation(setAngles, Vector3d.ZAxis, Cart.OriginPoint))
        Cart.TablePoint.TransformBy(Matrix3d.Rotation(setAngles, Vector3d.ZAxis, Cart.OriginPoint))
        Cart.PBTablePoint.TransformBy(Matrix3d.Rotation(setAngles, Vector3d.ZAxis, Cart.OriginPoint))
        _statusdialog.SetStep1()
        For Each xl As Xline In Xlines
            xl.TransformBy(Matrix3d.Rotation(setAngles, Vector3d.ZAxis, Cart.OriginPoint))
        Next

        _statusdialog.SetStep1()
        _statusdialog.SetStep1()

        Count0 = 0
        ' The DASHED linetype is applied to contours only if it already exists in the database,
        ' and the other contour properties are set either way.
        Dim IsDashedExist As Boolean = IsLineTypeExist(DB, "DASHED")

        For Each plc As Polyline In Cart.Contours
            plc.Layer = NameLayerContours
            plc.ColorIndex = 7
            plc.LineWeight = 30
            If IsDashedExist = True Then
                plc.Linetype = "DASHED"
            End If
            plc.LinetypeScale = Settings.ContourLinetypeScale

            AppendEntity(plc, ModelSpace, Trans, 7, 0)


            XDataClass.WriteCartIDToEntity(plc, Cart.ID, 0, Trans, ModelSpace)

            _statusdialog.SetLoop1Value(Count0, Cart.Contours.Count, 10)
        Next
        If Cart.Contours.Count = 0 Then
            _statusdialog.SetAddStep1(10)
        End If
        Count0 = 0

        ' Any cell vertex lying within 0.0001 of the boundary or of a hide or outer polyline is
        ' inserted into that polyline. This lets the boundaries share vertices with the cells they
        ' meet.
        For Each cl As CellClass In Cart.Cells
            'Append new points to boundary polyline
            For i As Integer = 0 To cl.Cell.NumberOfVertices - 1
                If IsPointOnPolyline(Cart.Boundary, cl.Cell.GetPoint3dAt(i), 0.0001) = True Then
                    InsertPointIntoPline(Cart.Boundary, cl.Cell.GetPoint3dAt(i), 0.001)
                End If
                For Each plh As Polyline In Cart.BoundaryHide
                    If IsPointOnPolyline(plh, cl.Cell.GetPoint3dAt(i), 0.0001) = True Then
                        InsertPointIntoPline(plh, cl.Cell.GetPoint3dAt(i), 0.001)
                    End If
                Next
            Next
            _statusdialog.SetLoop1Value(Count0, Cart.Cells.Count, 10)
        Next


        'Clean up pline
        Count0 = 0
        For Each cl As CellClass In Cart.Cells
            ' Errors while appending a cell or its loops are swallowed, so one bad cell does not
            ' stop the rest from being added to the mesh layer with the cartogram ID.
            Try
                cl.Cell.ColorIndex = 0
                cl.Cell.Layer = NameLayerMesh
                AppendEntity((cl.Cell), ModelSpace, Trans, 7, 0)
                XDataClass.WriteCartIDToEntity(cl.Cell, Cart.ID, 0, Trans, ModelSpace)
                For Each loop1 As Polyline In cl.Loops
                    AppendEntity(loop1, ModelSpace, Trans, 7, 0)
                    XDataClass.WriteCartIDToEntity(loop1, Cart.ID, 0, Trans, ModelSpace)
                Next
            Catch ex As Exception

            End Try

            _statusdialog.SetLoop1Value(Count0, Cart.Cells.Count, 10)
        Next

        _statusdialog.SetStep1()
        _statusdialog.Update()
        '2.Create cloud
        FindingPointLocations(Cart, TinVolumeSurf, ModelSpace, Trans, _statusdialog)

        Draw(Cart, Settings, TinVolumeSurf, BlockTable, ModelSpace, Trans, ed, _statusdialog)

        'cleanup 

        NewStyleName = TinSurf.StyleName
        TinSurf.Delete()
        TinVolumeSurf.Erase(True)
        DeleteSurfStyle(NewStyleName)
        ' Only the MinSquare method creates the extra square volume surface, so only that method
        ' deletes it and its style.
        If Cart.CalcMeth = CalculationMethodEnum.MinSquare Then
            Dim squarestylename As String = Cart.SquareVolumeSurface.StyleName
            Cart.SquareVolumeSurface.Delete()
            DeleteSurfStyle(squarestylename)
        End If

        If Cart.WithOutBoundary = False Then
            Cart.Boundary.Elevation = BoundaryElevation
            Cart.BoundaryOriginal.Elevation = BoundaryElevation
        End If
    End Sub
#End Region

End Class
