' Draws the finished cartogram into the drawing inside the caller's transaction: a signed volume
' label and hatch-loop record per grid cell, elevation labels per grid point, a volume summary
' table and, optionally, a table of border points. All of it is turned by one angle, built from
' the current UCS and the cartogram's own angle. Every entity added, plus the boundary and both
' surfaces, is tagged with Cart.ID through XDataClass. Cells, points and tables are handled in
' that order, and the table columns are filled only after each cell has added its value through
' Cart.AddIndexToTable. Progress is reported through the status dialog's third bar.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsSystem
Imports Autodesk.AutoCAD.Colors
Imports System.IO
Imports System.Math

Partial Class GeneralClass

    ''' <summary>
    ''' The caller owns trans and the target record btr; this method only adds entities and never
    ''' commits. A cancelled prompt near the end returns early, leaving earlier entities in the
    ''' transaction.
    ''' </summary>
    Friend Shared Sub Draw(ByVal Cart As CartogrammClass, ByVal Settings As SettingsClass, VolumeSurface As TinVolumeSurface, ByRef bt As BlockTable, ByRef btr As Object, ByRef trans As Transaction, ByVal ED As Editor, ByRef _statusdialog As StatusDialog)
        Dim SummVolFill As Double
        Dim SummVolCut As Double
        ' The label angle A is the direction of the UCS X axis measured in the world XY plane,
        ' plus Cart.Angle. It is used for every text, block and table rotation below.
        Dim M As Matrix3d = ED.CurrentUserCoordinateSystem
        Dim CS As CoordinateSystem3d = M.CoordinateSystem3d
        Dim d As Vector3d = CS.Xaxis
        Dim A As Double = d.AngleOnPlane(New Plane(Point3d.Origin, Vector3d.ZAxis))
        ' A can go past PI, and past 2*PI when Cart.Angle is added, so the table code below shifts
        ' it before rotating.
        A = A + Cart.Angle

        BlockCreating(Settings, A)

        ' Extra three steps: one after the tagging below, one after the summary table and one at
        ' the very end. For 40 cells and 50 points the maximum is 93.
        _statusdialog.SetMax3(Cart.Cells.Count + Cart.Points.Count + 3)
        _statusdialog.Update()

        Dim HatchFill As New Hatch

        ' The source objects get the same tag as the new entities, so everything making up this
        ' cartogram carries one ID.
        XDataClass.WriteCartIDToEntity(Cart.Boundary, Cart.ID, 0, trans, btr)

        XDataClass.WriteCartIDToEntity(Cart.BaseSurface, Cart.ID, 0, trans, btr)
        XDataClass.WriteCartIDToEntity(Cart.CompareSurface, Cart.ID, 0, trans, btr)

        For Each CartPoly As Polyline In Cart.BoundaryHide
            XDataClass.WriteCartIDToEntity(CartPoly, Cart.ID, 0, trans, btr)
        Next

        _statusdialog.SetStep3(-1)

        Dim textobject As DBText
        Dim VolumeValue As Double


        For Each Cell As CellClass In Cart.Cells
            VolumeValue = 0
            Dim Labelled As Boolean = False
            Dim HL As New hatchloopsclass

            ' A failed volume calculation is treated as zero rather than stopping the drawing. A
            ' method not listed here also leaves the volume at zero.
            Select Case Cart.CalcMeth
                Case CalculationMethodEnum.Triangles
                    Try
                        VolumeValue = GetBoundedVolumesResult(VolumeSurface, Cell.Cell, btr, trans, Cart, Settings)
                    Catch ex As Exception
                        VolumeValue = 0
                    End Try
                Case CalculationMethodEnum.MinSquare
                    Try
                        VolumeValue = GetMinSquareVolume(Cart, Cell.Cell, Settings)
                    Catch ex As Exception
                        VolumeValue = 0
                    End Try
            End Select

            ' With a positive threshold only volumes with a magnitude at or above it are labelled.
            ' For a threshold of 0.5, -0.7 and 0.5 are labelled, while 0.3 and 0 are not. A
            ' threshold of zero or less labels every cell.
            If Settings.MinVolumeValue > 0 Then
                If VolumeValue > 0 Then
                    If VolumeValue >= Settings.MinVolumeValue Then
                        Labelled = True
                    End If
                Else
                    If VolumeValue <= Settings.MinVolumeValue * (-1) Then
                        Labelled = True
                    End If
                End If
            Else
                Labelled = True
            End If


            ' An unlabelled cell still adds a zero to its table column and still gets a hatch-loop
            ' record, so every cell is hatched. Zero volume counts as fill.
            If Labelled = False Then
                Cart.AddIndexToTable(Cell.ColumnIndex, 0)
                HL.Outer = Cell.Cell.Id
                If VolumeValue >= 0 Then
                    HL.IsFill = True
                Else
                    HL.IsFill = False
                End If
                ' Here every hide polyline lying inside the cell becomes an inner loop. The
                ' labelled branch also requires the cell area to be at least the polyline's.
                For Each CartPoly As Polyline In Cart.BoundaryHide
                    If isPlineInsideBoundary3(Cell.Cell, CartPoly, btr, trans) = True Then
                        HL.Inner.Add(CartPoly.Id)
                    End If
                Next
                For Each PL As Polyline In Cell.Loops
                    ' Cell loops are forced closed before being used as inner hatch boundaries.
                    PL.Closed = True
                    HL.Inner.Add(PL.Id)
                Next
                Cart.HatchLoops.Add(HL)
            End If


            If Labelled = True Then
                ' The table receives the value rounded with the label format, so column sums match
                ' the printed labels. With format "0.00", 12.346 is stored as 12.35.
                Cart.AddIndexToTable(Cell.ColumnIndex, CDbl(Format(VolumeValue, Settings.VolumeText.TextPrecions)))
                Dim centroidpoint As New Point3d
                centroidpoint = GetCentriod3d(Cell.Cell)
                ' A centroid of exactly (0,0) is taken as a failed result and recomputed on a
                ' cleaned copy of the cell polyline. A true centroid at the origin is also
                ' recomputed.
                If centroidpoint.X = 0 And centroidpoint.Y = 0 Then
                    centroidpoint = GetCentriod3d(cleanuppline(Cell.Cell))
                End If
                textobject = New DBText

                ' Middle-centre justification places the label with its centre on the centroid, so
                ' the alignment point has to be set as well as the position.
                textobject.Justify = AttachmentPoint.MiddleCenter
                textobject.AlignmentPoint = centroidpoint
                textobject.Position = centroidpoint
                textobject.Height = Settings.VolumeText.TextHeight
                textobject.Oblique = 0.26
                textobject.WidthFactor = 0.8
                textobject.Rotation = A
                ' Fill labels carry an explicit plus sign and go on the fill layer; cut labels
                ' keep their own minus sign and go on the cut layer.
                If VolumeValue >= 0 Then
                    textobject.ColorIndex = 5
                    textobject.Layer = NameLayerHatchFill
                    textobject.TextString = "+" & Format(VolumeValue, Settings.VolumeText.TextPrecions)
                ElseIf VolumeValue < 0 Then
                    textobject.ColorIndex = 1
                    textobject.Layer = NameLayerHatchCut
                    textobject.TextString = Format(VolumeValue, Settings.VolumeText.TextPrecions)
                Else
                    textobject.ColorIndex = 5
                    textobject.Layer = NameLayerHatchFill
                    textobject.TextString = Format(VolumeValue, Settings.VolumeText.TextPrecions)
                End If
                ' If the named text style is not found, the text keeps the default style.
                Dim Volume_ID As ObjectId = GetTextStyleIDByName(trans, Settings.VolumeText.TextStyle)
                If Volume_ID <> Nothing Then textobject.TextStyleId = Volume_ID
                AppendEntity(textobject, btr, trans, 7, 0)
                XDataClass.WriteCartIDToEntity(textobject, Cart.ID, 0, trans, btr)
                ' The record keeps the label's id next to its outer and inner loop ids.
                HL.Inner_Text = textobject.Id
                HL.Outer = Cell.Cell.Id
                If VolumeValue >= 0 Then
                    HL.IsFill = True
                Else
                    HL.IsFill = False
                End If
                For Each CartPoly As Polyline In Cart.BoundaryHide
                    If isPlineInsideBoundary3(Cell.Cell, CartPoly, btr, trans) = True And Cell.Cell.Area >= CartPoly.Area Then
                        HL.Inner.Add(CartPoly.Id)
                    End If
                Next
                For Each PL As Polyline In Cell.Loops
                    PL.Closed = True
                    HL.Inner.Add(PL.Id)
                Next
                Cart.HatchLoops.Add(HL)
            End If

            _statusdialog.SetStep3(-1)
        Next

        ' The database of the active document, needed by AdjustAlignment for attribute placement.
        Dim db = Core.Application.DocumentManager.MdiActiveDocument.Database
        For Each point As Point3d In Cart.Points
            Try
                ' FG comes from the compare surface and EG from the base surface. A point off
                ' either surface throws, and the outer Catch skips that point but still advances
                ' progress.
                Dim FGElevationText As String = Format(Cart.CompareSurface.FindElevationAtXY(point.X, point.Y), Settings.FGPointText.TextPrecions)
                Dim EGElevationText As String = Format(Cart.BaseSurface.FindElevationAtXY(point.X, point.Y), Settings.EGPointText.TextPrecions)
                Dim DeltaElevationText As String
                ' In the least-squares method the difference is read from
                ' Cart.SquareVolumeSurface. Otherwise it is FG minus EG taken from the rounded
                ' strings, so it agrees with the printed values. FG 10.006 and EG 9.994 with
                ' "0.00" give "10.01", "9.99" and "0.02", not the raw 0.012.
                If Cart.CalcMeth = CalculationMethodEnum.MinSquare Then
                    DeltaElevationText = Format(Cart.SquareVolumeSurface.FindElevationAtXY(point.X, point.Y), Settings.DeltaPointText.TextPrecions)
                Else
                    DeltaElevationText = Format(CDbl(FGElevationText) - CDbl(EGElevationText), Settings.DeltaPointText.TextPrecions)
                End If

                ' With grouping on, each point becomes one reference to NameElevationsBlock
                ' carrying three attributes. Otherwise it gets a circle and three separate texts.
                If Settings.ElevationsGrouping = True Then
                    ' The block definition is read only to walk its attribute definitions.
                    Dim BTR_Blck As BlockTableRecord = bt(NameElevationsBlock).GetObject(OpenMode.ForRead)

                    Dim b As New BlockReference(point, bt(NameElevationsBlock))

                    ' The reference is appended and rotated before the attributes are built.
                    ' SetAttributeFromBlock then uses b.BlockTransform, which already includes the
                    ' rotation A.
                    AppendEntity(b, btr, trans, 7, 0)
                    XDataClass.WriteCartIDToEntity(b, Cart.ID, 0, trans, btr)
                    b.Layer = NameLayerPoints
                    b.Rotation = A

                    For Each ID As ObjectId In BTR_Blck
                        ' Only attribute definitions are used, matched by the full type name in
                        ' lower case. Other entities in the block are skipped.
                        If CType(trans.GetObject(ID, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Entity).GetType.ToString.ToLower = "autodesk.autocad.databaseservices.attributedefinition" Then
                            Dim p As AttributeDefinition = trans.GetObject(ID, OpenMode.ForRead)
                            Dim attrib As New AttributeReference

                            ' Constant attributes are skipped. Tags other than EG, FG and DELTA
                            ' get no reference.
                            If Not p Is Nothing And p.Constant = False Then
                                attrib = New AttributeReference

                                attrib.SetAttributeFromBlock(p, b.BlockTransform)

                                Select Case p.Tag
                                    Case "EG"
                                        attrib.TextString = EGElevationText
                                        attrib.Height = Settings.EGPointText.TextHeight
                                        ' AdjustAlignment recomputes the attribute's alignment
                                        ' after its text and height change.
                                        attrib.AdjustAlignment(db)
                                        b.AttributeCollection.AppendAttribute(attrib)
                                        trans.AddNewlyCreatedDBObject(attrib, True)
                                    Case "FG"
                                        attrib.TextString = FGElevationText
                                        attrib.Height = Settings.FGPointText.TextHeight
                                        attrib.AdjustAlignment(db)
                                        b.AttributeCollection.AppendAttribute(attrib)
                                        trans.AddNewlyCreatedDBObject(attrib, True)
                                    Case "DELTA"
                                        ' A plus sign is added only for a positive difference;
                                        ' zero and negative values print as formatted.
                                        If CDbl(DeltaElevationText) > 0 Then
                                            attrib.TextString = "+" & DeltaElevationText
                                        Else
                                            attrib.TextString = DeltaElevationText
                                        End If
                                        attrib.Height = Settings.DeltaPointText.TextHeight
                                        attrib.AdjustAlignment(db)
                                        b.AttributeCollection.AppendAttribute(attrib)
                                        trans.AddNewlyCreatedDBObject(attrib, True)
                                End Select
                            End If
                        End If
                    Next
                Else
                    Try
                        Dim EGPoint As Double = Cart.BaseSurface.FindElevationAtXY(point.X, point.Y)
                        Dim FGPoint As Double = Cart.CompareSurface.FindElevationAtXY(point.X, point.Y)

                        ' A small marker circle at the grid point itself.
                        Dim CirclePoint As New Circle
                        CirclePoint.Center = point
                        CirclePoint.Radius = 0.2
                        AppendEntity(CirclePoint, btr, trans, 7, 0)
                        XDataClass.WriteCartIDToEntity(CirclePoint, Cart.ID, 0, trans, btr)

                        textobject = New DBText
                        ' Each of the three texts sits at a fixed distance and direction from the
                        ' point, measured from A. The group therefore turns with the labels and
                        ' keeps its layout.
                        textobject.Position = New Point3d(point.X + 1.054 * Cos(A + 0.3215), point.Y + 1.054 * Sin(A + 0.3215), 0)
                        textobject.Height = Settings.FGPointText.TextHeight
                        textobject.Oblique = 0.26
                        textobject.WidthFactor = 0.8
                        textobject.Rotation = A
                        Dim FG_ID As ObjectId = GetTextStyleIDByName(trans, Settings.FGPointText.TextStyle)
                        If FG_ID <> Nothing Then textobject.TextStyleId = FG_ID
                        textobject.Layer = NameLayerFGPoints
                        textobject.TextString = FGElevationText
                        AppendEntity(textobject, btr, trans, 7, 0)
                        XDataClass.WriteCartIDToEntity(textobject, Cart.ID, 0, trans, btr)

                        textobject = New DBText
                        textobject.Position = New Point3d(point.X + 1.68 * Cos(A - 0.9332), point.Y + 1.68 * Sin(A - 0.9332), 0)
                        textobject.Height = Settings.EGPointText.TextHeight
                        textobject.Oblique = 0.26
                        textobject.WidthFactor = 0.8
                        textobject.Rotation = A
                        Dim EG_ID As ObjectId = GetTextStyleIDByName(trans, Settings.EGPointText.TextStyle)
                        If EG_ID <> Nothing Then textobject.TextStyleId = EG_ID
                        textobject.Layer = NameLayerEGPoints
                        textobject.TextString = EGElevationText
                        AppendEntity(textobject, btr, trans, 7, 0)
                        XDataClass.WriteCartIDToEntity(textobject, Cart.ID, 0, trans, btr)

                        textobject = New DBText
                        textobject.Position = New Point3d(point.X + 1.054 * Cos(A + 2.8201), point.Y + 1.054 * Sin(A + 2.8201), 0)
                        textobject.Height = Settings.DeltaPointText.TextHeight
                        textobject.Oblique = 0.26
                        textobject.WidthFactor = 0.8
                        textobject.Rotation = A
                        Dim Delta_ID As ObjectId = GetTextStyleIDByName(trans, Settings.DeltaPointText.TextStyle)
                        If Delta_ID <> Nothing Then textobject.TextStyleId = Delta_ID
                        textobject.Layer = NameLayerDeltaPoints
                        ' The plus sign depends on the rounded FG minus EG, computed from the two
                        ' strings above.
                        If CDbl(FGElevationText) - CDbl(EGElevationText) > 0 Then
                            textobject.TextString = "+" & DeltaElevationText
                        Else
                            textobject.TextString = DeltaElevationText
                        End If
                        ' The alignment point is set equal to the position after Justify changes,
                        ' so the text stays anchored at the offset point.
                        textobject.Justify = 12
                        textobject.AlignmentPoint = textobject.Position

                        EGElevationText = Cart.CompareSurface.FindElevationAtXY(point.X, point.Y)

                        AppendEntity(textobject, btr, trans, 7, 0)
                        XDataClass.WriteCartIDToEntity(textobject, Cart.ID, 0, trans, btr)

                    Catch ex As Exception
                    End Try
                End If
            Catch ex As Exception
            End Try
            _statusdialog.SetStep3(-1)
        Next

        ' Table entries are sorted here because the columns below are filled in list order.
        Cart.SortTable()

        ' A single style id for all table cells; when it is Nothing, cells keep the table's
        ' default style.
        Dim textstyleid As ObjectId = GetTableTextStyles(trans)


        Dim PTable As New Table
        ' The table has two rows, fill and cut, and Count+4 columns. Columns 0 and 1 are headers,
        ' then one column per table entry, then a total label and a total value. For Count = 3 the
        ' data go to columns 2 to 4, the label to 5 and the totals to 6.
        PTable.SetSize(2, Cart.Table.Count + 4)

        ' Data columns take the grid square size so they line up with the cells; the four header
        ' and total columns are then resized.
        For Each column As Column In PTable.Columns
            column.Width = Cart.SquareSize
        Next

        PTable.Columns(0).Width = 10
        PTable.Columns(1).Width = 20

        PTable.Columns(Cart.Table.Count + 2).Width = 10
        PTable.Columns(Cart.Table.Count + 3).Width = 20

        For Each Row As Row In PTable.Rows
            Row.Height = 7
            Row.TextHeight = 2
            Row.Alignment = CellAlignment.MiddleCenter
        Next

        Dim newRange As CellRange

        ' Both rows are merged in column 0 and in the total label column, so each holds one label
        ' spanning fill and cut.
        newRange = CellRange.Create(PTable, 0, 0, 1, 0)
        PTable.MergeCells(newRange)

        newRange = CellRange.Create(PTable, 0, Cart.Table.Count + 2, 1, Cart.Table.Count + 2)
        PTable.MergeCells(newRange)

        PTable.Cells(0, 0).TextString = CurrentLanguage.Table.Summ
        ' The merged label text is turned by PI/2 so it runs vertically.
        PTable.Cells(0, 0).Contents(0).Rotation = PI / 2
        If textstyleid <> Nothing Then PTable.Cells(0, 0).TextStyleId = textstyleid
        PTable.Cells(0, Cart.Table.Count + 2).TextString = CurrentLanguage.Table.Summ
        PTable.Cells(0, Cart.Table.Count + 2).Contents(0).Rotation = PI / 2
        If textstyleid <> Nothing Then PTable.Cells(0, Cart.Table.Count + 2).TextStyleId = textstyleid

        PTable.Cells(0, 1).TextString = CurrentLanguage.Table.Fill
        PTable.Cells(1, 1).TextString = CurrentLanguage.Table.Cut

        If textstyleid <> Nothing Then PTable.Cells(0, 1).TextStyleId = textstyleid
        If textstyleid <> Nothing Then PTable.Cells(1, 1).TextStyleId = textstyleid

        Dim ColumnIndex As Integer
        ' Past PI, entries are written from right to left. For Count = 3 the first entry goes to
        ' column 4 and the last to column 2. Both sums add every entry whichever direction is
        ' used.
        If A > PI Then
            ColumnIndex = Cart.Table.Count - 1
            For Each row As VolumeTableClass In Cart.Table
                PTable.Cells(0, ColumnIndex + 2).TextString = Format(row.FillVol, Settings.VolumeText.TextPrecions)
                PTable.Cells(1, ColumnIndex + 2).TextString = Format(row.CutVol, Settings.VolumeText.TextPrecions)
                If textstyleid <> Nothing Then PTable.Cells(0, ColumnIndex + 2).TextStyleId = textstyleid
                If textstyleid <> Nothing Then PTable.Cells(1, ColumnIndex + 2).TextStyleId = textstyleid
                ColumnIndex = ColumnIndex - 1
                SummVolFill = SummVolFill + row.FillVol
                SummVolCut = SummVolCut + row.CutVol
            Next
        Else
            ColumnIndex = 0
            For Each row As VolumeTableClass In Cart.Table
                PTable.Cells(0, ColumnIndex + 2).TextString = Format(row.FillVol, Settings.VolumeText.TextPrecions)
                PTable.Cells(1, ColumnIndex + 2).TextString = Format(row.CutVol, Settings.VolumeText.TextPrecions)
                If textstyleid <> Nothing Then PTable.Cells(0, ColumnIndex + 2).TextStyleId = textstyleid
                If textstyleid <> Nothing Then PTable.Cells(1, ColumnIndex + 2).TextStyleId = textstyleid
                ColumnIndex = ColumnIndex + 1
                SummVolFill = SummVolFill + row.FillVol
                SummVolCut = SummVolCut + row.CutVol
            Next
        End If


        ' Totals are sums of the values already rounded when added to the table, formatted once
        ' more here.
        PTable.Cells(0, Cart.Table.Count + 3).TextString = Format(SummVolFill, Settings.VolumeText.TextPrecions)
        PTable.Cells(1, Cart.Table.Count + 3).TextString = Format(SummVolCut, Settings.VolumeText.TextPrecions)
        If textstyleid <> Nothing Then PTable.Cells(0, Cart.Table.Count + 3).TextStyleId = textstyleid
        If textstyleid <> Nothing Then PTable.Cells(1, Cart.Table.Count + 3).TextStyleId = textstyleid

        ' The table is placed at Cart.TablePoint, then turned about that same point.
        PTable.Position = Cart.TablePoint.Position
        Dim NewA As Double = A
        ' Angles outside -PI to PI are shifted by one turn. For A = 4.0 the table turns by about
        ' -2.283, which gives the same orientation.
        If A >= PI Or A <= -PI Then NewA = A - 2 * PI
        PTable.TransformBy(Matrix3d.Rotation(NewA, Vector3d.ZAxis, PTable.Position))


        PTable.Layer = NameLayerTable
        AppendEntity(PTable, btr, trans, 7, 0)
        XDataClass.WriteCartIDToEntity(PTable, Cart.ID, 0, trans, btr)

        _statusdialog.SetStep3(-1)

        ' The border points table has a header row plus one row per border point, with number, EG,
        ' FG and difference columns.
        If Cart.BorderPointsTable = True Then
            Dim PBTable As New Table
            PBTable.SetSize(Cart.BorderPoints.Count + 1, 4)

            For Each column As Column In PBTable.Columns
                column.Width = 20
                column.TextHeight = 2
                column.Alignment = CellAlignment.MiddleCenter
            Next

            For Each Row As Row In PBTable.Rows
                Row.Height = 7
            Next


            PBTable.Cells(0, 0).TextString = CurrentLanguage.Table.PointNumber
            PBTable.Cells(0, 1).TextString = CurrentLanguage.Table.EGPoint
            PBTable.Cells(0, 2).TextString = CurrentLanguage.Table.FGPoint
            PBTable.Cells(0, 3).TextString = CurrentLanguage.Table.DeltaPoint


            ' Points are numbered from 1, and the same number is written beside the point in the
            ' drawing and in the table's first column.
            For i As Integer = 0 To Cart.BorderPoints.Count - 1
                Dim CirclePoint As New Circle
                CirclePoint.Center = Cart.BorderPoints(i)
                CirclePoint.Radius = 0.2
                AppendEntity(CirclePoint, btr, trans, 7, 0)
                XDataClass.WriteCartIDToEntity(CirclePoint, Cart.ID, 0, trans, btr)

                textobject = New DBText
                textobject.Position = Cart.BorderPoints(i)
                textobject.Height = Settings.EGPointText.TextHeight
                textobject.Oblique = 0.26
                textobject.WidthFactor = 0.8
                textobject.Rotation = A
                Dim EG_ID As ObjectId = GetTextStyleIDByName(trans, Settings.EGPointText.TextStyle)
                If EG_ID <> Nothing Then textobject.TextStyleId = EG_ID
                textobject.Layer = NameLayerPointsTable
                textobject.TextString = i + 1
                AppendEntity(textobject, btr, trans, 7, 0)
                XDataClass.WriteCartIDToEntity(textobject, Cart.ID, 0, trans, btr)
                PBTable.Cells(i + 1, 0).TextString = i + 1

                Dim EgValue As Double
                Dim FgValue As Double
                Dim DeltaValue As Double
                ' Each value has its own Try, so a point off one surface leaves only that cell
                ' empty. EgValue and FgValue take the rounded string back as a Double before being
                ' formatted into the cell.
                Try
                    EgValue = Format(Cart.BaseSurface.FindElevationAtXY(Cart.BorderPoints(i).X, Cart.BorderPoints(i).Y), Settings.EGPointText.TextPrecions)
                    PBTable.Cells(i + 1, 1).TextString = Format(EgValue, Settings.EGPointText.TextPrecions)
                Catch ex As Exception
                End Try
                Try
                    FgValue = Format(Cart.CompareSurface.FindElevationAtXY(Cart.BorderPoints(i).X, Cart.BorderPoints(i).Y), Settings.FGPointText.TextPrecions)
                    PBTable.Cells(i + 1, 2).TextString = Format(FgValue, Settings.FGPointText.TextPrecions)
                Catch ex As Exception
                End Try
                Try
                    ' As for the point labels, the difference is FG minus EG built from the
                    ' rounded values.
                    DeltaValue = (CDbl(Format(Cart.CompareSurface.FindElevationAtXY(Cart.BorderPoints(i).X, Cart.BorderPoints(i).Y), Settings.FGPointText.TextPrecions)) - CDbl(Format(Cart.BaseSurface.FindElevationAtXY(Cart.BorderPoints(i).X, Cart.BorderPoints(i).Y), Settings.EGPointText.TextPrecions)))
                    PBTable.Cells(i + 1, 3).TextString = Format(DeltaValue, Settings.DeltaPointText.TextPrecions)
                Catch ex As Exception
                End Try

            Next

            Dim PBTablePoint As New DBPoint
            Dim PBInsertPoint As New Point3d
            PBInsertPoint = New Point3d(Cart.CornerPoint.X, Cart.CornerPoint.Y - 30, 0)

            Dim PBTablePointFirst As New DBPoint(PBInsertPoint)
            PBTablePointFirst.TransformBy(Matrix3d.Rotation(A, Vector3d.ZAxis, PBInsertPoint))

            ' With interactive insertion the user picks the position; cancelling returns from the
            ' whole method before this table is added and before the final progress step.
            If Settings.PTableInsertion = True Then
                Dim PPointPromptPoint As New PromptPointOptions(CurrentLanguage.Messages.CommandLine.PickPTableInsertionPoint)
                Dim PPointPromptPointRes As PromptPointResult
                PPointPromptPointRes = ED.GetPoint(PPointPromptPoint)
                If PPointPromptPointRes.Status = PromptStatus.OK Then
                    PBTable.Position = PPointPromptPointRes.Value
                Else
                    Exit Sub
                End If

            Else
                ' Without prompting, the stored Cart.PBTablePoint is used.
                PBTable.Position = Cart.PBTablePoint.Position
            End If


            ' Here the prompt offers A as its default, and the answer is used directly as the
            ' rotation about the table position.
            If Settings.PTableInsertion = True Then
                Dim PAngleOp As New PromptAngleOptions(CurrentLanguage.Messages.CommandLine.SelectPTableAngle)
                PAngleOp.DefaultValue = A
                Dim PAngleRes As PromptDoubleResult = ED.GetAngle(PAngleOp)
                If PAngleRes.Status = PromptStatus.OK Then
                    PBTable.TransformBy(Matrix3d.Rotation(PAngleRes.Value, Vector3d.ZAxis, PBTable.Position))
                Else
                    Exit Sub
                End If
            Else
                ' Only angles above PI are shifted here, so an angle of exactly PI is used as it
                ' is.
                Dim PTableAngle As Double = A
                If A > PI Then
                    PTableAngle = A - 2 * PI
                End If
                PBTable.TransformBy(Matrix3d.Rotation(PTableAngle, Vector3d.ZAxis, PBTable.Position))
            End If

            PBTable.Layer = NameLayerPointsTable
            AppendEntity(PBTable, btr, trans, 7, 0)
            XDataClass.WriteCartIDToEntity(PBTable, Cart.ID, 0, trans, btr)
        End If

        ' Final progress step, reached only when no prompt was cancelled.
        _statusdialog.SetStep3(-1)
    End Sub
End Class
