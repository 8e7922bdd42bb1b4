' Registers four Civil 3D commands that create, delete, edit and update a cartogram built from two
' surfaces. Each map's settings are stored as a record in the named objects dictionary, keyed by a
' generated ID, and its entities, boundary, surfaces and splitters carry XData holding that ID.
' Every command first resets the shared entity lists, then raises InternalProcess and clears it
' again in a Finally block. Edit and Update find the map from a picked entity's XData and read the
' record back. They delete the old entities in one transaction, then rebuild in a second one and
' draw hatches only after that second commit.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports CartogrammaNET.GeneralClass
Imports CartogrammaNET.XDataClass

''' <summary>
''' Contains only Shared handlers, which AutoCAD runs under the names given in their CommandMethod
''' attributes. They pass state to the rest of the program through fields declared outside this
''' class, such as the EntsToDelete lists, InternalProcess, NewStyleName and CurrentLanguage.
''' </summary>
Public Class MainClass


    ''' <summary>
    ''' Creates a new map. Base objects are committed in a first transaction, then the dialog, ID
    ''' generation, mesh and all record and XData writes share a second transaction. Hatches are
    ''' drawn after that second transaction commits.
    ''' </summary>
    <CommandMethod("C3D_NewCartogram_Create")>
    Public Shared Sub C3D_NewCartogram_Create()

        ' Only the create command makes this check, and it ends the command before any shared
        ' state is touched when the check returns False.
        If CheckAppVersion(False) = False Then Exit Sub

        'Очищення после предыдущей команды.
        EntsToDeleteNET = New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)
        ' Both lists are replaced with fresh empty ones, so entities gathered by an earlier
        ' command run cannot be handled again by this one.
        EntsToDeleteCOM = New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)

        ' InternalProcess stays True for the whole command. The Finally block returns it to False
        ' on every exit, including the early Exit Sub paths and exceptions.
        InternalProcess = True
        Try

        ' Settings are loaded again on each run. The delete command does not do this, because it
        ' only reads stored records.
        Settings.ReadFromFile()

        ' These three stay Nothing until Initialization fills them through its ByRef arguments.
        ' They are used only inside the If block that follows.
        Dim CivilDoc As CivilDocument = Nothing
        Dim Editor As Editor = Nothing

        Dim db As Database = Nothing

        If Initialization(CivilDoc, db, Editor, False) Then

            ' The empty map object is handed to the dialog, which fills its settings.
            ' MeshDefinition, the record writers and drawhatches then all work on this same
            ' instance.
            Dim NewCart As New CartogrammClass

            ' The base objects are committed in their own transaction before the dialog opens.
            ' They therefore stay in the drawing even when the later transaction is abandoned by
            ' the no-surfaces exit.
            Using TR = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction

                'Создает DictionaryRecord с объектами используемыми при создании карты.
                CreateCartBaseObjects(db, TR)

                ' This commit ends the first transaction. Objects opened in it must not be used in
                ' the next one.
                TR.Commit()

            End Using

            'Диалог создания карты
            '-----------------------------------------------------------------------------
            Dim InProgressDialog As New StatusDialog
            ' The title is set from the language loaded before this command. CurrentLanguage is
            ' rebuilt only further down.
            InProgressDialog.Text = CurrentLanguage.AppName

            Using TR = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction
                ' The current space is opened for write so the dialog can add entities to it
                ' inside the same transaction that is committed below.
                Dim BTR As BlockTableRecord = TR.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)

                ' Открываем диалог создания каты
                Dim CartDialog As New CartogrammaDialog
                ' The language object is created against the dialog instance, so its texts are
                ' applied to that form before it is shown.
                CurrentLanguage = New LanguageClass(CartDialog, Nothing, Nothing)

                ' The dialog works inside this open transaction and current-space record rather
                ' than starting its own, so everything it adds is committed or discarded together
                ' with the map.
                CartDialog.Transaction = TR
                CartDialog.BTR = BTR

                CartDialog.CivilDoc = CivilDoc

                CartDialog.Cartogramm = NewCart

                ' Both hatch name boxes start with the same default name. The user can change them
                ' in the dialog.
                CartDialog.TB_HatchCut_Name.Text = NameHatchDefault
                CartDialog.TB_HatchFill_Name.Text = NameHatchDefault

                CartDialog.DB = db

                'Full list of surfaces in the drawing
                GetAllSurfaces(TR, CivilDoc, CartDialog.CB_SurfaceEG)
                ' Both combo boxes are filled by the same routine, but only the existing-ground
                ' box is checked for being empty below.
                GetAllSurfaces(TR, CivilDoc, CartDialog.CB_SurfaceFG)

                If CartDialog.CB_SurfaceEG.Items.Count = 0 Then
                    ' Leaving here disposes the transaction without Commit, so nothing done in
                    ' this second transaction is kept. InternalProcess is still reset by Finally.
                    MsgBox(CurrentLanguage.Messages.NoSurfaces, vbOKOnly + vbExclamation, CurrentLanguage.AppName)
                    Exit Sub
                End If

                ' On cancel the If body is skipped, but the transaction is still committed at the
                ' end of the Using block.
                If CartDialog.ShowDialog = DialogResult.OK Then

                    ' The status window is shown modeless so that MeshDefinition can report
                    ' progress through it while the command keeps running.
                    Application.ShowModelessDialog(InProgressDialog)


                    ' The name is built from the day, month, year, hour, minute and second with no
                    ' zero padding. For example, day 1 of month 12 and day 11 of month 2 both
                    ' begin with "112". It is set before MeshDefinition runs.
                    NewStyleName = Now.Day.ToString & Month(Now).ToString & Year(Now).ToString & Hour(Now).ToString & Minute(Now).ToString & Second(Now).ToString

                    'Generate ID for new cartogramm
                    NewCart.ID = CartIDGenerate(TR)

                    'Mesh creation and write NewCart to Nod
                    MeshDefinition(db, TR, NewCart, InProgressDialog, CivilDoc)

                    'Write Dictionary data about NewCart
                    WriteCartIDToNOD(TR, NewCart.GetStringDataForNOD(), CivilDoc)

                    'Append Xdata about boundary polyline for NewCart
                    AppendBNDRToEntity(NewCart, TR, XDataKeyBndrOriginal)

                    'Write XData to EntTr for Splitters
                    UpdateSplitterXData(NewCart, TR)

                End If

                ' Everything written since the dialog becomes permanent here, including any
                ' entities the dialog itself added.
                TR.Commit()
            End Using

            ' Hatches are drawn only after the commit, from the committed map object, and outside
            ' any transaction opened in this method.
            drawhatches(NewCart)

            ' The status window is closed last, after hatch drawing. On the early exit above it is
            ' never shown.
            InProgressDialog.Close()

            ' The flag is cleared here as well as in Finally, so it is already False before the
            ' Finally block runs.
            InternalProcess = False

        End If
        Finally
            InternalProcess = False
        End Try

    End Sub


#Region "Delete Cartogramm"

    ''' <summary>
    ''' Removes a whole map, starting from any one of its tagged entities. The map's record is read
    ''' first so that its entities, boundary and surfaces can be found. Then the entities, the
    ''' dictionary record and the ID tags on the boundary and surfaces are removed in a single
    ''' transaction.
    ''' </summary>
    <CommandMethod("C3D_NewCartogram_Delete")>
    Public Shared Sub C3D_NewCartogram_Delete()

        'Очищення после предыдущей команды.
        EntsToDeleteNET = New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)
        EntsToDeleteCOM = New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)

        InternalProcess = True
        Try


        Dim civdoc As CivilDocument = Nothing
        Dim SelEnt As Autodesk.AutoCAD.DatabaseServices.Entity
        Dim cEd As Editor = Nothing
        Dim acDB As Database = Nothing
        ' Starts as an empty map. It is replaced by the stored record only in the Select Case
        ' branches, and the cleanup calls after the Select use whatever R holds at that point.
        Dim R As CartogrammClass = New CartogrammClass

        Dim Filterlst(0) As TypedValue
        Dim SelectECO As New PromptEntityOptions(CurrentLanguage.Messages.CommandLine.SelectCartEntForDelete)
        Dim XDataEntity As List(Of String)

        SelectECO.AllowNone = False
        SelectECO.SetRejectMessage(CurrentLanguage.Messages.SelectedEntNotCart)
        ' Passing True for the second argument accepts only these exact classes. Other entities
        ' are rejected at the prompt, and the prompt shows the reject message.
        SelectECO.AddAllowedClass(GetType(BlockReference), True)
        SelectECO.AddAllowedClass(GetType(DBText), True)
        SelectECO.AddAllowedClass(GetType(Circle), True)
        SelectECO.AddAllowedClass(GetType(Hatch), True)
        SelectECO.AddAllowedClass(GetType(Polyline), True)
        SelectECO.AddAllowedClass(GetType(Autodesk.AutoCAD.DatabaseServices.Table), True)

        ' Unlike Create and Edit, this command does not create base objects or read settings. It
        ' works only with what is already stored.
        If Initialization(civdoc, acDB, cEd, False) Then

            Using TR = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction

                ' The prompt runs inside the open transaction, so the picked entity is opened in
                ' that same transaction.
                Dim SEntRes As PromptEntityResult = cEd.GetEntity(SelectECO)

                If SEntRes.Status = PromptStatus.OK Then
                    ' The picked point is compared with a default Point3d. A selection that leaves
                    ' it at that default value ends the command without any change.
                    If SEntRes.PickedPoint <> Nothing Then
                        ' The entity is opened for write because DeleteEntities may erase it along
                        ' with the rest of the map.
                        SelEnt = CType(SEntRes.ObjectId.GetObject(OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.Entity)

                        ' Entities without the map's XData key never reach the record lookup.
                        ' Instead the user gets a message and the command ends.
                        If IsEntityHasXKey(SelEnt, TR) Then
                            XDataEntity = New List(Of String)
                            ' The first XData string is used as the map ID in every call below.
                            ' This list is not checked for being empty before it is indexed.
                            XDataEntity = GetEntityXDataValue(SelEnt, TR)
                            ' The branch is chosen by the full lowercased type name. For example,
                            ' a Polyline gives "autodesk.autocad.databaseservices.polyline", which
                            ' matches the polyline case.
                            Select Case SelEnt.GetType.ToString.ToLower

                                Case "autodesk.autocad.databaseservices.hatch"
                                    'если selEnt примитив Hatch 
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)
                                    ' The map must be read from the dictionary before its record
                                    ' is deleted below, because R supplies the boundary and both
                                    ' surfaces whose tags are cleared next.
                                    GeneralClass.DeleteEntities(cEd, TR, R)

                                Case "autodesk.autocad.databaseservices.dbtext"
                                    'если selEnt примитив текст
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)
                                    GeneralClass.DeleteEntities(cEd, TR, R)

                                Case "autodesk.autocad.databaseservices.circle"
                                    'если selEnt символ Circle
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)
                                    GeneralClass.DeleteEntities(cEd, TR, R)

                                Case "autodesk.autocad.databaseservices.polyline"
                                    'если selEnt это Polyline
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)
                                    GeneralClass.DeleteEntities(cEd, TR, R)

                                Case "autodesk.autocad.databaseservices.table"
                                    'если selEnt это таблица
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)
                                    GeneralClass.DeleteEntities(cEd, TR, R)

                                Case "autodesk.autocad.databaseservices.blockreference"
                                    'если selEnt это блок
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)
                                    GeneralClass.DeleteEntities(cEd, TR, R)

                                Case Else
                                    'Если selEnt неподдерживаемый примитив 
                                    TR.Commit()
                                    Exit Sub

                            End Select

                            'Удалить информацию о границе и карте в словаре именованных объектов
                            DeleteCartIDFromNOD(TR, XDataEntity(0), civdoc)

                            ' The map ID is removed from the boundary under the boundary key and
                            ' from both surfaces under the general key. This matches the keys used
                            ' when the map was written.
                            DeleteCartIDFromBoundary(R.BoundaryOriginal, XDataEntity(0), TR, XDataKeyBndrOriginal)
                            DeleteCartIDFromSurf(R.BaseSurface, XDataEntity(0), TR, XDataKey)
                            ' Both the base surface and the compare surface carry the map ID, so
                            ' each one is cleaned separately.
                            DeleteCartIDFromSurf(R.CompareSurface, XDataEntity(0), TR, XDataKey)

                            'Write XData to EntTr for Splitters
                            UpdateSplitterXData(R, TR)

                        Else
                            'если Selected entity не примитив карты
                            MsgBox(CurrentLanguage.Messages.SelectedEntNotCart, vbOKOnly + vbExclamation)
                            ' Leaving here disposes the transaction without Commit, so nothing is
                            ' changed.
                            Exit Sub
                        End If
                    Else
                        'Если не выбран объект 
                        Exit Sub
                    End If
                Else
                    'Selected Cancel or nothing
                    Exit Sub


                End If

                ' Commits the erasures and all the record and XData removals together.
                TR.Commit()

            End Using

            InternalProcess = False

        End If
        Finally
            InternalProcess = False
        End Try

    End Sub

#End Region

#Region "Edit Cartogramm"

    ''' <summary>
    ''' Edits an existing map. The first transaction reads the stored record, shows the dialog
    ''' pre-filled with it, and on OK deletes the old entities and clears the boundary XData. A
    ''' second transaction then reopens the boundary and splitters and rebuilds the map with the
    ''' edited settings.
    ''' </summary>
    <CommandMethod("C3D_NewCartogram_Edit")>
    Public Shared Sub C3D_NewCartogram_Edit()

        'Очищення после предыдущей команды.
        EntsToDeleteNET = New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)
        EntsToDeleteCOM = New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)

        InternalProcess = True
        Try

        Settings.ReadFromFile()


        Dim civdoc As CivilDocument = Nothing
        Dim SelEnt As Autodesk.AutoCAD.DatabaseServices.Entity
        Dim cEd As Editor = Nothing
        Dim acDB As Database = Nothing
        Dim R As New CartogrammClass

        Dim Filterlst(0) As TypedValue
        Dim SelectECO As New PromptEntityOptions(CurrentLanguage.Messages.CommandLine.SelectCartEntForEdit)
        Dim XDataEntity As List(Of String)

        SelectECO.AllowNone = False
        SelectECO.SetRejectMessage(CurrentLanguage.Messages.SelectedEntNotCart)
        SelectECO.AddAllowedClass(GetType(BlockReference), True)
        SelectECO.AddAllowedClass(GetType(DBText), True)
        SelectECO.AddAllowedClass(GetType(Circle), True)
        SelectECO.AddAllowedClass(GetType(Hatch), True)
        SelectECO.AddAllowedClass(GetType(Polyline), True)
        SelectECO.AddAllowedClass(GetType(Autodesk.AutoCAD.DatabaseServices.Table), True)


        If Initialization(civdoc, acDB, cEd, False) Then

            ' Base objects are created and committed first, as in Create, so they exist before the
            ' old map is removed and rebuilt.
            Using TR = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction

                'Создает DictionaryRecord с объектами используемыми при создании карты.
                CreateCartBaseObjects(acDB, TR)

                TR.Commit()

            End Using

            Using TR = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction

                ' The current space is taken from the active document's database, not from acDB.
                Dim BTR As BlockTableRecord = TR.GetObject(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.CurrentSpaceId, OpenMode.ForWrite)
                Dim SEntRes As PromptEntityResult = cEd.GetEntity(SelectECO)

                If SEntRes.Status = PromptStatus.OK Then
                    If SEntRes.PickedPoint <> Nothing Then
                        SelEnt = CType(SEntRes.ObjectId.GetObject(OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.Entity)

                        If IsEntityHasXKey(SelEnt, TR) Then
                            XDataEntity = New List(Of String)
                            ' The general XData key is tried first. When it yields nothing, the
                            ' boundary key is read instead, so picking the boundary polyline also
                            ' finds the map.
                            XDataEntity = GetEntityXDataValue(SelEnt, TR)
                            If XDataEntity.Count = 0 Then
                                XDataEntity = GetEntityXDataValueBNDR(SelEnt, TR)
                            End If
                            ' Leaving here, when neither key yields a value, disposes the
                            ' transaction without Commit. The base objects committed earlier
                            ' remain.
                            If XDataEntity.Count = 0 Then
                                Exit Sub
                            End If
                            Select Case SelEnt.GetType.ToString.ToLower

                                Case "autodesk.autocad.databaseservices.hatch"
                                    'если selEnt примитив Hatch
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)

                                Case "autodesk.autocad.databaseservices.dbtext"
                                    'если selEnt примитив текст
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)

                                Case "autodesk.autocad.databaseservices.circle"
                                    'если selEnt символ Circle
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)

                                ' Polylines and tables share one branch. Every supported type
                                ' reads the same record by the same ID.
                                Case "autodesk.autocad.databaseservices.polyline", "autodesk.autocad.databaseservices.table"
                                    'если selEnt это Polyline
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)

                                Case "autodesk.autocad.databaseservices.blockreference"
                                    'если selEnt это блок
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)

                                Case Else
                                    'Если selEnt неподдерживаемый примитив
                                    cEd.WriteMessage(vbLf & CurrentLanguage.Messages.SelectedEntNotCart)
                                    Exit Sub
                            End Select

                            ' The dialog, the deletion and the rebuild run only when the record
                            ' read back has an ID.
                            If R.ID <> "" Then

                                Dim CartDialog As New CartogrammaDialog()

                                'Get current language
                                CurrentLanguage = New LanguageClass(CartDialog, Nothing, Nothing)

                                CartDialog.Transaction = TR
                                CartDialog.BTR = BTR

                                CartDialog.CivilDoc = civdoc

                                ' The dialog edits the record read from the dictionary, not a new
                                ' object, and hands it back through the Cartogramm property.
                                CartDialog.Cartogramm = R

                                CartDialog.DB = acDB

                                GetAllSurfaces(TR, civdoc, CartDialog.CB_SurfaceEG)
                                GetAllSurfaces(TR, civdoc, CartDialog.CB_SurfaceFG)

                                If CartDialog.CB_SurfaceEG.Items.Count = 0 Then
                                    MsgBox(CurrentLanguage.Messages.NoSurfaces, vbOKOnly + vbExclamation, CurrentLanguage.AppName)
                                    Exit Sub
                                End If

                                ' Selecting by name works only if the stored surface name is among
                                ' the items just loaded. Otherwise the selection does not change.
                                CartDialog.CB_SurfaceEG.SelectedItem = R.BaseSurface.Name
                                CartDialog.CB_SurfaceFG.SelectedItem = R.CompareSurface.Name

                                ' The angle is stored in radians and shown in degrees. For
                                ' example, a stored angle of π/4 is shown as 45.
                                CartDialog.TB_Angle.Text = CStr(R.Angle * 180 / Math.PI)
                                CartDialog.TB_SquareSize.Text = CStr(R.SquareSize)
                                ' The stored calculation method is used directly as the combo box
                                ' index, so its value must be a valid item position.
                                CartDialog.CB_CalcMeth.SelectedIndex = R.CalcMeth
                                CartDialog.Label_BoundaryNotSelected.Text = CurrentLanguage.Messages.Selected
                                Dim PointGlobal As Point3d = R.OriginPoint
                                ' The origin is stored in world coordinates. Applying the inverse
                                ' of the current UCS matrix converts it to the user's current
                                ' coordinates for display.
                                Dim Pointed = PointGlobal.TransformBy(cEd.CurrentUserCoordinateSystem.Inverse)

                                ' Shows the point with two decimals. For example, X = 12.5 and Y =
                                ' 3 appear as "(12.50, 3.00)".
                                CartDialog.Label_StartPointNotSelected.Text = "(" & Format(Pointed.X, "0.00") & ", " & Format(Pointed.Y, "0.00") & ")"

                                CartDialog.TB_HatchFill_Name.Text = R.HatchFill.Name
                                CartDialog.TB_HatchCut_Name.Text = R.HatchCut.Name
                                ' Each colour component passed to FromArgb must be within 0 to
                                ' 255, otherwise the call throws an ArgumentException.
                                CartDialog.Label_HatchFill_Color.BackColor = System.Drawing.Color.FromArgb(R.HatchFill.Color_R, R.HatchFill.Color_G, R.HatchFill.Color_B)
                                CartDialog.Label_HatchCut_Color.BackColor = System.Drawing.Color.FromArgb(R.HatchCut.Color_R, R.HatchCut.Color_G, R.HatchCut.Color_B)

                                CartDialog.ChB_HatchCut.Checked = R.HatchCut.Enabled
                                CartDialog.ChB_HatchFill.Checked = R.HatchFill.Enabled
                                CartDialog.ChB_BoundaryPointsTable.Checked = R.BorderPointsTable
                                CartDialog.chb_autoupdate.Checked = R.AutoUpdate


                                If CartDialog.ShowDialog = DialogResult.OK Then

                                    ' The map is taken back from the dialog, so the rebuild below
                                    ' uses the edited settings.
                                    R = CartDialog.Cartogramm

                                    'Create name for a new style
                                    NewStyleName = Now.Day.ToString & Month(Now).ToString & Year(Now).ToString & Hour(Now).ToString & Minute(Now).ToString & Second(Now).ToString

                                    ' The old map's entities are removed before the rebuild, so
                                    ' old and new entities never exist together in the drawing.
                                    DeleteEntities(cEd, TR, R)

                                    'Clear boundary XData
                                    ClearXDataBoundary(R.ID, TR)

                                Else
                                    ' Cancelling disposes the transaction without Commit, so the
                                    ' stored map is not changed.
                                    Exit Sub
                                End If

                            Else
                                ' No record has this ID: there is no map to edit.
                                Exit Sub
                            End If
                        Else
                            cEd.WriteMessage(vbLf & CurrentLanguage.Messages.SelectedEntNotCart)
                            Exit Sub
                        End If

                    Else
                        'Если не выбран объект
                        Exit Sub
                    End If
                Else
                    'Selected Cancel or nothing
                    Exit Sub

                End If

                ' The deletion and the cleared boundary XData are committed here, before any
                ' rebuilding starts.
                TR.Commit()

            End Using

            ' The status window is created only after the old map is gone. It is shown just before
            ' MeshDefinition starts.
            Dim InProgressDialog As New StatusDialog
            InProgressDialog.Text = CurrentLanguage.AppName

            Using TransAct = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction

                'Отрисовка гонтовой линии
                If R.BoundaryID <> Nothing Then
                    ' The boundary is reopened by ID because objects opened in the committed
                    ' transaction must not be used in this new one. The same object is also set as
                    ' the original boundary.
                    R.Boundary = TransAct.GetObject(R.BoundaryID, OpenMode.ForWrite)
                    R.BoundaryOriginal = R.Boundary
                    ' When the map has no boundary ID, WithOutBoundary is set to True. This flag
                    ' tells the rebuild whether a boundary object is available.
                    R.WithOutBoundary = False
                Else
                    R.WithOutBoundary = True
                End If

                ' Each splitter list is rebuilt in two passes. The IDs are collected first, then
                ' every object is reopened for write in TransAct, so the lists hold objects that
                ' are valid in this transaction.
                Dim IdCol As List(Of ObjectId)

                IdCol = New List(Of ObjectId)

                For t As Integer = 0 To R.Splitters.Alignments.Count - 1
                    IdCol.Add(R.Splitters.Alignments(t).Id)
                Next

                ' Replacing the list, rather than clearing it, leaves IdCol as the only source for
                ' the reopened alignments.
                R.Splitters.Alignments = New List(Of Alignment)

                For t As Integer = 0 To IdCol.Count - 1
                    R.Splitters.Alignments.Add(TransAct.GetObject(IdCol(t), OpenMode.ForWrite))
                Next

                IdCol = New List(Of ObjectId)

                For t As Integer = 0 To R.Splitters.FeatureLines.Count - 1
                    IdCol.Add(R.Splitters.FeatureLines(t).Id)
                Next

                ' Feature lines are reopened by the same collect-then-reopen pattern as the
                ' alignments.
                R.Splitters.FeatureLines = New List(Of FeatureLine)

                For t As Integer = 0 To IdCol.Count - 1
                    R.Splitters.FeatureLines.Add(TransAct.GetObject(IdCol(t), OpenMode.ForWrite))
                Next

                IdCol = New List(Of ObjectId)

                For t As Integer = 0 To R.Splitters.Lines.Count - 1
                    IdCol.Add(R.Splitters.Lines(t).Id)
                Next

                ' The same pattern applies to the Line splitters. An empty list simply stays
                ' empty.
                R.Splitters.Lines = New List(Of Line)

                For t As Integer = 0 To IdCol.Count - 1
                    R.Splitters.Lines.Add(TransAct.GetObject(IdCol(t), OpenMode.ForWrite))
                Next

                IdCol = New List(Of ObjectId)

                For t As Integer = 0 To R.Splitters.Polylines.Count - 1
                    IdCol.Add(R.Splitters.Polylines(t).Id)
                Next

                ' Polyline splitters are reopened last. After this step every splitter list in R
                ' belongs to TransAct.
                R.Splitters.Polylines = New List(Of Polyline)

                For t As Integer = 0 To IdCol.Count - 1
                    R.Splitters.Polylines.Add(TransAct.GetObject(IdCol(t), OpenMode.ForWrite))
                Next

                Application.ShowModelessDialog(InProgressDialog)

                ' The style name is rebuilt from the current time again right before the mesh
                ' build, so it reflects the time of the rebuild.
                NewStyleName = Now.Day.ToString & Month(Now).ToString & Year(Now).ToString & Hour(Now).ToString & Minute(Now).ToString & Second(Now).ToString

                'Mesh and hatch creation and write R to Nod
                MeshDefinition(acDB, TransAct, R, InProgressDialog, civdoc)

                'Write Dictionary data about NewCart
                WriteCartIDToNOD(TransAct, R.GetStringDataForNOD(), civdoc)

                'Append Xdata about boundary polyline for NewCart
                AppendBNDRToEntity(R, TransAct, XDataKeyBndrOriginal)

                'Write XData to EntTr for Splitters
                UpdateSplitterXData(R, TransAct)

                ' Commits the rebuilt map. The hatches below are drawn from the committed R.
                TransAct.Commit()

            End Using

            drawhatches(R)

            InternalProcess = False
            InProgressDialog.Close()

        End If
        Finally
            InternalProcess = False
        End Try

    End Sub

#End Region

#Region "Update Cartogramm"

    ''' <summary>
    ''' Rebuilds a map with its stored settings and no dialog. Otherwise it follows the same steps
    ''' as Edit: find the record through the picked entity's XData, delete the old entities, then
    ''' reopen the boundary and splitters and rebuild in a second transaction.
    ''' </summary>
    <CommandMethod("C3D_NewCartogram_Update")>
    Public Shared Sub C3D_NewCartogram_Update()

        'Очищення после предыдущей команды.
        EntsToDeleteNET = New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)
        EntsToDeleteCOM = New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)

        InternalProcess = True
        Try

        Settings.ReadFromFile()


        Dim civdoc As CivilDocument = Nothing
        Dim SelEnt As Autodesk.AutoCAD.DatabaseServices.Entity
        Dim cEd As Editor = Nothing
        Dim acDB As Database = Nothing
        Dim R As New CartogrammClass

        Dim Filterlst(0) As TypedValue
        Dim SelectECO As New PromptEntityOptions(CurrentLanguage.Messages.CommandLine.SelectCartEntForEdit)
        Dim XDataEntity As List(Of String)

        SelectECO.AllowNone = False
        SelectECO.SetRejectMessage(CurrentLanguage.Messages.SelectedEntNotCart)
        SelectECO.AddAllowedClass(GetType(BlockReference), True)
        SelectECO.AddAllowedClass(GetType(DBText), True)
        SelectECO.AddAllowedClass(GetType(Circle), True)
        SelectECO.AddAllowedClass(GetType(Hatch), True)
        SelectECO.AddAllowedClass(GetType(Polyline), True)
        SelectECO.AddAllowedClass(GetType(Autodesk.AutoCAD.DatabaseServices.Table), True)


        If Initialization(civdoc, acDB, cEd, False) Then

            ' Base objects are committed before the lookup, as in Create and Edit.
            Using TR = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction

                'Создает DictionaryRecord с объектами используемыми при создании карты.
                CreateCartBaseObjects(acDB, TR)

                TR.Commit()

            End Using

            Using TR = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction

                Dim BTR As BlockTableRecord = TR.GetObject(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.CurrentSpaceId, OpenMode.ForWrite)
                Dim SEntRes As PromptEntityResult = cEd.GetEntity(SelectECO)

                If SEntRes.Status = PromptStatus.OK Then
                    If SEntRes.PickedPoint <> Nothing Then
                        SelEnt = CType(SEntRes.ObjectId.GetObject(OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.Entity)

                        If IsEntityHasXKey(SelEnt, TR) Then
                            XDataEntity = New List(Of String)
                            XDataEntity = GetEntityXDataValue(SelEnt, TR)
                            If XDataEntity.Count = 0 Then
                                ' As in Edit, the boundary key is the fallback when the general
                                ' key yields no value.
                                XDataEntity = GetEntityXDataValueBNDR(SelEnt, TR)
                            End If
                            If XDataEntity.Count = 0 Then
                                Exit Sub
                            End If
                            Select Case SelEnt.GetType.ToString.ToLower

                                Case "autodesk.autocad.databaseservices.hatch"
                                    'если selEnt примитив Hatch
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)

                                Case "autodesk.autocad.databaseservices.dbtext"
                                    'если selEnt примитив текст
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)

                                Case "autodesk.autocad.databaseservices.circle"
                                    'если selEnt символ Circle
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)

                                Case "autodesk.autocad.databaseservices.polyline", "autodesk.autocad.databaseservices.table"
                                    'если selEnt это Polyline
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)

                                Case "autodesk.autocad.databaseservices.blockreference"
                                    'если selEnt это блок
                                    R = ReadCartFromNOD(TR, XDataEntity(0), civdoc)

                                Case Else
                                    'Если selEnt неподдерживаемый примитив
                                    cEd.WriteMessage(vbLf & CurrentLanguage.Messages.SelectedEntNotCart)
                                    Exit Sub
                            End Select

                            ' An empty ID means no stored record matched, so the command ends
                            ' without deleting anything.
                            If R.ID <> "" Then

                                ' The name is also built here from the time fields, before the old
                                ' entities are deleted. It is rebuilt again before MeshDefinition.
                                NewStyleName = Now.Day.ToString & Month(Now).ToString & Year(Now).ToString & Hour(Now).ToString & Minute(Now).ToString & Second(Now).ToString

                                ' The old entities are deleted and the boundary XData is cleared
                                ' before commit. The rebuild in the next transaction writes both
                                ' again.
                                DeleteEntities(cEd, TR, R)

                                'Clear boundary XData
                                ClearXDataBoundary(R.ID, TR)
                            Else
                                Exit Sub
                            End If

                        Else
                            cEd.WriteMessage(vbLf & CurrentLanguage.Messages.SelectedEntNotCart)
                            Exit Sub
                        End If

                    Else
                        'Если не выбран объект
                        Exit Sub
                    End If
                Else
                    'Selected Cancel or nothing
                    Exit Sub
                End If

                ' Once this commit is done, the old map is gone even if the rebuild below fails.
                TR.Commit()

            End Using

            Dim InProgressDialog As New StatusDialog
            InProgressDialog.Text = CurrentLanguage.AppName

            Using TransAct = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction

                'Отрисовка гонтовой линии
                If R.BoundaryID <> Nothing Then
                    ' The boundary is reopened in the new transaction, and WithOutBoundary is set
                    ' from whether a boundary ID is stored.
                    R.Boundary = TransAct.GetObject(R.BoundaryID, OpenMode.ForWrite)
                    R.BoundaryOriginal = R.Boundary
                    R.WithOutBoundary = False
                Else
                    R.WithOutBoundary = True
                End If

                Dim IdCol As List(Of ObjectId)

                IdCol = New List(Of ObjectId)

                ' The splitters are reopened in TransAct by ID, one collect-then-reopen pass for
                ' each of the four lists.
                For t As Integer = 0 To R.Splitters.Alignments.Count - 1
                    IdCol.Add(R.Splitters.Alignments(t).Id)
                Next

                R.Splitters.Alignments = New List(Of Alignment)

                For t As Integer = 0 To IdCol.Count - 1
                    R.Splitters.Alignments.Add(TransAct.GetObject(IdCol(t), OpenMode.ForWrite))
                Next

                IdCol = New List(Of ObjectId)

                For t As Integer = 0 To R.Splitters.FeatureLines.Count - 1
                    IdCol.Add(R.Splitters.FeatureLines(t).Id)
                Next

                R.Splitters.FeatureLines = New List(Of FeatureLine)

                For t As Integer = 0 To IdCol.Count - 1
                    R.Splitters.FeatureLines.Add(TransAct.GetObject(IdCol(t), OpenMode.ForWrite))
                Next

                IdCol = New List(Of ObjectId)

                For t As Integer = 0 To R.Splitters.Lines.Count - 1
                    IdCol.Add(R.Splitters.Lines(t).Id)
                Next

                R.Splitters.Lines = New List(Of Line)

                For t As Integer = 0 To IdCol.Count - 1
                    R.Splitters.Lines.Add(TransAct.GetObject(IdCol(t), OpenMode.ForWrite))
                Next

                IdCol = New List(Of ObjectId)

                For t As Integer = 0 To R.Splitters.Polylines.Count - 1
                    IdCol.Add(R.Splitters.Polylines(t).Id)
                Next

                R.Splitters.Polylines = New List(Of Polyline)

                For t As Integer = 0 To IdCol.Count - 1
                    R.Splitters.Polylines.Add(TransAct.GetObject(IdCol(t), OpenMode.ForWrite))
                Next

                Application.ShowModelessDialog(InProgressDialog)

                NewStyleName = Now.Day.ToString & Month(Now).ToString & Year(Now).ToString & Hour(Now).ToString & Minute(Now).ToString & Second(Now).ToString

                'Mesh creation and write NewCart to Nod
                MeshDefinition(acDB, TransAct, R, InProgressDialog, civdoc)

                'Write Dictionary data about NewCart
                WriteCartIDToNOD(TransAct, R.GetStringDataForNOD(), civdoc)

                'Append Xdata about boundary polyline for NewCart
                AppendBNDRToEntity(R, TransAct, XDataKeyBndrOriginal)

                'Write XData to EntTr for Splitters
                UpdateSplitterXData(R, TransAct)

                ' Commits the rebuilt map, its record and its XData together. drawhatches runs
                ' after this commit.
                TransAct.Commit()

            End Using

            drawhatches(R)

            InternalProcess = False
            ' The status window is closed after the flag is cleared and after hatch drawing has
            ' finished.
            InProgressDialog.Close()

        End If
        Finally
            InternalProcess = False
        End Try

    End Sub

#End Region

End Class
