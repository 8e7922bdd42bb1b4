' Splits cartogram grid squares along contour lines into cell polylines, and adds helpers for
' contour and square geometry, square volume from a surface, COM-to-.NET object conversion and
' text-style lookup. SplitSquare2 turns an open contour into a closed region. It subtracts that
' region from the square region and also intersects the two, then appends the resulting pieces to
' a shared cell list. ContourExtend and IPointsCleanUp prepare contours and intersection points
' against the same square. GetMinSquareVolume averages surface heights at the square's corners
' that lie on original cells. Most conversion and style helpers read objects through the caller's
' transaction, which must stay open while the returned database objects are used.
Imports System.Math
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Windows
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports System.Collections.Generic
Imports System.Linq
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices

Partial Class GeneralClass
    ''' <summary>
    ''' Appends to Cells the pieces of Square on each side of Contour, each tagged with index ci. If
    ''' the regions cannot be built, one fallback cell is added instead: Contour when secondarg is
    ''' True, otherwise Square.
    ''' </summary>
    Friend Shared Sub SplitSquare2(ByRef Cells As List(Of CellClass), ByRef Contour As Polyline, ByRef Square As Polyline, ByRef btr As Object, ByRef trans As Transaction, ByVal ci As Integer,
                                   ByVal squresize As Double, ByVal cart As CartogrammClass, Optional ByVal secondarg As Boolean = False)
        Dim PLS As New Polyline
        Dim PLT As New Polyline

        For i As Integer = 0 To Contour.NumberOfVertices - 1
            PLS.AddVertexAt(i, Contour.GetPoint2dAt(i), Contour.GetBulgeAt(i), 0, 0)
            PLT.AddVertexAt(i, Contour.GetPoint2dAt(i), Contour.GetBulgeAt(i), 0, 0)
        Next
        PLS.Closed = True
        PLT.Closed = True
        ' Bulge is the tangent of a quarter of the arc angle, so 1000 gives about 359.8 degrees.
        ' The closing segment becomes a nearly full circle whose diameter is about the distance
        ' between the contour's end points, and the open contour becomes a closed shape that a
        ' region can be built from.
        PLS.SetBulgeAt(PLS.NumberOfVertices - 1, 1000)
        PLT.SetBulgeAt(PLT.NumberOfVertices - 1, 1000)
        ' Every region created below is collected so that DisposeSplitObjects can free it. Square
        ' sits only in squarecurves, which is never disposed, so the caller's polyline survives.
        Dim squarecurves, squarecurves2, subtractcurves, curves, squareregions, squareregions2, subtractregions, intersectregions As New DBObjectCollection
        squarecurves.Add(Square)
        squarecurves2.Add(Square)
        subtractcurves.Add(PLS)
        curves.Add(PLT)
        Try
            squareregions = Region.CreateFromCurves(squarecurves)
            squareregions2 = Region.CreateFromCurves(squarecurves)
            subtractregions = Region.CreateFromCurves(subtractcurves)
            intersectregions = Region.CreateFromCurves(curves)
        Catch ex As System.Exception
            DisposeSplitObjects(PLS, PLT, squareregions, squareregions2, subtractregions, intersectregions)
            If secondarg Then
                Cells.Add(New CellClass(Contour, ci))
            Else
                Cells.Add(New CellClass(Square, ci))
            End If
            Exit Sub
        End Try
        Dim oReg1 As Region
        Dim oReg2 As Region
        Dim oReg3 As Region
        Dim oReg4 As Region
        Try
            oReg1 = squareregions(0)
            oReg2 = squareregions(0)
            oReg3 = subtractregions(0)
            oReg4 = intersectregions(0)
        Catch ex As System.Exception
            DisposeSplitObjects(PLS, PLT, squareregions, squareregions2, subtractregions, intersectregions)
            If secondarg Then
                Cells.Add(New CellClass(Contour, ci))
            Else
                Cells.Add(New CellClass(Square, ci))
            End If
            Exit Sub
        End Try

        Dim PLsList As New List(Of Polyline)
        curves = New DBObjectCollection
        ' Subtracting the contour region leaves the part of the square outside it. An Area of 0
        ' means the contour region covered the whole square, and no cell is added for that side.
        oReg1.BooleanOperation(BooleanOperationType.BoolSubtract, oReg3)
        If oReg1.Area > 0 Then

            oReg1.Explode(curves)
            ' Exploding yields the region's boundary curves, which ConvertRegionToPolyline turns
            ' into polylines; each polyline it returns becomes one cell.
            PLsList = GeneralClass.ConvertRegionToPolyline(curves, btr, trans)

            For Each ppl As Polyline In PLsList
                Cells.Add(New CellClass(ppl, ci))
            Next
        End If

        PLsList = New List(Of Polyline)
        curves = New DBObjectCollection
        ' A fresh square region is taken here, because the subtraction above changed the region
        ' from squareregions.
        oReg2 = squareregions2(0)
        Dim p1 As Point3d = Contour.GetPoint3dAt(0)
        Dim p2 As Point3d = Contour.GetPoint3dAt(Contour.NumberOfVertices - 1)

        ' Intersection keeps the part of the square inside the contour region, the complement of
        ' the subtraction result above.
        oReg2.BooleanOperation(BooleanOperationType.BoolIntersect, oReg4)
        If oReg2.Area > 0 Then

            oReg2.Explode(curves)
            PLsList = GeneralClass.ConvertRegionToPolyline(curves, btr, trans)

            For Each pp As Polyline In PLsList
                Cells.Add(New CellClass(pp, ci))
            Next
        End If
        ' The check counts the whole list, including cells present before this call, so the square
        ' is added only when the list is still empty.
        If Cells.Count = 0 Then
            Cells.Add(New CellClass(Square, ci))
        End If
        DisposeSplitObjects(PLS, PLT, squareregions, squareregions2, subtractregions, intersectregions)

    End Sub

    ''' <summary>
    ''' Frees the two temporary polylines and every object in the given region collections; it is
    ''' called on every exit path of SplitSquare2.
    ''' </summary>
    Private Shared Sub DisposeSplitObjects(ByVal PLS As Polyline, ByVal PLT As Polyline, ByVal ParamArray cols() As DBObjectCollection)
        PLS.Dispose()
        PLT.Dispose()
        For Each col As DBObjectCollection In cols
            For Each o As DBObject In col
                o.Dispose()
            Next
        Next
    End Sub


    ''' <summary>
    ''' Replaces Points with only those lying within 0.001 of both Square and Contour, without
    ''' extending either curve. A point 0.0005 from the square but 0.002 from the contour is
    ''' dropped.
    ''' </summary>
    Friend Shared Sub IPointsCleanUp(ByRef Points As Point3dCollection, Square As Polyline, Contour As Polyline)
        Dim PS As Point3d
        Dim PT As Point3d
        Dim collect As New Point3dCollection
        For Each mPp As Point3d In Points
            PS = Square.GetClosestPointTo(mPp, False)
            PT = Contour.GetClosestPointTo(mPp, False)
            If GeneralClass.TwoPoints3dDistance(mPp, PS) < 0.001 And
                GeneralClass.TwoPoints3dDistance(mPp, PT) < 0.001 Then
                collect.Add(mPp)
            End If
        Next
        Points = collect
    End Sub
    ''' <summary>
    ''' Prepends a vertex where the contour's backward extension meets the square, so that a contour
    ''' starting inside the square reaches the square's edge.
    ''' </summary>
    Friend Shared Sub ContourExtend(Square As Polyline, ByRef Contour As Polyline, ByRef btr As Object,
                                    ByRef trans As Object)
        If Not IsPointInsideBoundary(Square, Contour.GetPoint3dAt(0), btr, trans) Then
            Exit Sub
        End If
        ' A contour whose first and last vertices lie within 0.001 of each other counts as closed
        ' and is left unchanged.
        If Not (GeneralClass.TwoPoints2dDistance(Contour.GetPoint2dAt(0),
                                                Contour.GetPoint2dAt(Contour.NumberOfVertices - 1)) > 0.001) Then
            Exit Sub
        End If
        Dim N As Integer
        Dim ray As New Ray
        Dim collection As New Point3dCollection
        ' Finds the first vertex distinct from vertex 0, so that the ray from it through vertex 0
        ' has a direction; the ray continues past vertex 0 along the contour's starting direction.
        For N = 1 To Contour.NumberOfVertices - 1
            If GeneralClass.TwoPoints2dDistance(Contour.GetPoint2dAt(0), Contour.GetPoint2dAt(N)) > 0.001 Then
                ray.BasePoint = Contour.GetPoint3dAt(N)
                ray.SecondPoint = Contour.GetPoint3dAt(0)
                collection = New Point3dCollection
                collection = GeneralClass.GetIntersectionPointsRayPLine(ray, Square, Intersect.OnBothOperands)
                If collection.Count > 0 Then
                    ' The first returned intersection becomes the new start vertex with zero
                    ' bulge, joined to the old start by a straight segment. Later vertices are
                    ' tried only while rays hit nothing.
                    Contour.AddVertexAt(0, New Point2d(collection(0).X, collection(0).Y), 0, 0, 0)
                    Exit For
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' True only when every vertex lies within 0.01 of Cart.Boundary, and the first vertex off it
    ''' returns False. A contour with no vertices returns True, since a count of 0 equals the vertex
    ''' count.
    ''' </summary>
    Friend Shared Function IsContourOnBoundary(Contour As Polyline, Cart As CartogrammClass) As Boolean
        Dim count As Integer = 0
        For i As Integer = 0 To Contour.NumberOfVertices - 1
            If GeneralClass.TwoPoints3dDistance(Cart.Boundary.GetClosestPointTo(Contour.GetPoint3dAt(i), False),
                                           Contour.GetPoint3dAt(i)) < 0.01 Then
                count += 1
            Else
                Return False
            End If

        Next
        If count = Contour.NumberOfVertices Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the square's area times the mean height of the corners that lie on an original cell,
    ''' each distinct corner counted once. Corners on a contour count as height 0, as do corners
    ''' where the surface lookup throws. Example: area 100 with corner heights 1, 2, 3 and 2 gives
    ''' 100 * 8 / 4 = 200.
    ''' </summary>
    Friend Shared Function GetMinSquareVolume(Cart As CartogrammClass, Square As Polyline, ByRef setts As SettingsClass) As Double
        Dim avgZ As Double = 0
        Dim z As Double
        Dim vertices As Integer = 0
        Dim p As Point2d
        Dim p3d As Point3d
        Dim Pts As New List(Of Point2d)
        ' Setting Closed changes the caller's polyline, not a copy.
        Square.Closed = True
        Dim _ispresent As Boolean
        For i As Integer = 0 To Square.NumberOfVertices - 1
            p = Square.GetPoint2dAt(i)
            p3d = Square.GetPoint3dAt(i)
            For Each v As CellClass In Cart.CellsOriginal
                If IsPointOnPolyline(v.Cell, p3d, 0.0001) Then
                    ' A repeated corner point leaves the cell loop without adding to the sum or
                    ' the count.
                    If Pts.Contains(p) Then
                        Exit For
                    Else
                        Pts.Add(p)
                    End If
                    _ispresent = False
                    For Each contourLine As Polyline In Cart.Contours
                        If IsPointOnPolyline(contourLine, p3d, 0.0001) Then
                            z = 0
                            _ispresent = True
                            GoTo a
                        End If
                    Next
a:
                    If Not _ispresent Then
                        Try
                            ' The elevation is passed through Format with the precision setting,
                            ' so the sum uses the formatted values.
                            z = Format(Cart.SquareVolumeSurface.FindElevationAtXY(p.X, p.Y), setts.EGPointText.TextPrecions)
                        Catch ex As System.Exception
                            z = 0
                        End Try
                    End If
                    avgZ += z
                    vertices += 1
                    Exit For

                End If
            Next v
        Next i
        ' A zero sum returns 0, which also covers the case where no corner matched, so there is
        ' never a division by a zero count.
        If avgZ <> 0 Then
            Return Square.Area * avgZ / vertices
        Else
            Return 0
        End If
    End Function
#Region "Object COM-NET conversion"
    ''' <summary>
    ''' Opens the database object behind the COM polyline's ObjectID, read-only, in Trans; the
    ''' result is valid only while Trans is open. Any failure shows a message box and returns
    ''' Nothing.
    ''' </summary>
    Friend Shared Function PLineCOMtoNET(ByVal PLineCOM As Autodesk.AutoCAD.Interop.Common.AcadLWPolyline, Trans As Transaction) As Polyline
        Dim PLine As New Polyline
        Dim Id As Long
        Try
            Id = PLineCOM.ObjectID
            PLine = Trans.GetObject(New ObjectId(Id), OpenMode.ForRead)
        Catch ex As System.Exception
            MsgBox(ex.Message & vbLf & ex.StackTrace, MsgBoxStyle.Critical)
            Return Nothing
        End Try
        Return PLine

    End Function

    ''' <summary>
    ''' Reads the flat x, y, z coordinate array in steps of three and keeps only x and y. It builds
    ''' a new open polyline with zero bulges that is not added to any database.
    ''' </summary>
    Friend Shared Function PLine3DCOMtoNET(ByVal PLine3DCOM As Autodesk.AutoCAD.Interop.Common.Acad3DPolyline, Trans As Transaction) As Polyline
        Dim tmp_P As Double() = New Double(2) {}
        Dim NewPLine As New Polyline
        Dim S As Integer = 0
        For i = 0 To PLine3DCOM.Coordinates.length - 1 Step 3
            tmp_P(0) = PLine3DCOM.Coordinates(i)
            tmp_P(1) = PLine3DCOM.Coordinates(i + 1)
            NewPLine.AddVertexAt(S, New Point2d(tmp_P(0), tmp_P(1)), 0, 0, 0)
            S += 1
        Next
        Return NewPLine
    End Function
    ''' <summary>
    ''' Does the same lookup as PLineCOMtoNET for a parcel, but any failure, including an object
    ''' that is not a Parcel, returns Nothing without a message.
    ''' </summary>
    Friend Shared Function ParcelCOMtoNET(ByVal _parcelcom As Autodesk.AECC.Interop.Land.AeccParcel, Trans As Transaction) As Parcel
        Dim id As Long
        Dim parcel As Parcel
        Try
            id = _parcelcom.ObjectID
            parcel = CType(Trans.GetObject(New ObjectId(id), OpenMode.ForRead), Parcel)
        Catch ex As System.Exception
            Return Nothing
        End Try
        Return parcel
    End Function
#End Region
    ''' <summary>
    ''' Fills CB with every text style in the working database that has a non-empty name.
    ''' </summary>
    Friend Shared Sub GetAllTextStyles(ByRef CB As ComboBox, Trans As Transaction)
        CB.Items.Clear()
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim tst As TextStyleTable = DirectCast(Trans.GetObject(db.TextStyleTableId, OpenMode.ForRead), TextStyleTable)
        Dim tsr As TextStyleTableRecord
        For Each tsId As ObjectId In tst
            tsr = DirectCast(Trans.GetObject(tsId, OpenMode.ForRead), TextStyleTableRecord)
            If tsr.Name = "" Then GoTo m1
            CB.Items.Add(tsr.Name)
m1:
        Next


        ' Index 0 is selected first as a fallback; the Text assignments then ask for the named
        ' styles, and the later assignment takes effect last.
        If CB.Items.Count > 0 Then
            CB.SelectedIndex = 0
            CB.Text = "Standard"
            CB.Text = "CARTOGRAM"
        End If
    End Sub

    ''' <summary>
    ''' Returns the id of the standard style or of the other named style. If both exist, whichever
    ''' the table enumeration reaches later wins; if neither exists, the default null ObjectId is
    ''' returned.
    ''' </summary>
    Friend Shared Function GetTableTextStyles(Trans As Transaction) As ObjectId
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim tst As TextStyleTable = DirectCast(Trans.GetObject(db.TextStyleTableId, OpenMode.ForRead), TextStyleTable)
        Dim tsr As TextStyleTableRecord
        Dim id As New Autodesk.AutoCAD.DatabaseServices.ObjectId
        For Each tsId As ObjectId In tst
            tsr = DirectCast(Trans.GetObject(tsId, OpenMode.ForRead), TextStyleTableRecord)
            If tsr.Name = "Standard" Then id = tsr.Id
            If tsr.Name = "СПДС" Then id = tsr.Id
        Next
        Return id
    End Function


End Class
