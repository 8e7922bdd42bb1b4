' Stores the settings and working geometry of one cartogram: a grid of square cells laid over a
' boundary polyline to compare two Civil 3D surfaces. GetStringDataForNOD writes the settings as
' one pipe-separated string. GetDataFromNOD reads that string back inside an open transaction,
' finds the surfaces by name and the boundary by ID, and sets IsNew to False; the constructor sets
' IsNew to True. Cells holds the cell polylines with their column indexes, and CleanUpCells
' removes duplicates from it. AddIndexToTable adds fill and cut volumes into Table, one row per
' column index, and SortTable is then called to drop negative indexes and order the rows.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Land
Imports Autodesk.Civil.DataShortcuts
Imports Autodesk.Civil.Settings
Imports Autodesk.AutoCAD.EditorInput
Imports LandApp = Autodesk.Civil.ApplicationServices
Imports System.Windows.Forms
Imports Acad = Autodesk.AutoCAD.Interop
Imports AeccLand = Autodesk.AECC.Interop.Land
Imports AecRoads = Autodesk.AutoCAD.Interop.Common


''' <summary>
''' Works together with CellClass for cells, xpointsclass for bounds, VolumeTableClass for volume
''' rows and HatchClass for hatch settings.
''' </summary>
Friend Class CartogrammClass

#Region "    Module classes"
    Private p_isnew As Boolean
    Private p_id As String
    Private p_boundary As Polyline
    Private p_boundaryoriginal As Polyline
    Private p_originpoint As Point3d
    Private p_neworiginpoint As Point3d
    Private p_angle As Double
    Private p_squaresize As Double
    Private p_basesurface As Autodesk.Civil.DatabaseServices.Surface
    Private p_comparesurface As Autodesk.Civil.DatabaseServices.Surface
    ''' <summary>
    ''' Both the Boundary setter and the XBorder getter write to this, so BoundaryXPoints holds
    ''' whichever of them ran last.
    ''' </summary>
    Private p_boundaryxpoints As New xpointsclass()
    ''' <summary>
    ''' Holds the last rectangle built by XBorder; nothing else in this class writes to it.
    ''' </summary>
    Private p_xborder As Polyline
    Private p_cells As New List(Of CellClass)
    ''' <summary>
    ''' Filled only by CopyCellsToOriginalCells, which appends to it and never clears it.
    ''' </summary>
    Private p_cellsoriginal As New List(Of CellClass)
    Private p_crosspointsoriginal As New List(Of Point3d)
    Private p_calcmeth As CalculationMethodEnum
    Private p_points As New List(Of Point3d)
    Private p_borderpoints As New List(Of Point3d)
    ''' <summary>
    ''' One VolumeTableClass row per column index, built up by AddIndexToTable and filtered by
    ''' SortTable.
    ''' </summary>
    Private p_table As New List(Of VolumeTableClass)
    Private p_withoutboundary As Boolean
    Private p_cornerpoint As Point3d
    Private p_cornerdbpoint As DBPoint
    Private p_hatchfill As New HatchClass()
    Private p_hatchcut As New HatchClass()
    Private p_borderpointstable As Boolean
    Private p_boundaryhide As New List(Of Polyline)
    Private p_boundaryshow As New List(Of Polyline)
    Private p_contours As New List(Of Polyline)
    Private p_splitters As New SplittersClass()
    Private p_boundaryid As ObjectId
    Private p_hatchloops As New List(Of hatchloopsclass)
    Private p_boundminpoint As Point3d
    Private p_boundmaxpoint As Point3d
    Private p_tablepoint As DBPoint
    Private p_pbtablepoint As DBPoint
    ''' <summary>
    ''' The backing field for AutoUpdate.
    ''' </summary>
    Private p_autouodate As Boolean
    Private p_squarevolsurf As AeccLand.AeccTinSurface
    Private p_alldorders As New List(Of Polyline)
    Private p_allouterdorders As New List(Of Polyline)
    Private p_snakepline As Polyline
#End Region

#Region "   Other Functions"
    ''' <summary>
    ''' Sets Proceed back to False on every cell in Cells, so a new pass can mark the cells again.
    ''' </summary>
    Friend Sub ResetCellsProceed()
        For Each cellinfo As CellClass In Cells
            cellinfo.Proceed = False
        Next
    End Sub
#End Region

#Region "   Properties"
    ''' <summary>
    ''' Новый ли объект
    ''' </summary>
    Friend Property IsNew As Boolean
        Get
            Return p_isnew
        End Get
        Set(ByVal value As Boolean)
            p_isnew = value
        End Set
    End Property

    ''' <summary>
    ''' Id объекта
    ''' </summary>
    Friend Property ID As String
        Get
            Return p_id
        End Get
        Set(ByVal value As String)
            p_id = value
        End Set
    End Property

    ''' <summary>
    ''' Граница объекта
    ''' </summary>
    Friend Property Boundary As Polyline
        Get
            Return p_boundary
        End Get

        Set(ByVal value As Polyline)
            p_boundary = value
            ' The bounds are updated only for a boundary already in a database; a polyline built
            ' in memory leaves BoundaryXPoints as it was.
            If p_boundary.IsNewObject = False Then
                Dim yt As Double = p_boundary.GetPoint2dAt(0).Y
                Dim yb As Double = p_boundary.GetPoint2dAt(0).Y
                Dim xl As Double = p_boundary.GetPoint2dAt(0).X
                Dim xr As Double = p_boundary.GetPoint2dAt(0).X
                For n As Integer = 0 To p_boundary.NumberOfVertices - 1
                    If yt < p_boundary.GetPoint2dAt(n).Y Then p_boundaryxpoints.Top = p_boundary.GetPoint2dAt(n).Y
                    If yb > p_boundary.GetPoint2dAt(n).Y Then p_boundaryxpoints.Bottom = p_boundary.GetPoint2dAt(n).Y
                    If xl > p_boundary.GetPoint2dAt(n).X Then p_boundaryxpoints.Left = p_boundary.GetPoint2dAt(n).X
                    If xr < p_boundary.GetPoint2dAt(n).X Then p_boundaryxpoints.Right = p_boundary.GetPoint2dAt(n).X
                Next
            End If

        End Set
    End Property

    ''' <summary>
    ''' Группа свойств
    ''' </summary>
    Friend Property BoundaryOriginal As Polyline
        Get
            Return p_boundaryoriginal
        End Get
        Set(ByVal value As Polyline)
            p_boundaryoriginal = value
        End Set
    End Property

    ''' <summary>
    ''' Группа свойств
    ''' </summary>
    Friend Property OriginPoint As Point3d
        Get
            Return p_originpoint
        End Get
        Set(ByVal value As Point3d)
            p_originpoint = value
        End Set
    End Property

    ''' <summary>
    ''' Группа свойств
    ''' </summary>
    Friend Property NewOriginPoint As Point3d
        Get
            Return p_neworiginpoint
        End Get
        Set(ByVal value As Point3d)
            p_neworiginpoint = value
        End Set
    End Property

    ''' <summary>
    ''' Группа свойств
    ''' </summary>
    Friend Property Angle As Double
        Get
            Return p_angle
        End Get
        Set(ByVal value As Double)
            p_angle = value
        End Set
    End Property

    ''' <summary>
    ''' Группа свойств
    ''' </summary>
    Friend Property SquareSize As Double
        Get
            Return p_squaresize
        End Get
        Set(ByVal value As Double)
            p_squaresize = value
        End Set
    End Property

    ''' <summary>
    ''' Группа свойств
    ''' </summary>
    Friend Property BaseSurface As Autodesk.Civil.DatabaseServices.Surface
        Get
            Return p_basesurface
        End Get
        Set(ByVal value As Autodesk.Civil.DatabaseServices.Surface)
            p_basesurface = value
        End Set
    End Property

    ''' <summary>
    ''' Группа свойств
    ''' </summary>
    Friend Property CompareSurface As Autodesk.Civil.DatabaseServices.Surface
        Get
            Return p_comparesurface
        End Get
        Set(ByVal value As Autodesk.Civil.DatabaseServices.Surface)
            p_comparesurface = value
        End Set
    End Property

    ''' <summary>
    ''' Координаты огибающего квадрата по заданной границе
    ''' </summary>
    Friend ReadOnly Property BoundaryXPoints As xpointsclass
        Get
            Return p_boundaryxpoints
        End Get
    End Property

    ''' <summary>
    ''' Огибающий квадрат
    ''' </summary>
    Friend ReadOnly Property XBorder As Polyline
        Get
            ' Works out the bounds again from the boundary vertices on every read, so the boundary
            ' must have at least one vertex or GetPoint2dAt(0) throws. After the loop Top holds
            ' the smallest Y and Bottom the largest Y.
            Dim newrectangle As New Polyline
            p_boundaryxpoints.Top = p_boundary.GetPoint2dAt(0).Y
            p_boundaryxpoints.Bottom = p_boundary.GetPoint2dAt(0).Y
            p_boundaryxpoints.Left = p_boundary.GetPoint2dAt(0).X
            p_boundaryxpoints.Right = p_boundary.GetPoint2dAt(0).X
            For n As Integer = 1 To p_boundary.NumberOfVertices - 1
                If p_boundaryxpoints.Top > p_boundary.GetPoint2dAt(n).Y Then p_boundaryxpoints.Top = p_boundary.GetPoint2dAt(n).Y
                If p_boundaryxpoints.Bottom < p_boundary.GetPoint2dAt(n).Y Then p_boundaryxpoints.Bottom = p_boundary.GetPoint2dAt(n).Y
                If p_boundaryxpoints.Left > p_boundary.GetPoint2dAt(n).X Then p_boundaryxpoints.Left = p_boundary.GetPoint2dAt(n).X
                If p_boundaryxpoints.Right < p_boundary.GetPoint2dAt(n).X Then p_boundaryxpoints.Right = p_boundary.GetPoint2dAt(n).X
            Next
            ' Example: vertices (0,0), (10,0), (10,5) give Top=0, Bottom=5, Left=0, Right=10, so
            ' the rectangle runs (10,0), (10,5), (0,5), (0,0) and is then closed.
            newrectangle.AddVertexAt(0, New Point2d(p_boundaryxpoints.Right, p_boundaryxpoints.Top), 0, 0, 0)
            newrectangle.AddVertexAt(1, New Point2d(p_boundaryxpoints.Right, p_boundaryxpoints.Bottom), 0, 0, 0)
            newrectangle.AddVertexAt(2, New Point2d(p_boundaryxpoints.Left, p_boundaryxpoints.Bottom), 0, 0, 0)
            newrectangle.AddVertexAt(3, New Point2d(p_boundaryxpoints.Left, p_boundaryxpoints.Top), 0, 0, 0)
            newrectangle.Closed = True
            p_xborder = newrectangle
            Return p_xborder
        End Get
    End Property

    ''' <summary>
    ''' Список ячеек
    ''' </summary>
    Friend Property Cells As List(Of CellClass)
        Get
            Return p_cells
        End Get
        Set(ByVal value As List(Of CellClass))
            p_cells = value
        End Set
    End Property

    ''' <summary>
    ''' Список ячеек. Только для создания или обновления низкополигональной поверхности
    ''' </summary>
    Friend Property CellsOriginal As List(Of CellClass)
        Get
            Return p_cellsoriginal
        End Get
        Set(ByVal value As List(Of CellClass))
            p_cellsoriginal = value
        End Set
    End Property

    ''' <summary>
    ''' Начальные точки пересечения
    ''' </summary>
    Friend Property CrossPointsOriginal As List(Of Point3d)
        Get
            Return p_crosspointsoriginal
        End Get
        Set(ByVal value As List(Of Point3d))
            p_crosspointsoriginal = value
        End Set
    End Property

    ''' <summary>
    ''' Метод расчета объемов
    ''' </summary>
    Friend Property CalcMeth As CalculationMethodEnum
        Get
            Return p_calcmeth
        End Get
        Set(ByVal value As CalculationMethodEnum)
            p_calcmeth = value
        End Set
    End Property

    ''' <summary>
    ''' Список точек
    ''' </summary>
    Friend Property Points As List(Of Point3d)
        Get
            Return p_points
        End Get
        Set(ByVal value As List(Of Point3d))
            p_points = value
        End Set
    End Property

    ''' <summary>
    ''' Список точек границ
    ''' </summary>
    Friend Property BorderPoints As List(Of Point3d)
        Get
            Return p_borderpoints
        End Get
        Set(ByVal value As List(Of Point3d))
            p_borderpoints = value
        End Set
    End Property

    ''' <summary>
    ''' Таблица объемов
    ''' </summary>
    Friend Property Table As List(Of VolumeTableClass)
        Get
            Return p_table
        End Get
        Set(ByVal value As List(Of VolumeTableClass))
            p_table = value
        End Set
    End Property

    ''' <summary>
    ''' Строить по огибающему прямоугольнику
    ''' </summary>
    Friend Property WithOutBoundary As Boolean
        Get
            Return p_withoutboundary
        End Get
        Set(ByVal value As Boolean)
            p_withoutboundary = value
        End Set
    End Property
#End Region

#Region "   DBPoint"
    Friend Property CornerPoint As Point3d
        Get
            Return p_cornerpoint
        End Get
        Set(ByVal value As Point3d)
            p_cornerpoint = value
        End Set
    End Property
    Friend Property CornerDBPoint As DBPoint
        Get
            Return p_cornerdbpoint
        End Get
        Set(ByVal value As DBPoint)
            p_cornerdbpoint = value
        End Set
    End Property
#End Region

#Region "   Other Properties"


    Friend Property HatchFill As HatchClass
        Get
            Return p_hatchfill
        End Get
        Set(ByVal value As HatchClass)
            p_hatchfill = value
        End Set
    End Property

    Friend Property HatchCut As HatchClass
        Get
            Return p_hatchcut
        End Get
        Set(ByVal value As HatchClass)
            p_hatchcut = value
        End Set
    End Property

    Friend Property BorderPointsTable As Boolean
        Get
            Return p_borderpointstable
        End Get
        Set(ByVal value As Boolean)
            p_borderpointstable = value
        End Set
    End Property

    Friend Property BoundaryHide As List(Of Polyline)
        Get
            Return p_boundaryhide
        End Get
        Set(ByVal value As List(Of Polyline))
            p_boundaryhide = value
        End Set
    End Property

    Friend Property BoundaryShow As List(Of Polyline)
        Get
            Return p_boundaryshow
        End Get
        Set(ByVal value As List(Of Polyline))
            p_boundaryshow = value
        End Set
    End Property

    Friend Property Contours As List(Of Polyline)
        Get
            Return p_contours
        End Get
        Set(ByVal value As List(Of Polyline))
            p_contours = value
        End Set
    End Property

    Friend Property Splitters As SplittersClass
        Get
            Return p_splitters
        End Get
        Set(ByVal value As SplittersClass)
            p_splitters = value
        End Set
    End Property
#End Region

#Region "Custom Functions"
    ''' <summary>
    ''' Writes 20 fields joined by "|", in the same order that GetDataFromNOD reads them by index 0
    ''' to 19. Doubles follow the current culture's decimal mark, the enum is written as its number,
    ''' and Booleans as True or False.
    ''' </summary>
    Friend Function GetStringDataForNOD() As String
        Return ID & "|" & BaseSurface.Name & "|" & CompareSurface.Name & "|" & SquareSize & _
        "|" & Angle & "|" & OriginPoint.X & "|" & OriginPoint.Y & "|" & CalcMeth & "|" & _
        HatchCut.Enabled & "|" & HatchCut.Name & "|" & HatchCut.Color_R & "|" & HatchCut.Color_G & "|" & HatchCut.Color_B & "|" & _
        HatchFill.Enabled & "|" & HatchFill.Name & "|" & HatchFill.Color_R & "|" & HatchFill.Color_G & "|" & HatchFill.Color_B & "|" & _
        BorderPointsTable & "|" & AutoUpdate
    End Function

    Friend Sub GetDataFromNOD(ByVal value As String, ByVal CivilDoc As CivilDocument, ByVal trans As Transaction)
        ' An error anywhere jumps to L0 and the sub returns without a message. Properties assigned
        ' before the error keep their new values.
        On Error GoTo L0

        Dim datalist As New List(Of String)
        ' The field positions below must match the order of the concatenation in
        ' GetStringDataForNOD.
        datalist.AddRange(value.Split(New Char() {"|"c}))
        Dim cartid As String = datalist(0)
        Dim bsurface As Autodesk.Civil.DatabaseServices.Surface = GeneralClass.GetSurfaceByName(datalist(1), CivilDoc)
        Dim csurface As Autodesk.Civil.DatabaseServices.Surface = GeneralClass.GetSurfaceByName(datalist(2), CivilDoc)
        ' Commas are turned into dots and Val reads a dot in any culture, so numbers written with
        ' either decimal mark read back as written.
        Dim sqsize As Double = Val(datalist(3).Replace(",", "."))
        Dim angleval As Double = Val(datalist(4).Replace(",", "."))
        Dim origin As New Point3d(Val(datalist(5).Replace(",", ".")), Val(datalist(6).Replace(",", ".")), 0)
        ' These assignments rely on implicit conversion from string: to the enum, to Boolean from
        ' "True" or "False", and to Integer for the colour parts. A value that can't be converted
        ' raises an error, which goes to L0.
        Dim method As CalculationMethodEnum = datalist(7)
        Dim cuthatch As New HatchClass
        cuthatch.Enabled = datalist(8)
        cuthatch.Name = datalist(9)
        cuthatch.Color_R = datalist(10)
        cuthatch.Color_G = datalist(11)
        cuthatch.Color_B = datalist(12)

        Dim fillhatch As New HatchClass
        fillhatch.Enabled = datalist(13)
        fillhatch.Name = datalist(14)
        fillhatch.Color_R = datalist(15)
        fillhatch.Color_G = datalist(16)
        fillhatch.Color_B = datalist(17)

        Dim pointstable As Boolean = False
        pointstable = datalist(18)

        Dim autoupdateval As Boolean
        ' A string with only 19 fields loads with AutoUpdate set to False.
        If datalist.Count > 19 Then
            autoupdateval = datalist(19)
        Else
            autoupdateval = False
        End If


        ' All fields are parsed first, so a parse failure leaves this object untouched. Only an
        ' error from here on leaves it partly loaded.
        ID = cartid
        ' Going through the Boundary setter also refreshes BoundaryXPoints when the returned
        ' polyline is already in a database.
        Boundary = GeneralClass.GetBoundaryOriginalByCartID(cartid, trans)
        BoundaryOriginal = GeneralClass.GetBoundaryOriginalByCartID(cartid, trans)
        ' Reads Id from the polyline just assigned, so the boundary lookup must return an object.
        BoundaryID = Boundary.Id
        BaseSurface = bsurface
        CompareSurface = csurface
        SquareSize = sqsize
        Angle = angleval
        OriginPoint = origin
        CalcMeth = method
        HatchCut = cuthatch
        HatchFill = fillhatch
        BorderPointsTable = pointstable
        AutoUpdate = autoupdateval
        IsNew = False
        ' Runs last, so it receives an object whose ID, boundary and settings are already set.
        XDataClass.GetSplitters(Me, trans)

L0:
    End Sub
#End Region

    ''' <summary>
    ''' Copies each cell's outline into a new polyline and adds it to CellsOriginal. Each copy has
    ''' column index -1 and no loops, so the copies can change without affecting Cells.
    ''' </summary>
    Friend Overloads Sub CopyCellsToOriginalCells()
        For Each cellinfo As CellClass In Cells
            Dim polygon As New Polyline
            For n As Integer = 0 To cellinfo.Cell.NumberOfVertices - 1
                ' Copies the bulges, so arc segments are kept. Start and end widths are set to
                ' zero.
                polygon.AddVertexAt(n, cellinfo.Cell.GetPoint2dAt(n), cellinfo.Cell.GetBulgeAt(n), 0, 0)
            Next
            ' Appends without clearing, so a second call adds a second copy of every cell.
            CellsOriginal.Add(New CellClass(polygon))
        Next
    End Sub


#Region "   Other Functions"
    Friend Sub New()
        IsNew = True
    End Sub

    ''' <summary>
    ''' Example: calling (3, 5.0) and then (3, -2.0) leaves a single row with ColumnIndex 3, FillVol
    ''' 5.0 and CutVol -2.0. Cut volumes are stored as negative numbers.
    ''' </summary>
    Friend Sub AddIndexToTable(ByVal ColIndex As Integer, ByVal Volume As Double)
        '   Добавляет объем в таблицу или прибавляет к существующему объему по индексу
        '   Если Volume положительный, то объем добавляется в насыпь, если Volume отрицательный,
        '   то объемы добавляется в срезку
        Dim FillVol As Double = 0
        Dim CutVol As Double = 0
        ' A Volume of exactly zero goes to the cut branch and adds 0 to both sums, but it still
        ' creates a row if none exists yet.
        If Volume > 0 Then
            FillVol = Volume
        Else
            CutVol = Volume
        End If

        ' Searches row by row and stops at the first row with a matching index.
        For Each rowfill As VolumeTableClass In Table
            If rowfill.ColumnIndex = ColIndex Then
                rowfill.FillVol += FillVol
                rowfill.CutVol += CutVol
                Exit Sub
            End If
        Next

        Dim firstmitem As New VolumeTableClass
        firstmitem.ColumnIndex = ColIndex
        firstmitem.FillVol = FillVol
        firstmitem.CutVol = CutVol
        Table.Add(firstmitem)
    End Sub

    Friend Sub SortTable()
        '   Сортировка таблицы по возрастанию индексов объема
        '   При этом строки с отрицательным индексом удаляются
        Dim newtable As New List(Of VolumeTableClass)
        ' Keeps only rows with ColumnIndex of 0 or more. Rows left at the CellClass default of -1
        ' are dropped.
        For Each rowfill As VolumeTableClass In Table
            If rowfill.ColumnIndex > -1 Then
                newtable.Add(rowfill)
            End If
        Next
        ' Table now points to a new list, so any reference to the old list keeps the rows that
        ' were removed.
        Table = newtable
        Table.Sort(Function(a As VolumeTableClass, b As VolumeTableClass) a.ColumnIndex.CompareTo(b.ColumnIndex))
    End Sub

    ''' <summary>
    ''' Removes cells that sit on top of other cells. ColorIndex is used as a mark: 0 means keep and
    ''' 1 means duplicate. Any colour the cells had before is overwritten, and the cells that remain
    ''' end with ColorIndex 0.
    ''' </summary>
    Friend Sub CleanUpCells(ByRef btr, ByRef trans)
        For Each cellinfo As CellClass In Cells
            cellinfo.Cell.ColorIndex = 0
        Next
        ' Compares each unmarked cell only with the cells after it, so the first cell of a pair is
        ' kept and the later one is marked.
        For n As Integer = 0 To Cells.Count - 2
            If Cells(n).Cell.ColorIndex = 0 Then
                For nn As Integer = n + 1 To Cells.Count - 1
                    If Cells(nn).Cell.ColorIndex = 0 Then
                        ' The areas must be exactly equal as doubles before any vertices are
                        ' compared.
                        If Cells(n).Cell.Area = Cells(nn).Cell.Area Then
                            Dim counter As Integer = 0
                            For i As Integer = 0 To Cells(n).Cell.NumberOfVertices - 1
                                For j As Integer = 0 To Cells(nn).Cell.NumberOfVertices - 1
                                    ' Counts pairs of vertices, one from each cell, that lie
                                    ' within 0.01 of each other. Exit For leaves only the inner
                                    ' loop; once the cell is marked, the other comparisons no
                                    ' longer matter.
                                    If GeneralClass.TwoPoints3dDistance(Cells(n).Cell.GetPoint3dAt(i), Cells(nn).Cell.GetPoint3dAt(j)) < 0.01 Then
                                        counter += 1
                                        ' A cell needs more than four matching pairs to be marked.
                                        ' Example: two identical squares stored with five
                                        ' vertices, where the last repeats the first, match
                                        ' 2+1+1+1 = 5 pairs, so the later square is marked.
                                        If counter > 4 Then
                                            Cells(nn).Cell.ColorIndex = 1
                                            Exit For
                                        End If
                                    End If
                                Next
                            Next
                        End If
                    End If
                Next
            End If
        Next

        ' Each surviving cell is wrapped in a new CellClass that keeps the same polyline and
        ' column index. Loops are set to a new empty list and Proceed to False.
        Dim NewCells As New List(Of CellClass)
        For Each cellinfo As CellClass In Cells
            If cellinfo.Cell.ColorIndex = 0 Then
                NewCells.Add(New CellClass(cellinfo.Cell, cellinfo.ColumnIndex))
            End If
        Next

        ' Assigns a new list, so anyone still holding the old Cells list keeps the duplicate
        ' cells.
        Cells = New List(Of CellClass)
        For Each cellinfo As CellClass In NewCells
            Cells.Add(New CellClass(cellinfo.Cell, cellinfo.ColumnIndex))
        Next
    End Sub

#End Region

#Region "Additional Properties"
    Friend Property BoundaryID As ObjectId
        Get
            Return p_boundaryid
        End Get
        Set(ByVal value As ObjectId)
            p_boundaryid = value
        End Set
    End Property

    Friend Property HatchLoops As List(Of hatchloopsclass)
        Get
            Return p_hatchloops
        End Get
        Set(ByVal value As List(Of hatchloopsclass))
            p_hatchloops = value
        End Set
    End Property

    Friend Property BoundMinPoint As Point3d
        Get
            Return p_boundminpoint
        End Get
        Set(ByVal value As Point3d)
            p_boundminpoint = value
        End Set
    End Property

    Friend Property BoundMaxPoint As Point3d
        Get
            Return p_boundmaxpoint
        End Get
        Set(ByVal value As Point3d)
            p_boundmaxpoint = value
        End Set
    End Property

    Friend Property TablePoint As DBPoint
        Get
            Return p_tablepoint
        End Get
        Set(ByVal value As DBPoint)
            p_tablepoint = value
        End Set
    End Property

    Friend Property PBTablePoint As DBPoint
        Get
            Return p_pbtablepoint
        End Get
        Set(ByVal value As DBPoint)
            p_pbtablepoint = value
        End Set
    End Property

    Friend Property AutoUpdate As Boolean
        Get
            Return p_autouodate
        End Get
        Set(ByVal value As Boolean)
            p_autouodate = value
        End Set
    End Property

    Friend Property SquareVolumeSurface As AeccLand.AeccTinSurface
        Get
            Return p_squarevolsurf
        End Get
        Set(ByVal value As AeccLand.AeccTinSurface)
            p_squarevolsurf = value
        End Set
    End Property

    Friend Property AllBorders As List(Of Polyline)
        Get
            Return p_alldorders
        End Get
        Set(ByVal value As List(Of Polyline))
            p_alldorders = value
        End Set
    End Property

    Friend Property AllOuterBorders As List(Of Polyline)
        Get
            Return p_allouterdorders
        End Get
        Set(ByVal value As List(Of Polyline))
            p_allouterdorders = value
        End Set
    End Property


    Friend Property SnakePolyline As Polyline
        Get
            Return p_snakepline
        End Get
        Set(ByVal value As Polyline)
            p_snakepline = value
        End Set
    End Property
#End Region

End Class

#Region "   Cell Class"
''' <summary>
''' One grid cell: its outline polyline, inner loop polylines, a column index used as the volume
''' table key, and a Proceed flag used while processing.
''' </summary>
Friend Class CellClass
    Private p_cell As New Polyline
    Private p_loops As New List(Of Polyline)
    Private p_colindex As Integer
    Private p_proceed As Boolean
    Friend Sub New()
    End Sub
    ''' <summary>
    ''' The column index defaults to -1, and SortTable drops rows with that index.
    ''' </summary>
    Friend Sub New(ByVal Cell As Polyline, Optional ByVal ColumnIndex As Integer = -1)
        p_cell = Cell
        p_loops = New List(Of Polyline)
        p_colindex = ColumnIndex
        p_proceed = False
    End Sub
    ''' <summary>
    ''' Shows the column index and the outline length, for example "3 40" for a 10-by-10 closed
    ''' square in column 3.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ColumnIndex & " " & Cell.Length
    End Function


    Friend Property Cell As Polyline
        Get
            Return p_cell
        End Get
        Set(ByVal value As Polyline)
            p_cell = value
        End Set
    End Property

    Friend Property Loops As List(Of Polyline)
        Get
            Return p_loops
        End Get
        Set(ByVal value As List(Of Polyline))
            p_loops = value
        End Set
    End Property

    Friend Property ColumnIndex As Integer
        Get
            Return p_colindex
        End Get
        Set(ByVal value As Integer)
            p_colindex = value
        End Set
    End Property

    ''' <summary>
    ''' Cleared for all cells by ResetCellsProceed and set to False by both constructors that take a
    ''' polyline.
    ''' </summary>
    Friend Property Proceed As Boolean
        Get
            Return p_proceed
        End Get
        Set(ByVal value As Boolean)
            p_proceed = value
        End Set
    End Property
End Class
#End Region

#Region "   xpointsclass"
''' <summary>
''' Four bounding values. As XBorder fills them, Top holds the smallest Y and Bottom the largest Y.
''' </summary>
Friend Class xpointsclass
    Private p_top As Double
    Private p_bottom As Double
    Private p_left As Double
    Private p_right As Double

    Friend Property Top As Double
        Get
            Return p_top
        End Get
        Set(ByVal value As Double)
            p_top = value
        End Set
    End Property

    Friend Property Bottom As Double
        Get
            Return p_bottom
        End Get
        Set(ByVal value As Double)
            p_bottom = value
        End Set
    End Property

    Friend Property Left As Double
        Get
            Return p_left
        End Get
        Set(ByVal value As Double)
            p_left = value
        End Set
    End Property

    Friend Property Right As Double
        Get
            Return p_right
        End Get
        Set(ByVal value As Double)
            p_right = value
        End Set
    End Property


    ''' <summary>
    ''' Only widens the current four values to take in the vertices of Square, so they must be set
    ''' before the call. A new instance starts with all four at zero.
    ''' </summary>
    Friend Sub GetSquareData(ByVal Square As Polyline)
        For n As Integer = 0 To Square.NumberOfVertices - 1
            If Top > Square.GetPoint2dAt(n).Y Then Top = Square.GetPoint2dAt(n).Y
            If Bottom < Square.GetPoint2dAt(n).Y Then Bottom = Square.GetPoint2dAt(n).Y
            If Left > Square.GetPoint2dAt(n).X Then Left = Square.GetPoint2dAt(n).X
            If Right < Square.GetPoint2dAt(n).X Then Right = Square.GetPoint2dAt(n).X
        Next
    End Sub

End Class
#End Region

#Region "   Volume Table Class"
''' <summary>
''' One row of the volume table. FillVol adds up positive volumes and CutVol adds up negative ones,
''' keyed by ColumnIndex.
''' </summary>
Friend Class VolumeTableClass
    Private p_columnindex As Integer
    Private p_fillvol As Double
    Private p_cutvol As Double

    Friend Property ColumnIndex As Integer
        Get
            Return p_columnindex
        End Get
        Set(ByVal value As Integer)
            p_columnindex = value
        End Set
    End Property

    Friend Property FillVol As Double
        Get
            Return p_fillvol
        End Get
        Set(ByVal value As Double)
            p_fillvol = value
        End Set
    End Property

    Friend Property CutVol As Double
        Get
            Return p_cutvol
        End Get
        Set(ByVal value As Double)
            p_cutvol = value
        End Set
    End Property
End Class
#End Region

#Region "   Hatch Class"
''' <summary>
''' Hatch settings: pattern name, RGB colour parts and an on/off switch. All of them are written to
''' the string and read back from it by CartogrammClass.
''' </summary>
Friend Class HatchClass
    Private p_name As String
    Private p_color_r As Integer
    Private p_color_g As Integer
    Private p_color_b As Integer
    Private p_enabled As Boolean

    Friend Property Name As String
        Get
            Return p_name
        End Get
        Set(ByVal value As String)
            p_name = value
        End Set
    End Property

    Friend Property Color_R As Integer
        Get
            Return p_color_r
        End Get
        Set(ByVal value As Integer)
            p_color_r = value
        End Set
    End Property

    Friend Property Color_G As Integer
        Get
            Return p_color_g
        End Get
        Set(ByVal value As Integer)
            p_color_g = value
        End Set
    End Property

    Friend Property Color_B As Integer
        Get
            Return p_color_b
        End Get
        Set(ByVal value As Integer)
            p_color_b = value
        End Set
    End Property


    Friend Property Enabled As Boolean
        Get
            Return p_enabled
        End Get
        Set(ByVal value As Boolean)
            p_enabled = value
        End Set
    End Property
End Class
#End Region
