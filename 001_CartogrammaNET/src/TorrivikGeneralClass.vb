' The code prepares a drawing for a cartogram and finds or removes the entities that belong to one
' cartogram, identified by an ID stored in extended data. CreateCartBaseObjects adds a text style
' and a fixed set of layers within the caller's transaction, but only when they are missing. The
' lookup helpers scan text styles, linetypes, Civil surfaces and boundary polylines.
' DeleteEntities erases every entity tagged with a cartogram's ID. ConnectContour extends a
' contour polyline at both ends onto the nearest boundary curve. cartcolumnclass holds a column
' index and the column's two edges.
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.ApplicationServices

Partial Friend Class GeneralClass
    ''' <summary>
    ''' The caller must pass an open transaction and commit it, because both symbol tables are
    ''' opened for write here. An existing record counts as a match only if its name, upper-cased,
    ''' equals the constant, so a constant with lower-case letters would never match and a duplicate
    ''' would be attempted.
    ''' </summary>
    Friend Shared Sub CreateCartBaseObjects(ByRef DB As Database, ByRef Trans As Transaction)
        Dim TextStylte As TextStyleTable = Trans.GetObject(DB.TextStyleTableId, OpenMode.ForWrite)
        Dim TextStyltetrec As TextStyleTableRecord
        Dim IsExistTextStyle As Boolean = False
        For Each TextStyleID As ObjectId In TextStylte
            TextStyltetrec = Trans.GetObject(TextStyleID, OpenMode.ForRead)
            If TextStyltetrec.Name.ToUpper = NameTextStyle Then IsExistTextStyle = True
        Next
        If IsExistTextStyle = False Then
            ' The record is added to the table before its font and shape settings are filled in.
            ' AddNewlyCreatedDBObject then ties it to the transaction, so it is kept on commit and
            ' discarded on abort.
            TextStyltetrec = New TextStyleTableRecord
            TextStyltetrec.Name = NameTextStyle
            TextStylte.Add(TextStyltetrec)
            TextStyltetrec.FileName = "simplex.shx"
            TextStyltetrec.ObliquingAngle = 0.26
            TextStyltetrec.XScale = 0.8
            TextStyltetrec.TextSize = 1
            TextStyltetrec.IsVertical = False
            TextStyltetrec.IsShapeFile = False
            Trans.AddNewlyCreatedDBObject(TextStyltetrec, True)
        End If
        ' There is one flag per required layer, and a flag becomes True when any existing layer
        ' matches. Only missing layers are created below, so existing layers keep their current
        ' colors and settings.
        Dim LayTab As LayerTable = Trans.GetObject(DB.LayerTableId, OpenMode.ForWrite)
        Dim LayTabrec As LayerTableRecord
        Dim ISExistEGPointLayer As Boolean = False
        Dim ISExistFGPointLayer As Boolean = False
        Dim ISExistPointLayer As Boolean = False
        Dim ISExistDeltaPointLayer As Boolean = False
        Dim ISExistContourLayer As Boolean = False
        Dim ISExistHatchCutLayer As Boolean = False
        Dim ISExistHatchFillLayer As Boolean = False
        Dim ISExistMeshLayer As Boolean = False
        Dim ISExistTableLayer As Boolean = False
        Dim ISExistPointsTableLayer As Boolean = False
        For Each LayerID As ObjectId In LayTab
            LayTabrec = Trans.GetObject(LayerID, OpenMode.ForRead)
            If LayTabrec.Name.ToUpper = NameLayerEGPoints Then ISExistEGPointLayer = True
            If LayTabrec.Name.ToUpper = NameLayerFGPoints Then ISExistFGPointLayer = True
            If LayTabrec.Name.ToUpper = NameLayerPoints Then ISExistPointLayer = True
            If LayTabrec.Name.ToUpper = NameLayerDeltaPoints Then ISExistDeltaPointLayer = True

            If LayTabrec.Name.ToUpper = NameLayerContours Then ISExistContourLayer = True
            If LayTabrec.Name.ToUpper = NameLayerHatchCut Then ISExistHatchCutLayer = True
            If LayTabrec.Name.ToUpper = NameLayerHatchFill Then ISExistHatchFillLayer = True
            If LayTabrec.Name.ToUpper = NameLayerMesh Then ISExistMeshLayer = True
            If LayTabrec.Name.ToUpper = NameLayerTable Then ISExistTableLayer = True
            If LayTabrec.Name.ToUpper = NameLayerPointsTable Then ISExistPointsTableLayer = True

        Next
        ' Each missing layer gets a fixed ACI color index. The blocks run independently, so any
        ' subset of missing layers can be added in one call.
        If ISExistEGPointLayer = False Then
            LayTabrec = New LayerTableRecord
            LayTabrec.Name = NameLayerEGPoints
            LayTabrec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, 7)
            LayTab.Add(LayTabrec)
            Trans.AddNewlyCreatedDBObject(LayTabrec, True)
        End If
        If ISExistFGPointLayer = False Then
            LayTabrec = New LayerTableRecord
            LayTabrec.Name = NameLayerFGPoints
            LayTabrec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, 1)
            LayTab.Add(LayTabrec)
            Trans.AddNewlyCreatedDBObject(LayTabrec, True)
        End If
        If ISExistPointLayer = False Then
            LayTabrec = New LayerTableRecord
            LayTabrec.Name = NameLayerPoints
            LayTabrec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, 1)
            LayTab.Add(LayTabrec)
            Trans.AddNewlyCreatedDBObject(LayTabrec, True)
        End If
        If ISExistDeltaPointLayer = False Then
            LayTabrec = New LayerTableRecord
            LayTabrec.Name = NameLayerDeltaPoints
            LayTabrec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, 5)
            LayTab.Add(LayTabrec)
            Trans.AddNewlyCreatedDBObject(LayTabrec, True)
        End If

        If ISExistContourLayer = False Then
            LayTabrec = New LayerTableRecord
            LayTabrec.Name = NameLayerContours
            LayTabrec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, 6)
            LayTab.Add(LayTabrec)
            Trans.AddNewlyCreatedDBObject(LayTabrec, True)
        End If
        If ISExistHatchFillLayer = False Then
            LayTabrec = New LayerTableRecord
            LayTabrec.Name = NameLayerHatchFill
            LayTabrec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, 1)
            LayTab.Add(LayTabrec)
            Trans.AddNewlyCreatedDBObject(LayTabrec, True)
        End If
        If ISExistHatchCutLayer = False Then
            LayTabrec = New LayerTableRecord
            LayTabrec.Name = NameLayerHatchCut
            LayTabrec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, 5)
            LayTab.Add(LayTabrec)
            Trans.AddNewlyCreatedDBObject(LayTabrec, True)
        End If
        If ISExistMeshLayer = False Then
            LayTabrec = New LayerTableRecord
            LayTabrec.Name = NameLayerMesh
            LayTabrec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, 5)
            LayTab.Add(LayTabrec)
            Trans.AddNewlyCreatedDBObject(LayTabrec, True)
        End If
        If ISExistTableLayer = False Then
            LayTabrec = New LayerTableRecord
            LayTabrec.Name = NameLayerTable
            LayTabrec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, 7)
            LayTab.Add(LayTabrec)
            Trans.AddNewlyCreatedDBObject(LayTabrec, True)
        End If
        If ISExistPointsTableLayer = False Then
            LayTabrec = New LayerTableRecord
            LayTabrec.Name = NameLayerPointsTable
            LayTabrec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, 7)
            LayTab.Add(LayTabrec)
            Trans.AddNewlyCreatedDBObject(LayTabrec, True)
        End If
    End Sub

    ''' <summary>
    ''' The table comes from the WorkingDatabase rather than a passed database, so Trans must belong
    ''' to that database. The first record whose name equals Name wins. If none matches, Nothing
    ''' yields the default ObjectId, which is ObjectId.Null.
    ''' </summary>
    Friend Shared Function GetTextStyleIDByName(ByVal Trans As Transaction, ByVal Name As String) As ObjectId

        Dim DB As Database = HostApplicationServices.WorkingDatabase
        Dim TextStylte As TextStyleTable = Trans.GetObject(DB.TextStyleTableId, OpenMode.ForRead)
        Dim TextStylteRec As TextStyleTableRecord
        For Each TextStyleId As ObjectId In TextStylte
            TextStylteRec = Trans.GetObject(TextStyleId, OpenMode.ForRead)
            If TextStylteRec.Name = Name Then
                Return TextStylteRec.Id
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' ObjectId.GetObject needs an active top transaction on DB. Has looks the linetype up by name
    ''' without opening its record.
    ''' </summary>
    Friend Shared Function IsLineTypeExist(ByVal DB As Database, ByVal Name As String) As Boolean
        Return DirectCast(DB.LinetypeTableId.GetObject(OpenMode.ForRead), LinetypeTable).Has(Name)
    End Function
    ''' <summary>
    ''' Five entity types are scanned across the whole drawing with a DXF code 0 filter. An entity
    ''' is erased when any of its XData values equals Cart.ID, but entities carrying the
    ''' boundary-original XData key are skipped, so the original boundary survives. A failure on one
    ''' entity is swallowed by the innermost Try, and the loop moves on to the next entity.
    ''' </summary>
    Friend Shared Sub DeleteEntities(ByVal ED As Editor, ByRef trans As Transaction, ByVal Cart As CartogrammClass)
        Try
            Dim FilterType(0) As TypedValue
            Dim fil As SelectionFilter
            Dim ent As Entity
            Dim EntityTypeList As List(Of String)
            EntityTypeList = New List(Of String)
            EntityTypeList.Add("HATCH")
            EntityTypeList.Add("CIRCLE")
            EntityTypeList.Add("INSERT")
            EntityTypeList.Add("TEXT")
            EntityTypeList.Add("LWPOLYLINE")
            For Each EntityType As String In EntityTypeList
                Try
                    FilterType(0) = New TypedValue(0, EntityType)
                    fil = New SelectionFilter(FilterType)
                    ' When SelectAll finds nothing, Value is Nothing and GetObjectIds throws. The
                    ' per-type Catch swallows this, and the loop continues with the next type.
                    Dim selectionSet As SelectionSet = ED.SelectAll(fil).Value
                    For Each id As ObjectId In selectionSet.GetObjectIds
                        Try
                            ent = trans.GetObject(id, OpenMode.ForWrite)
                            If XDataClass.IsEntityHasBNDRORGXData(ent, XDataKeyBndrOriginal, trans) = False Then
                                For Each CartID As String In XDataClass.GetEntityXDataValue(ent, trans)
                                    If CartID = Cart.ID Then ent.Erase(True)
                                Next
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                Catch ex As Exception

                End Try
            Next

            ' The second and third passes filter by layer, with DXF code 8, rather than by type,
            ' so any entity on the table layers is checked. These passes do not skip
            ' boundary-original entities. They also have no per-entity Try, so one failure ends
            ' the rest of that layer's pass.
            Try
                FilterType(0) = New TypedValue(8, NameLayerTable)
                fil = New SelectionFilter(FilterType)
                Dim selectionSet As SelectionSet = ED.SelectAll(fil).Value
                For Each id As ObjectId In selectionSet.GetObjectIds
                    ent = trans.GetObject(id, OpenMode.ForWrite)
                    For Each CartID As String In XDataClass.GetEntityXDataValue(ent, trans)
                        If CartID = Cart.ID Then ent.Erase(True)
                    Next
                Next
            Catch ex As Exception

            End Try
            Try
                FilterType(0) = New TypedValue(8, NameLayerPointsTable)
                fil = New SelectionFilter(FilterType)
                Dim selectionSet As SelectionSet = ED.SelectAll(fil).Value
                For Each id As ObjectId In selectionSet.GetObjectIds
                    ent = trans.GetObject(id, OpenMode.ForWrite)
                    For Each CartID As String In XDataClass.GetEntityXDataValue(ent, trans)
                        If CartID = Cart.ID Then ent.Erase(True)
                    Next
                Next
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ' Only errors thrown outside the inner Try blocks reach here, and they are shown to
            ' the user with the stack trace.
            MsgBox(ex.Message & Chr(10) & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' id.GetObject needs an active transaction. The first surface whose name equals SurfName is
    ''' returned, and Nothing is returned when no surface matches.
    ''' </summary>
    Friend Shared Function GetSurfaceByName(ByVal SurfName As String, ByVal CivilDoc As CivilDocument) As Autodesk.Civil.DatabaseServices.Surface
        Dim ids As ObjectIdCollection = CivilDoc.GetSurfaceIds
        Dim civsurf As Autodesk.Civil.DatabaseServices.Surface

        For Each id As ObjectId In ids
            civsurf = id.GetObject(OpenMode.ForRead)
            If civsurf.Name = SurfName Then Return civsurf
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Both lightweight and 3D polylines are searched, and the first one whose boundary-original
    ''' XData value contains CartID is returned. When nothing matches or an error occurs, a new
    ''' empty Polyline that is not in the database is returned instead of Nothing.
    ''' </summary>
    Friend Shared Function GetBoundaryOriginalByCartID(ByVal CartID As String, ByRef trans As Transaction) As Polyline
        Dim ED As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim filtertype(0) As TypedValue
        Try
            Dim fil As SelectionFilter
            Dim ent As Entity
            Dim EntityTypeList As List(Of String)
            EntityTypeList = New List(Of String)
            EntityTypeList.Add("LWPOLYLINE")
            EntityTypeList.Add("3DPOLYLINE")
            For Each EntityType As String In EntityTypeList
                filtertype(0) = New TypedValue(0, EntityType)
                fil = New SelectionFilter(filtertype)
                ' An empty selection makes Value Nothing. The resulting exception is caught, and
                ' the function falls through to the empty Polyline.
                Dim selectionSet As SelectionSet = ED.SelectAll(fil).Value
                For Each id As ObjectId In selectionSet.GetObjectIds
                    ent = trans.GetObject(id, OpenMode.ForWrite)
                    If XDataClass.GetEntityXDataValueBNDRORIG(ent, trans).Contains(CartID) Then
                        Return ent
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
        Return New Polyline
    End Function
    ''' <summary>
    ''' Unlike GetBoundaryOriginalByCartID, this returns Nothing both when no match is found and on
    ''' error. A match requires one boundary XData string to equal CartID exactly.
    ''' </summary>
    Friend Shared Function GetBoundaryByCartID(ByVal CartID As String, ByRef trans As Transaction) As Polyline
        Dim ED As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim filtertype(0) As TypedValue
        Try
            Dim fil As SelectionFilter
            Dim ent As Entity
            Dim EntityTypeList As List(Of String)
            EntityTypeList = New List(Of String)
            EntityTypeList.Add("LWPOLYLINE")
            For Each EntityType As String In EntityTypeList
                filtertype(0) = New TypedValue(0, EntityType)
                fil = New SelectionFilter(filtertype)
                Dim selectionSet As SelectionSet = ED.SelectAll(fil).Value
                For Each id As ObjectId In selectionSet.GetObjectIds
                    ent = trans.GetObject(id, OpenMode.ForWrite)
                    For Each str As String In XDataClass.GetEntityXDataValueBNDR(ent, trans)
                        If str = CartID Then
                            Return ent
                        End If
                    Next
                Next
            Next
        Catch ex As Exception
            Return Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Cart.Boundary and each polyline in Cart.BoundaryHide are compared against both contour ends,
    ''' and the curve nearest to either end wins. Both ends are then snapped onto that single curve.
    ''' For example, if the last vertex is 2 units from Boundary and the first vertex is 0.5 from
    ''' hidden polyline P, then P is chosen and both new vertices are projected onto P.
    ''' </summary>
    Friend Shared Sub ConnectContour(ByVal Cart As CartogrammClass, ByRef Contour As Polyline)
        Dim TempPT3d As Point3d = Cart.Boundary.GetClosestPointTo(Contour.GetPoint3dAt(Contour.NumberOfVertices - 1), False)
        Dim tempLen As Double = TwoPoints3dDistance(TempPT3d, Contour.GetPoint3dAt(Contour.NumberOfVertices - 1))
        Dim ClosestCurve As Polyline = Cart.Boundary
        ' After this check, tempLen holds the smaller of the two end distances to Boundary. Hidden
        ' polylines must beat that value to be chosen.
        TempPT3d = Cart.Boundary.GetClosestPointTo(Contour.GetPoint3dAt(0), False)
        If TwoPoints3dDistance(TempPT3d, Contour.GetPoint3dAt(0)) < tempLen Then
            tempLen = TwoPoints3dDistance(TempPT3d, Contour.GetPoint3dAt(0))
            ClosestCurve = Cart.Boundary
        End If

        ' The comparison is strictly less-than, so on a tie the curve found earlier is kept, and
        ' Boundary takes precedence over the hidden polylines.
        For Each pol As Polyline In Cart.BoundaryHide
            TempPT3d = pol.GetClosestPointTo(Contour.GetPoint3dAt(Contour.NumberOfVertices - 1), False)
            If TwoPoints3dDistance(TempPT3d, Contour.GetPoint3dAt(Contour.NumberOfVertices - 1)) < tempLen Then
                tempLen = TwoPoints3dDistance(TempPT3d, Contour.GetPoint3dAt(Contour.NumberOfVertices - 1))
                ClosestCurve = pol
            End If
            TempPT3d = pol.GetClosestPointTo(Contour.GetPoint3dAt(0), False)
            If TwoPoints3dDistance(TempPT3d, Contour.GetPoint3dAt(0)) < tempLen Then
                tempLen = TwoPoints3dDistance(TempPT3d, Contour.GetPoint3dAt(0))
                ClosestCurve = pol
            End If
        Next
        ' GetClosestPointTo with extend False keeps the point on the curve itself. The end vertex
        ' is appended first. GetPoint3dAt(0) still reads the original start afterwards because
        ' appending does not shift indices.
        TempPT3d = ClosestCurve.GetClosestPointTo(Contour.GetPoint3dAt(Contour.NumberOfVertices - 1), False)
        Dim pt As Point2d = New Point2d(TempPT3d.X, TempPT3d.Y)
        ' Z is dropped when the 2D vertex is built. Zero bulge and widths make the added end
        ' segments straight lines.
        Contour.AddVertexAt(Contour.NumberOfVertices, pt, 0, 0, 0)
        TempPT3d = ClosestCurve.GetClosestPointTo(Contour.GetPoint3dAt(0), False)
        pt = New Point2d(TempPT3d.X, TempPT3d.Y)
        ' Inserting at index 0 shifts all existing vertices up by one, so the contour ends up two
        ' vertices longer, with both new ends lying on ClosestCurve.
        Contour.AddVertexAt(0, pt, 0, 0, 0)
    End Sub

End Class
''' <summary>
''' The constructor centers a column of width _squaresize on the axis coordinate. For example, an
''' axis of 10 and a size of 4 give StartEdge 8 and EndEdge 12. No check makes StartEdge less than
''' EndEdge, so a negative size swaps them.
''' </summary>
Friend Class cartcolumnclass
    Sub New(ByVal _index As Integer, ByVal _axis As Double, ByVal _squaresize As Double)
        Me.Index = _index
        Me.StartEdge = _axis - _squaresize / 2
        Me.EndEdge = _axis + _squaresize / 2
    End Sub
    Private p_index As Integer
    Friend Property Index() As Integer
        Get
            Index = p_index
        End Get
        Set(ByVal value As Integer)
            p_index = value
        End Set
    End Property
    Private p_startedge As Double
    Friend Property StartEdge() As Double
        Get
            StartEdge = p_startedge
        End Get
        Set(ByVal value As Double)
            p_startedge = value
        End Set
    End Property
    Private p_endedge As Double
    Friend Property EndEdge() As Double
        Get
            EndEdge = p_endedge
        End Get
        Set(ByVal value As Double)
            p_endedge = value
        End Set
    End Property
End Class
