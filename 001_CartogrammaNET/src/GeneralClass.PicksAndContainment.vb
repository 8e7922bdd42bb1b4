' Builds Civil 3D volume surfaces through either the COM API or the .NET API, prompts the user for
' points, polylines, angles, splitter entities and surfaces, and tests how points and polylines
' relate to a closed boundary polyline. The polyline containment tests all rest on
' IsPointInsideBoundary, which casts a ray from the point and counts the boundary crossings it
' makes. They differ in how they treat vertices that lie on the boundary and in whether they fall
' back to testing edge midpoints. Entities created here go into the drawing through AppendEntity
' or AppendNewText. Those helpers need the caller's open block table record and its transaction,
' which are passed through most methods as late-bound objects.
Imports AcMgd = Autodesk.AutoCAD.Interop
Imports AecMgd = Autodesk.AutoCAD.ApplicationServices
Imports AeccXLandLib = Autodesk.AECC.Interop.Land
Imports AeccXUiLand = Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports System.Math
Imports System.IO

Partial Friend Class GeneralClass
    ''' <summary>
    ''' Reaches the Civil COM document through the managed application's COM object, then creates a
    ''' TIN volume surface named "VSCOM" with a freshly made style. Any exception shows a message
    ''' box with the stack trace and returns Nothing.
    ''' </summary>
    Friend Shared Function CreateCOMVolSurface(ByVal Cart As CartogrammClass) As AeccXLandLib.AeccTinVolumeSurface
        Dim CIVDOC As AeccXUiLand.AeccDocument
        Try
            Dim acadObject As AcMgd.AcadApplication
            acadObject = AecMgd.Application.AcadApplication

            Dim ACADDOC As AcMgd.AcadDocument = acadObject.ActiveDocument
            CIVDOC = CType(acadObject.GetInterfaceObject(c_AeccVersion), AeccXUiLand.AeccApplication).ActiveDocument

            Dim vossurface As AeccXLandLib.AeccTinVolumeCreationData = New AeccXLandLib.AeccTinVolumeCreationData

            Dim Surface1, Surface2 As AeccXLandLib.AeccSurface
            Surface1 = Nothing
            Surface2 = Nothing
            ' Surfaces are matched by name against the cartogram's base and comparison surfaces.
            ' If two surfaces share a name, the later index wins. If none matches, the variable
            ' stays Nothing and is handed to the creation data as is.
            For i = 0 To CIVDOC.Surfaces.Count - 1
                If CIVDOC.Surfaces.Item(i).Name = Cart.BaseSurface.Name Then Surface1 = CIVDOC.Surfaces.Item(i)
                If CIVDOC.Surfaces.Item(i).Name = Cart.CompareSurface.Name Then Surface2 = CIVDOC.Surfaces.Item(i)
            Next

            ' NewStyleName is a shared field, so the style name chosen here stays visible to the
            ' rest of the class after the call.
            NewStyleName = Now.ToString

' The GoTo restarts the scan from index 0 after each rename, because an earlier style may equal
' the new name. The suffix accumulates: if styles "T" and "T_1" both exist, the name goes T, then
' T_1, then T_1_1.
loop1:      For i = 0 To CIVDOC.SurfaceStyles.Count - 1
                If CIVDOC.SurfaceStyles(i).Name = NewStyleName Then
                    NewStyleName = NewStyleName & "_1"
                    GoTo loop1
                End If
            Next

            Dim surstyle As AeccXLandLib.AeccSurfaceStyle
            surstyle = CIVDOC.SurfaceStyles.Add(NewStyleName)
            surstyle.BoundaryStyle.DisplayExteriorBoundaries = True
            surstyle.BoundaryStyle.DisplayInteriorBoundaries = True 'PLINE KÜLSŐ ÉS BELSŐ PONTJAI

            ' Boundaries and contours are drawn with flattened elevations, so they show in plan
            ' regardless of the surface's heights.
            surstyle.BoundaryStyle.Display3dType = AeccXLandLib.AeccDisplay3dType.aeccFlattenElevations
            surstyle.BoundaryStyle.DisplayStylePlan.Visible = True

            surstyle.ContourStyle.Display3dType = AeccXLandLib.AeccDisplay3dType.aeccFlattenElevations
            ' Minor contours every 500 and major every 1000, counted from base elevation 0.
            surstyle.ContourStyle.MinorContourInterval = 500
            surstyle.ContourStyle.MajorContourInterval = 1000
            surstyle.ContourStyle.BaseElevationInterval = 0
            surstyle.ContourStyle.MajorContourDisplayStylePlan.Visible = True
            surstyle.ContourStyle.MinorContourDisplayStylePlan.Visible = True

            vossurface.Name = "VSCOM"
            vossurface.BaseLayer = "0"
            vossurface.Layer = "0"
            vossurface.BaseSurface = Surface1
            vossurface.ComparisonSurface = Surface2
            vossurface.Style = surstyle.Name
            vossurface.Description = "Volume Surface"

            Dim newid As AcMgd.Common.AcadEntity = CIVDOC.ObjectIdToObject(Cart.Boundary.Id.OldIdPtr)
            Dim TinSur As AeccXLandLib.AeccTinVolumeSurface = CIVDOC.Surfaces.AddTinVolumeSurface(vossurface)
            ' Update makes the new volume surface rebuild from its two source surfaces before it
            ' is returned.
            TinSur.Update()
            Return TinSur
        Catch ex As Exception
            MsgBox(ex.Message & "" & vbLf & "" & ex.StackTrace)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Creates a volume surface named "VSNET" from the base and comparison surface ids, then clips
    ''' it to the cartogram boundary. It returns the surface still open for write, or Nothing after
    ''' showing the error.
    ''' </summary>
    Friend Shared Function CreateNETVolSurface(ByVal Cart As CartogrammClass) As Autodesk.Civil.DatabaseServices.TinVolumeSurface
        'NETEK MÁS PARANCS ALAPJÁN LETREHOZNI A VOLUME SURFACÉT
        Try
            Dim objVolFract As Autodesk.Civil.DatabaseServices.TinVolumeSurface
            Dim IdColl As New ObjectIdCollection
            ' Create returns an ObjectId. GetObject on it needs a running top transaction, which
            ' the caller must already have started.
            objVolFract = Autodesk.Civil.DatabaseServices.TinVolumeSurface.Create("VSNET", Cart.BaseSurface.Id, Cart.CompareSurface.Id).GetObject(OpenMode.ForWrite)

            'Adijuk hozzá a bound-ot:
            IdColl.Add(Cart.BoundaryID)
            ' The boundary is added as an outer boundary with mid-ordinate distance 0.1, and the
            ' final True asks for a non-destructive breakline.
            objVolFract.BoundariesDefinition.AddBoundaries(IdColl, 0.1, Autodesk.Civil.SurfaceBoundaryType.Outer, True)
            Return objVolFract
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return Nothing

    End Function
    ''' <summary>
    ''' GetPoint returns the point in the current UCS, and TransformBy converts it to world
    ''' coordinates. On cancel the Point3d result is its default value, so callers must check res
    ''' rather than the returned point.
    ''' </summary>
    Friend Shared Function PickPointFromDrawing(ByVal ED As Editor, ByRef res As Boolean, ByVal _db As Database) As Point3d
        Dim userpointOptions As New PromptPointOptions(CurrentLanguage.Messages.CommandLine.PickPoint)
        Dim userpointresult As PromptPointResult

        userpointresult = ED.GetPoint(userpointOptions)

        If userpointresult.Status = PromptStatus.OK Then
            res = True
            Return userpointresult.Value.TransformBy(ED.CurrentUserCoordinateSystem)
        Else
            res = False
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Prompts until the user picks an acceptable polyline and returns it as a lightweight
    ''' Polyline. Three-dimensional and 2D polylines are converted into new polylines in _btr, while
    ''' a picked lightweight polyline is returned itself, opened for write. Cancelling the prompt or
    ''' any failure returns Nothing.
    ''' </summary>
    Friend Shared Function PickPLineFromDrawing(ByVal _ed As Editor, ByVal _trans As Transaction, ByVal _btr As BlockTableRecord) As Polyline

        'Pline választás az ablakon belül:
        Dim UserPLineOptions As New PromptEntityOptions(CurrentLanguage.Messages.CommandLine.PickPLine)
        UserPLineOptions.SetRejectMessage(CurrentLanguage.Messages.CommandLine.PickPLineRejectMessage)
        ' The True argument means exact match, so only these three classes are accepted and
        ' derived types are rejected.
        UserPLineOptions.AddAllowedClass(GetType(Polyline), True)
        UserPLineOptions.AddAllowedClass(GetType(Polyline2d), True)
        UserPLineOptions.AddAllowedClass(GetType(Polyline3d), True)

        Dim UserPLineResult As PromptEntityResult

        Do
            UserPLineResult = _ed.GetEntity(UserPLineOptions)
            If UserPLineResult.Status = PromptStatus.OK Then
                Try
                    ' The entity type is taken from its lower-cased full .NET type name and
                    ' compared as a string below.
                    Dim entitytype = CType(_trans.GetObject(UserPLineResult.ObjectId, OpenMode.ForWrite), Entity).GetType.ToString.ToLower
                    Dim _pline As Polyline

                    If entitytype = "autodesk.autocad.databaseservices.polyline3d" Then
                        Dim p3d As Polyline3d = _trans.GetObject(UserPLineResult.ObjectId, OpenMode.ForWrite)
                        _pline = New Polyline

                        Dim vertexId As ObjectId
                        Dim pa3DV As PolylineVertex3d
                        For Each vertexId In p3d
                            pa3DV = _trans.GetObject(vertexId, OpenMode.ForRead)
                            ' Each vertex is inserted at index 0 and Z is dropped, so the copy
                            ' runs in reverse order. Vertices A, B, C become C, B, A.
                            _pline.AddVertexAt(0, New Point2d(pa3DV.Position.X, pa3DV.Position.Y), 0, 0, 0)
                        Next
                        _pline.Closed = p3d.Closed
                        ' The copy is appended through AppendEntity and recorded in
                        ' EntsToDeleteNET, alongside the 2D case.
                        AppendEntity(_pline, _btr, _trans, 7, 0)
                        EntsToDeleteNET.Add(_pline)
                    ElseIf entitytype = "autodesk.autocad.databaseservices.polyline2d" Then
                        ' A 2D polyline is converted with its bulges, into a copy appended and
                        ' listed the same way.
                        _pline = New Polyline
                        _pline.ConvertFrom(_trans.GetObject(UserPLineResult.ObjectId, OpenMode.ForWrite), False)
                        AppendEntity(_pline, _btr, _trans, 7, 0)
                        EntsToDeleteNET.Add(_pline)
                    Else
                        _pline = _trans.GetObject(UserPLineResult.ObjectId, OpenMode.ForWrite)
                    End If
                    ' For an open polyline, answering No re-prompts for another pick. Answering
                    ' Yes sets Closed on the returned polyline, which changes the user's own
                    ' entity when a lightweight polyline was picked.
                    If Not _pline.Closed Then
                        If MsgBox(CurrentLanguage.Messages.CommandLine.PLineNotClosed2, MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question, CurrentLanguage.AppName) = MsgBoxResult.No Then
                            Continue Do
                        Else
                            _pline.Closed = True
                        End If
                    End If
                    Return _pline
                Catch
                    ' Any exception while opening or converting ends the loop, so the method
                    ' returns Nothing with no further prompt.
                    Exit Do
                End Try
            End If
            ' Reached only when the prompt was not OK; a cancel ends the loop.
            Exit Do
        Loop
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the picked angle (radians, from GetAngle) implicitly converted to a string, or the
    ''' literal "err" when the prompt is not OK. Callers must test for "err" before parsing.
    ''' </summary>
    Friend Shared Function PickAngleFromDrawing(ByVal ED As Editor, ByVal Trans As Transaction) As String
        Dim userangleOptions As New PromptAngleOptions(CurrentLanguage.Messages.CommandLine.SelectAngle)
        Dim userangleResult As PromptDoubleResult
        userangleResult = ED.GetAngle(userangleOptions)
        If userangleResult.Status = PromptStatus.OK Then
            Try
                Return userangleResult.Value
            Catch ex As Exception
                MsgBox(ex.Message & "" & vbLf & "" & ex.StackTrace)
            End Try

        End If
        Return "err"
    End Function
    ''' <summary>
    ''' Accepts exactly a Line, a lightweight Polyline, a feature line or an alignment. Cancelling
    ''' returns the null ObjectId.
    ''' </summary>
    Friend Shared Function PickSplitterLine(ByVal ED As Editor, ByVal Trans As Transaction) As ObjectId
        Dim userentityOptions As New PromptEntityOptions(CurrentLanguage.Messages.CommandLine.SelectSplitters)
        userentityOptions.SetRejectMessage(CurrentLanguage.Messages.CommandLine.SelectSplittersReject)
        userentityOptions.AddAllowedClass(GetType(Line), True)
        userentityOptions.AddAllowedClass(GetType(Polyline), True)
        userentityOptions.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.FeatureLine), True)
        userentityOptions.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.Alignment), True)
        Dim userentityResult As PromptEntityResult
        userentityResult = ED.GetEntity(userentityOptions)
        If userentityResult.Status = PromptStatus.OK Then
            Try
                Return userentityResult.ObjectId
            Catch ex As Exception
                MsgBox(ex.Message & "" & vbLf & "" & ex.StackTrace)
            End Try

        End If
        Return Nothing
    End Function
    Friend Shared Function PickSurfaceNameFromDrawing(ByVal ED As Editor, ByVal Trans As Transaction) As String
        Dim usersurfaceOptions As New PromptEntityOptions(CurrentLanguage.Messages.CommandLine.PickSurface)
        usersurfaceOptions.SetRejectMessage(CurrentLanguage.Messages.CommandLine.PickSurfaceRejectMessage)
        ' False turns off exact matching, so any type derived from the Civil Surface class can be
        ' picked.
        usersurfaceOptions.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.Surface), False)
        Dim usersurfaceResult As PromptEntityResult = ED.GetEntity(usersurfaceOptions)
        ' Only the surface name is returned; an empty string means the prompt was cancelled.
        If usersurfaceResult.Status = PromptStatus.OK Then Return DirectCast(Trans.GetObject(usersurfaceResult.ObjectId, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Surface).Name
        Return ""
    End Function
    ''' <summary>
    ''' Decides containment by ray casting. A ray starts at the point and passes through the nearest
    ''' boundary point, and the point is inside when the counted crossings are odd. A point within
    ''' 0.0001 of the boundary counts as outside. For a square from (0,0) to (10,10), point (5,3)
    ''' casts a ray through (5,0) and makes one crossing, so it is inside. Point (15,5) casts a ray
    ''' through (10,5) and (0,5), making two crossings, so it is outside.
    ''' </summary>
    Friend Shared Function IsPointInsideBoundary(ByRef Boundary As Polyline, ByVal Point As Point3d, ByRef btr As Object, ByRef trans As Object) As Boolean
        Dim ptcoll As Point3dCollection = New Point3dCollection
        Dim ptcoll2 As Point3dCollection = New Point3dCollection
        Dim ptcoll3 As Point3dCollection = New Point3dCollection
        Dim ClosestP As Autodesk.AutoCAD.Geometry.Point3d = Nothing
        Dim RayP As Ray = New Ray

        ' The True argument extends the curve, so the nearest point is found on the boundary's
        ' extended geometry.
        ClosestP = Boundary.GetClosestPointTo(Point, True)

        If TwoPoints3dDistance(Point, ClosestP) < 0.0001 Then
            Return False
        End If

        RayP.BasePoint = Point
        RayP.SecondPoint = ClosestP
        ptcoll = New Point3dCollection
        ptcoll = GetIntersectionPointsRayPLine(RayP, Boundary, Intersect.OnBothOperands)

        For Each pt As Point3d In ptcoll
            ' Only intersections that actually lie on the boundary within 0.0001 are kept.
            If TwoPoints3dDistance(pt, Boundary.GetClosestPointTo(pt, True)) < 0.0001 Then
                Dim onvertex As Boolean = False

                ' When the hit is a vertex, the ray may only graze a corner. A chord between the
                ' two neighbouring vertices, wrapping around at the first and last index, is
                ' tested. The hit counts only if the ray also crosses that chord, which tells a
                ' real crossing from a touch.
                For i = 0 To Boundary.NumberOfVertices - 1
                    If TwoPoints3dDistance(pt, Boundary.GetPoint3dAt(i)) < 0.0001 Then
                        onvertex = True
                        Dim pt1, pt2 As Point3d
                        'Ha PT egyezett egy csúccsal
                        Select Case i
                            Case = 0
                                pt1 = Boundary.GetPoint3dAt(Boundary.NumberOfVertices - 1)
                                pt2 = Boundary.GetPoint3dAt(i + 1)
                            Case = Boundary.NumberOfVertices - 1
                                pt1 = Boundary.GetPoint3dAt(i - 1)
                                pt2 = Boundary.GetPoint3dAt(0)
                            Case Else
                                pt1 = Boundary.GetPoint3dAt(i - 1)
                                pt2 = Boundary.GetPoint3dAt(i + 1)
                        End Select
                        Dim pl As Line = New Line(pt1, pt2)
                        If GetIntersectionPointsRayLine(RayP, pl, Intersect.OnBothOperands).Count > 0 Then
                            ptcoll3.Add(pt)
                        End If
                        Exit For
                    End If
                Next
                If Not onvertex Then
                    ptcoll3.Add(pt)
                End If

            End If
        Next

        ' No counted crossings means outside. After that, odd parity means inside and even means
        ' outside.
        If ptcoll3.Count = 0 Then Return False

        If ptcoll3.Count Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' True when the two polylines have at least one intersection point that lies on both.
    ''' </summary>
    Friend Shared Function IsPLinesIntersects(ByVal PLine1 As Polyline, PLine2 As Polyline, ByRef btr As Object, ByRef trans As Object) As Boolean

        Dim ptcoll As Point3dCollection = New Point3dCollection

        'PLINEK METSZÉSE VAN-E
        ptcoll = GetIntersectionPointsPLinePLine(PLine1, PLine2, Intersect.OnBothOperands)
        If ptcoll.Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' The Xline is infinite, so this is true when its line meets any edge of the square polyline.
    ''' </summary>
    Friend Shared Function IsVerticalIntersectSquare(ByVal Vertical As Xline, Square As Polyline, ByRef btr As Object, ByRef trans As Object) As Boolean
        Dim ptcoll As Point3dCollection = New Point3dCollection
        'FÜGGŐLEGES METSZI-E NÉGYSZÖGET?
        ptcoll = GetIntersectionPointsPLineXLine(Vertical, Square, Intersect.OnBothOperands)
        If ptcoll.Count > 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' With atleastone, the method returns True at the first vertex inside. Otherwise it counts the
    ''' vertices inside. WholePLine demands that every vertex is inside, and the default accepts any
    ''' vertex inside.
    ''' </summary>
    Friend Shared Function IsPLineInsideBoundary(ByVal Boundary As Polyline, ByVal PLine As Polyline, ByRef btr As Object, ByRef trans As Object, Optional WholePLine As Boolean = False, Optional atleastone As Boolean = False) As Boolean

        Dim PtInside As Integer = 0
        Dim pt, pttemp1, pttemp2 As Point3d

        If atleastone Then
            For i = 0 To PLine.NumberOfVertices - 1
                If IsPointInsideBoundary(Boundary, PLine.GetPoint3dAt(i), btr, trans) Then
                    Return True
                End If
            Next
        End If

        For i = 0 To PLine.NumberOfVertices - 1
            If IsPointInsideBoundary(Boundary, PLine.GetPoint3dAt(i), btr, trans) Then
                PtInside += 1
            End If
        Next
        If WholePLine Then
            If PtInside < PLine.NumberOfVertices Then
                Return False
            Else
                Return True
            End If
        Else
            'Amikor egy oldal ragad egy X-be (minta)
            If PtInside = 0 Then
                For i = 0 To PLine.NumberOfVertices - 2

                    pttemp1 = PLine.GetPoint3dAt(i)
                    pttemp2 = PLine.GetPoint3dAt(i + 1)
                    pt = New Point3d((pttemp1.X + pttemp2.X) / 2, (pttemp1.Y + pttemp2.Y) / 2, (pttemp1.Z + pttemp2.Z) / 2)

                    If Not IsPointOnPolyline(Boundary, pt, 0.0001) Then
                        If IsPointInsideBoundary(Boundary, pt, btr, trans) Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return PtInside > 0
        End If

    End Function
    ''' <summary>
    ''' Judges containment against the two surfaces rather than a polyline. A vertex counts when
    ''' FindElevationAtXY succeeds on both the base and the comparison surface. A throw from either
    ''' one leaves that vertex uncounted.
    ''' </summary>
    Friend Shared Function IsPLineInsideBoundary2(Cart As CartogrammClass, ByVal PLine As Polyline, ByRef btr As Object, ByRef trans As Object, Optional WholePLine As Boolean = False) As Boolean

        Dim PtInside As Integer
        Dim pt, pttemp1, pttemp2 As Point3d

        For i = 0 To PLine.NumberOfVertices - 1
            Try
                Cart.BaseSurface.FindElevationAtXY(PLine.GetPoint2dAt(i).X, PLine.GetPoint2dAt(i).Y)
                Cart.CompareSurface.FindElevationAtXY(PLine.GetPoint2dAt(i).X, PLine.GetPoint2dAt(i).Y)
                PtInside += 1
            Catch ex As Exception

            End Try
        Next
        If WholePLine Then
            If PtInside = PLine.NumberOfVertices Then               'LESZÜRI A TELJES PLINEOT CSAK HA EGYENLÓ AZ ÖSSZES
                Return True
            Else
                Return False
            End If
        Else
            If PtInside > 0 Then
                Return True                 'ILLETVE LESZÜRI ALKOTÓPONT, ELÉG HA EGY PONT IS BELÜL VAN
            Else
                Return False
            End If
        End If

    End Function
    ''' <summary>
    ''' Counts vertices strictly inside, ignoring those on the boundary within 0.0001. If none are
    ''' inside, it counts edge midpoints, including the closing edge from the last vertex back to
    ''' vertex 0. Any count above zero gives True.
    ''' </summary>
    Friend Shared Function IsPLineInsideBoundary4(ByVal Boundary As Polyline, ByVal PLine As Polyline, ByRef btr As Object, ByRef trans As Object) As Boolean

        Dim PtInside As Integer = 0
        Dim pt1, pt2, pt As Point3d
        For i = 0 To PLine.NumberOfVertices - 1
            pt = PLine.GetPoint3dAt(i)
            If Not IsPointOnPolyline(Boundary, pt, 0.0001) Then
                If IsPointInsideBoundary(Boundary, pt, btr, trans) Then
                    PtInside += 1
                End If
            End If
        Next

        'Amikor egy oldal ragad egy X-be (minta)
        If PtInside = 0 Then        '=> Ha egyetlen SARKA sem ér bele a Boundary-ba!!

            For i = 0 To PLine.NumberOfVertices - 1

                If i < PLine.NumberOfVertices - 1 Then
                    pt1 = PLine.GetPoint3dAt(i)
                    pt2 = PLine.GetPoint3dAt(i + 1)
                Else
                    pt1 = PLine.GetPoint3dAt(i)
                    pt2 = PLine.GetPoint3dAt(0)
                End If

                pt = New Point3d((pt1.X + pt2.X) / 2, (pt1.Y + pt2.Y) / 2, (pt1.Z + pt2.Z) / 2)

                If Not IsPointOnPolyline(Boundary, pt, 0.0001) Then

                    If IsPointInsideBoundary(Boundary, pt, btr, trans) Then
                        PtInside += 1
                    End If
                End If
            Next
        End If

        If PtInside = 0 Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Tests overlap by area. It builds a region from each polyline and subtracts the cell from the
    ''' boundary. For a boundary of area 100, a 10 by 10 cell half over it leaves 50, giving True. A
    ''' disjoint cell leaves 100, giving False. With no return type declared, the function returns
    ''' Object.
    ''' </summary>
    Friend Shared Function isPlineInsideBoundary5(ByVal _boundary As Polyline, ByVal _cell As Polyline, _btr As Object, _trans As Object)
        Dim dboc1 As New DBObjectCollection
        Dim dboc2 As New DBObjectCollection
        Dim dboc3 As New DBObjectCollection
        Dim dboc4 As New DBObjectCollection
        Dim reg2 As New Region
        Dim reg1 As New Region

        'makeket régió:
        dboc1.Add(_boundary)
        dboc2.Add(_cell)
        Try
            ' CreateFromCurves throws when the curves do not form a closed region, and the Catch
            ' then returns False.
            dboc3 = Region.CreateFromCurves(dboc1)   'SOKSZÖG LEGYARTASA A PONTOKBOL
            dboc4 = Region.CreateFromCurves(dboc2)   'SOKSZÖG LEGYARTASA A PONTOKBOL
            Dim reg1a As Region = dboc3(0)
            Dim reg2a As Region = dboc4(0)
            ' BooleanOperation changes reg1a in place, so its Area below is the remainder after
            ' the subtraction.
            reg1a.BooleanOperation(Autodesk.AutoCAD.DatabaseServices.BooleanOperationType.BoolSubtract, reg2a)
            ' The result is True when the cell covers more than 0.001 of the boundary's area.
            If reg1a.Area < _boundary.Area - 0.001 Then
                Return True
            End If

        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Tests every vertex with no early exit, and drops a DBPoint marker into the drawing at each
    ''' vertex found inside the boundary.
    ''' </summary>
    Friend Shared Function IsPLinePointInsideBoundary(ByVal Boundary As Polyline, ByVal PLine As Polyline, ByRef btr As Object, ByRef trans As Object) As Boolean
        Dim HasPointInside As Boolean = False
        For i = 0 To PLine.NumberOfVertices - 1
            If IsPointInsideBoundary(Boundary, PLine.GetPoint3dAt(i), btr, trans) Then
                HasPointInside = True
                AppendEntity(New DBPoint(PLine.GetPoint3dAt(i)), btr, trans)
            End If
        Next
        Return HasPointInside
    End Function
    ''' <summary>
    ''' btr and trans are late-bound, so AppendEntity and AddNewlyCreatedDBObject resolve at
    ''' runtime. The caller must pass a block table record open for write and its active
    ''' transaction. With True, the transaction takes over the new object and commits or aborts it
    ''' with the rest.
    ''' </summary>
    Friend Shared Sub AppendEntity(ByVal Entity As Object, ByRef btr As Object, ByRef trans As Object, Optional ByVal color As Integer = 7, Optional lw As Integer = 0)
        btr.AppendEntity(Entity)
        trans.AddNewlyCreatedDBObject(Entity, True)
    End Sub
    ''' <summary>
    ''' Creates a single-line text with the given value, height, insertion point and colour index,
    ''' and adds it to the drawing the same way AppendEntity does.
    ''' </summary>
    Friend Shared Sub AppendNewText(ByVal _textvalue As String, ByVal _height As Double, ByVal _location As Point3d, ByRef _btr As Object, ByRef _trans As Object, _ColorIndex As Integer)
        Dim _new_text As DBText = New DBText
        _new_text.TextString = _textvalue
        _new_text.Position = _location
        _new_text.ColorIndex = _ColorIndex
        _new_text.Height = _height
        _btr.AppendEntity(_new_text)
        _trans.AddNewlyCreatedDBObject(_new_text, True)
    End Sub
End Class
