' An AutoCAD/Civil 3D extension that adds a ribbon tab with three cartogram command buttons and
' keeps cartograms in step with edited polylines and surfaces. Initialize sets the language,
' builds the ribbon, and subscribes to document creation and activation; those handlers record the
' active document in XRDocuments and call InitEvents, which attaches Reactor_ObjectModified to
' every open database. When a linked polyline or surface changes, the reactor reads cartogram ids
' from its XData and loads each cartogram from the named object dictionary. It calls
' GeneralClass.DeleteEntities in one transaction, then MeshDefinition and WriteCartIDToNOD in a
' second, and finally draws hatches, using the shared InternalProcess flag to block re-entry.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.Civil.Settings
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Autodesk.Windows

Public Class ImplementClass
    Implements IExtensionApplication

    Friend p_id As ObjectId
    Public g_DocumentManager As DocumentCollection
    ''' <summary>
    ''' Holds the database of the last document visited by InitEvents, and Terminate detaches
    ''' ObjectModified from this one database.
    ''' </summary>
    Public g_Datebase As Database
    Public g_Document As Document
    ''' <summary>
    ''' Tracks documents by window handle and name; it is filled by the document event handlers and
    ''' emptied when no documents remain open.
    ''' </summary>
    Friend XRDocuments As New XRDocumentsCollectionClass

    ''' <summary>
    ''' The tab, panel and panel source are kept as fields so that the later Create methods attach
    ''' to the same objects: the tab must exist before the panel, and R_SourcePanel must be set
    ''' before any button is added to it.
    ''' </summary>
    Public R_Tab As New Autodesk.Windows.RibbonTab
    Public R_Panel As New Autodesk.Windows.RibbonPanel
    Public R_SourcePanel As Autodesk.Windows.RibbonPanelSource


    ''' <summary>
    ''' Initialize the extension.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize


        ' CurrentLanguage must be assigned before the ribbon methods run, because they read every
        ' caption from it; the three dialog references are passed in as Nothing.
        Dim TempC As CartogrammaDialog = Nothing
        Dim TempS As SettingsDialog = Nothing
        Dim TempSL As SplitterLinesDialog = Nothing
        CurrentLanguage = New LanguageClass(TempC, TempS, TempSL)
        ' The ribbon is built only when the program has one.
        If ComponentManager.Ribbon IsNot Nothing Then RibbonTabCreate() : RibbonPanelCreate() : RibbonButton1Create() : RibbonButton2Create() : RibbonButton3Create()


        ' The document events make sure that databases of documents opened after loading also get
        ' the ObjectModified handler, and InitEvents covers the documents already open.
        g_DocumentManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        AddHandler g_DocumentManager.DocumentCreated, AddressOf DocumentManager_DocumentCreated
        AddHandler g_DocumentManager.DocumentActivated, AddressOf DocumentManager_DocumentActivated
        InitEvents()

    End Sub


    ''' <summary>
    ''' Terminate the extension.
    ''' </summary>
    Public Sub Terminate() Implements IExtensionApplication.Terminate
        RemoveHandler g_Datebase.ObjectModified, AddressOf Reactor_ObjectModified
        RemoveHandler g_DocumentManager.DocumentCreated, AddressOf DocumentManager_DocumentCreated
        RemoveHandler g_DocumentManager.DocumentActivated, AddressOf DocumentManager_DocumentActivated

    End Sub

    ''' <summary>
    ''' Create the Ribbon Tab.
    ''' </summary>
    Public Sub RibbonTabCreate()
        ' Initialize calls this only after checking that ComponentManager.Ribbon is not Nothing.
        Dim ribCtrl As Autodesk.Windows.RibbonControl = Autodesk.Windows.ComponentManager.Ribbon

        R_Tab.Title = ConstantModule.CurrentLanguage.Ribbon.TabName
        R_Tab.Id = "Autodesk.CartNET.Tab"

        ribCtrl.Tabs.Add(R_Tab)
    End Sub

    ''' <summary>
    ''' Create the Ribbon Panel.
    ''' </summary>
    Public Sub RibbonPanelCreate()
        R_SourcePanel = New Autodesk.Windows.RibbonPanelSource()
        R_SourcePanel.Title = ConstantModule.CurrentLanguage.Ribbon.PanelName
        R_Panel.Source = R_SourcePanel

        R_SourcePanel.Id = "Autodesk.CartNET.Panel"
        R_Tab.Panels.Add(R_Panel)
    End Sub

    ''' <summary>
    ''' Create the Ribbon Button1.
    ''' </summary>
    Public Sub RibbonButton1Create()
        Dim B_Create__New As New Autodesk.Windows.RibbonButton
        'Button New
        B_Create__New.Text = ConstantModule.CurrentLanguage.Ribbon.Button_Create_Name
        B_Create__New.Id = "Autodesk.CartNET.Button_Create"
        ' The trailing space is part of the string handed to AdskCommandHandler; in AutoCAD
        ' command input a space acts like Enter.
        B_Create__New.CommandParameter = "C3D_NewCartogram_Create "
        '___________________________________________________
        'Image and Size
        B_Create__New.ShowText = True

        B_Create__New.Size = RibbonItemSize.Large
        ' Icons are looked up in an icons folder beside the assembly, and a missing file just
        ' leaves that image unset instead of throwing.
        If IO.File.Exists(My.Application.Info.DirectoryPath & "\icons\create_16.png") Then
            B_Create__New.Image = LoadImage(System.Drawing.Image.FromFile(My.Application.Info.DirectoryPath & "\icons\create_16.png"))
        End If
        If IO.File.Exists(My.Application.Info.DirectoryPath & "\icons\create_32.png") Then
            B_Create__New.LargeImage = LoadImage(System.Drawing.Image.FromFile(My.Application.Info.DirectoryPath & "\icons\create_32.png"))
        End If
        B_Create__New.ShowImage = True

        B_Create__New.Orientation = System.Windows.Controls.Orientation.Vertical
        '___________________________________________________
        'Create Handler
        B_Create__New.CommandHandler = New AdskCommandHandler
        R_SourcePanel.Items.Add(B_Create__New)
    End Sub

    ''' <summary>
    ''' Create the Ribbon Button2.
    ''' </summary>
    Public Sub RibbonButton2Create()
        Dim B_Edit__New As New Autodesk.Windows.RibbonButton
        'Button New
        B_Edit__New.Text = ConstantModule.CurrentLanguage.Ribbon.Button_Edit_Name
        B_Edit__New.Id = "Autodesk.CartNET.Button_Edit"
        ' The command string ends in a space, for the same reason as the Create button.
        B_Edit__New.CommandParameter = "C3D_NewCartogram_Edit "
        '___________________________________________________
        'Image and Size
        B_Edit__New.ShowText = True

        B_Edit__New.Size = RibbonItemSize.Large
        If IO.File.Exists(My.Application.Info.DirectoryPath & "\icons\edit_16.png") Then
            B_Edit__New.Image = LoadImage(System.Drawing.Image.FromFile(My.Application.Info.DirectoryPath & "\icons\edit_16.png"))
        End If
        If IO.File.Exists(My.Application.Info.DirectoryPath & "\icons\edit_32.png") Then
            B_Edit__New.LargeImage = LoadImage(System.Drawing.Image.FromFile(My.Application.Info.DirectoryPath & "\icons\edit_32.png"))
        End If
        B_Edit__New.ShowImage = True

        B_Edit__New.Orientation = System.Windows.Controls.Orientation.Vertical
        '___________________________________________________
        'Create Handler
        B_Edit__New.CommandHandler = New AdskCommandHandler
        R_SourcePanel.Items.Add(B_Edit__New)
    End Sub

    ''' <summary>
    ''' Create the Ribbon Button3.
    ''' </summary>
    Public Sub RibbonButton3Create()
        Dim B_Delete__New As New Autodesk.Windows.RibbonButton
        'Button New
        B_Delete__New.Text = ConstantModule.CurrentLanguage.Ribbon.Button_Delete_Name
        B_Delete__New.Id = "Autodesk.CartNET.Button_Delete"
        ' The command string ends in a space, for the same reason as the Create button.
        B_Delete__New.CommandParameter = "C3D_NewCartogram_Delete "
        '___________________________________________________
        'Image and Size
        B_Delete__New.ShowText = True

        B_Delete__New.Size = Autodesk.Windows.RibbonItemSize.Large
        If IO.File.Exists(My.Application.Info.DirectoryPath & "\icons\delete_16.png") Then
            B_Delete__New.Image = LoadImage(System.Drawing.Image.FromFile(My.Application.Info.DirectoryPath & "\icons\delete_16.png"))
        End If
        If IO.File.Exists(My.Application.Info.DirectoryPath & "\icons\delete_32.png") Then
            B_Delete__New.LargeImage = LoadImage(System.Drawing.Image.FromFile(My.Application.Info.DirectoryPath & "\icons\delete_32.png"))
        End If
        B_Delete__New.ShowImage = True

        B_Delete__New.Orientation = System.Windows.Controls.Orientation.Vertical
        '___________________________________________________
        'Create Handler
        B_Delete__New.CommandHandler = New AdskCommandHandler
        R_SourcePanel.Items.Add(B_Delete__New)
    End Sub

    ''' <summary>
    ''' Convert a bitmap to an image usable on the ribbon.
    ''' </summary>
    ''' <returns>
    ''' Function returns the <see cref="System.Windows.Media.Imaging.BitmapImage"/>
    ''' </returns>
    Private Shared Function LoadImage(ByVal Img As Bitmap) As System.Windows.Media.Imaging.BitmapImage
        ' The WPF ribbon needs a BitmapImage, so the GDI+ image is written as PNG into a memory
        ' stream, and that stream becomes the BitmapImage source.
        Dim StrmMng As New IO.MemoryStream

        Img.Save(StrmMng, Drawing.Imaging.ImageFormat.Png)
        ' Disposing the source image releases the lock that Image.FromFile keeps on the icon file.
        Img.Dispose()
        Dim Src As New System.Windows.Media.Imaging.BitmapImage

        With Src
            .BeginInit()
            .StreamSource = StrmMng
            .EndInit()
        End With

        Return Src
    End Function

    ''' <summary>
    ''' Each open document's database gets its handler removed and then added again, so repeated
    ''' calls never subscribe the same database twice; an exception on one document is swallowed so
    ''' the loop goes on to the rest.
    ''' </summary>
    Private Sub InitEvents()
        For Each doc As Document In g_DocumentManager
            Try
                g_Datebase = doc.Database
                RemoveHandler g_Datebase.ObjectModified, AddressOf Reactor_ObjectModified
                AddHandler g_Datebase.ObjectModified, AddressOf Reactor_ObjectModified
            Catch ex As System.Exception
            End Try
        Next
        ' Clears the re-entry flag, since InitEvents runs again on every document creation and
        ' activation.
        InternalProcess = False

    End Sub

    Private Sub DocumentManager_DocumentCreated(sender As Object, e As DocumentCollectionEventArgs)
        ' Both document handlers do nothing unless GeneralClass.CheckAppVersion(True) passes.
        If Not GeneralClass.CheckAppVersion(True) Then Exit Sub

        Dim acadApp As Autodesk.AutoCAD.Interop.AcadApplication = Nothing
        Dim acadDoc As Autodesk.AutoCAD.Interop.AcadDocument = Nothing
        Dim NewXRDoc As XRDocumentClass

        Try
            acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            ' When no documents are open, the tracking list is emptied and no subscription takes
            ' place.
            If acadApp.Documents.Count = 0 Then XRDocuments.XRDocuments.Clear() : Exit Sub

            acadDoc = acadApp.ActiveDocument
        Catch ex As System.Exception
            Exit Sub
        End Try

        NewXRDoc = New XRDocumentClass
        ' A new entry with the active document's window handle and name is added only when
        ' XRDocuments reports no active entry; any failure while reading the COM document is
        ' ignored.
        If XRDocuments.ActiveXRDocument Is Nothing Then 'need empty doc
            Try
                NewXRDoc.HWND = acadDoc.HWND32
                NewXRDoc.Name = acadDoc.Name
                XRDocuments.XRDocuments.Add(NewXRDoc)
            Catch ex As System.Exception
            End Try
        End If

        InitEvents()
    End Sub

    Private Sub DocumentManager_DocumentActivated(sender As Object, e As DocumentCollectionEventArgs)
        If Not GeneralClass.CheckAppVersion(True) Then Exit Sub

        Dim acadApp As Autodesk.AutoCAD.Interop.AcadApplication = Nothing
        Dim acadDoc As Autodesk.AutoCAD.Interop.AcadDocument = Nothing
        ' Follows the same steps as DocumentManager_DocumentCreated, so that switching documents
        ' also makes sure the newly active database is subscribed.
        Dim NewXRDoc As New XRDocumentClass

        Try
            acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            If acadApp.Documents.Count = 0 Then XRDocuments.XRDocuments.Clear() : Exit Sub
            acadDoc = acadApp.ActiveDocument
        Catch ex As System.Exception
            Exit Sub
        End Try

        If XRDocuments.ActiveXRDocument Is Nothing Then 'need empty doc
            Try
                NewXRDoc.HWND = acadDoc.HWND32
                NewXRDoc.Name = acadDoc.Name
                XRDocuments.XRDocuments.Add(NewXRDoc)
            Catch ex As System.Exception
            End Try
        End If

        InitEvents()
    End Sub

    Private Sub Reactor_ObjectModified(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.DatabaseServices.ObjectEventArgs)
        If Not GeneralClass.CheckAppVersion(True) Then Exit Sub
        ' The handler opens objects ForWrite and changes them, which raises ObjectModified again;
        ' the flag makes those nested calls return at once, and the Finally block clears it on
        ' every exit path.
        If InternalProcess Then Exit Sub

        InternalProcess = True
        Try

        ' The handler returns while any transaction is active on the working database, so a
        ' rebuild runs only once the modifying operation has finished its own transaction.
        If Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase.TransactionManager.NumberOfActiveTransactions > 0 Then
            InternalProcess = False : Exit Sub
        End If

        Dim C3dDoc As CivilDocument = Nothing
        Dim Ed As Editor = Nothing
        Dim Db As Autodesk.AutoCAD.DatabaseServices.Database = Nothing

        Dim NewCart As CartogrammClass
        Dim pline As Polyline
        Dim surf As Autodesk.Civil.DatabaseServices.Surface
        Dim Carts As New List(Of CartogrammClass)
        Dim BNDRs As New List(Of String)
        Dim type As String = ""

        ' Initialization fills C3dDoc, Db and Ed by reference, and a False result ends the
        ' handler.
        If Not GeneralClass.Initialization(C3dDoc, Db, Ed, True) Then InternalProcess = False : Exit Sub

        Dim StatusD As New StatusDialog
        StatusD.Text = ConstantModule.CurrentLanguage.AppName

        ' Settings are read from file again on every qualifying modification, so changes saved by
        ' the dialogs apply to the next automatic update.
        ConstantModule.Settings.ReadFromFile()

        ' Dispatch uses the lowercased full .NET type name; for example, a Polyline gives
        ' "autodesk.autocad.databaseservices.polyline", which maps to "pline". Any unmatched type
        ' leaves type empty, so neither branch runs and the hatch loop sees an empty list.
        Dim TypeString As String = e.DBObject.GetType.ToString.ToLower
        Select Case TypeString
            Case "autodesk.autocad.databaseservices.polyline", "autodesk.autocad.databaseservices.3dpolyline"
                type = "pline"
            Case "autodesk.civil.databaseservices.tinsurface", "autodesk.civil.databaseservices.surface"
                type = "surf"
        End Select

        Select Case type
            Case "pline"
                'Here we get pline only
                Using Tr As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction
                    ' The modified object is opened again ForWrite in a fresh transaction, and
                    ' only when IsModified is set is it treated as a change to process.
                    pline = Tr.GetObject(e.DBObject.Id, OpenMode.ForWrite)
                    If pline.IsModified Then 'original case
                        ' Cartogram ids are read first from the BNDRORIG XData and then, if there
                        ' are none, from the SPLITTERS XData; when both are empty the transaction
                        ' is committed and the handler leaves.
                        BNDRs = XDataClass.GetEntityXDataValueBNDRORIG(pline, Tr)
                        If BNDRs.Count = 0 Then 'true case
                            BNDRs = XDataClass.GetEntityXDataValueSPLITTERS(pline, Tr)
                            If BNDRs.Count = 0 Then
                                InternalProcess = False
                                Tr.Commit()
                                Exit Sub
                            End If
                        End If
                        For i As Integer = 0 To BNDRs.Count - 1
                            NewCart = New CartogrammClass
                            ' ReadCartFromNOD replaces the fresh instance, so the New on the line
                            ' above is discarded.
                            NewCart = XDataClass.ReadCartFromNOD(Tr, BNDRs(i), C3dDoc)
                            ' A null BoundaryID marks a cartogram without a boundary; otherwise
                            ' the boundary is opened ForWrite and also stored as BoundaryOriginal.
                            If NewCart.BoundaryID <> Nothing Then

                                NewCart.Boundary = Tr.GetObject(NewCart.BoundaryID, OpenMode.ForWrite)
                                NewCart.BoundaryOriginal = NewCart.Boundary

                                NewCart.WithOutBoundary = False
                            Else
                                NewCart.WithOutBoundary = True
                            End If

                            ' Only cartograms that are not new, have an ID and have AutoUpdate set
                            ' are collected for the rebuild and passed to DeleteEntities.
                            If NewCart.IsNew = False AndAlso NewCart.ID <> "" AndAlso NewCart.AutoUpdate Then

                                Carts.Add(NewCart)
                                ' The parts are concatenated without zero padding, so different
                                ' moments can give the same name; for example, day 1 of month 12
                                ' and day 11 of month 2 both start with "112".
                                NewStyleName = CType(Now.Day, String) & CType(Now.Month, String) & CType(Now.Year, String) & CType(Now.Hour, String) & CType(Now.Minute, String) & CType(Now.Second, String)
                                GeneralClass.DeleteEntities(Ed, Tr, NewCart)
                            End If
                        Next
                    Else
                        InternalProcess = False
                        Tr.Commit()
                        Exit Sub
                    End If
                    InternalProcess = False
                    Tr.Commit()
                End Using
                ' The first transaction has been committed by this point, so the boundaries it
                ' opened are closed; they are opened again here before the rebuild.
                Using Tr As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction
                    ' All collected cartograms are rebuilt together in this one transaction, after
                    ' every deletion has been committed.
                    If Not (pline Is Nothing) Then 'for updating 1 time with all bndrs
                        NewStyleName = CType(Now.Day, String) & CType(Now.Month, String) & CType(Now.Year, String) & CType(Now.Hour, String) & CType(Now.Minute, String) & CType(Now.Second, String)
                        For i As Integer = 0 To Carts.Count - 1
                            NewCart = New CartogrammClass
                            NewCart = Carts.Item(i)
                            If NewCart.BoundaryID <> Nothing Then

                                NewCart.Boundary = Tr.GetObject(NewCart.BoundaryID, OpenMode.ForWrite)
                                NewCart.BoundaryOriginal = NewCart.Boundary

                                NewCart.WithOutBoundary = False
                            Else
                                NewCart.WithOutBoundary = True
                            End If

                            If NewCart.IsNew = False AndAlso NewCart.AutoUpdate Then
                                ' The modeless status dialog is shown before each rebuild and
                                ' passed into MeshDefinition, and the updated cartogram data is
                                ' then written back to the named object dictionary.
                                Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(StatusD)
                                GeneralClass.MeshDefinition(Db, Tr, NewCart, StatusD, C3dDoc)

                                XDataClass.WriteCartIDToNOD(Tr, NewCart.GetStringDataForNOD, C3dDoc)
                            End If
                        Next
                    End If

                    InternalProcess = False
                    Tr.Commit()
                End Using
            Case "surf"

                Using Tr As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction
                    surf = Tr.GetObject(e.DBObject.Id, OpenMode.ForWrite)

                    If surf.IsModified Then 'original case
                        ' For surfaces, the ids come from a single XData read, and with no ids the
                        ' handler commits and leaves.
                        BNDRs = XDataClass.GetEntityXDataValue(surf, Tr)
                        If BNDRs.Count = 0 Then
                            InternalProcess = False
                            Tr.Commit()
                            Exit Sub
                        End If
                        For i As Integer = 0 To BNDRs.Count - 1
                            NewCart = New CartogrammClass
                            NewCart = XDataClass.ReadCartFromNOD(Tr, BNDRs(i), C3dDoc)
                            If NewCart.BoundaryID <> Nothing Then

                                NewCart.Boundary = Tr.GetObject(NewCart.BoundaryID, OpenMode.ForWrite)
                                NewCart.BoundaryOriginal = NewCart.Boundary

                                NewCart.WithOutBoundary = False
                            Else
                                NewCart.WithOutBoundary = True
                            End If
                            ' Unlike the polyline branch, every cartogram read is collected; only
                            ' those with a non-empty ID and AutoUpdate are passed to
                            ' DeleteEntities.
                            Carts.Add(NewCart)
                        Next
                        For i As Integer = 0 To Carts.Count - 1
                            If Carts(i).ID <> "" AndAlso Carts(i).AutoUpdate Then
                                NewStyleName = CType(Now.Day, String) & CType(Now.Month, String) & CType(Now.Year, String) & CType(Now.Hour, String) & CType(Now.Minute, String) & CType(Now.Second, String)
                                GeneralClass.DeleteEntities(Ed, Tr, Carts(i))
                            End If
                        Next
                    Else
                        InternalProcess = False
                        Tr.Commit()
                        Exit Sub
                    End If
                    InternalProcess = False
                    Tr.Commit()
                End Using

                ' The rebuild pass for surfaces opens boundaries again just like the polyline
                ' branch, but it filters on AutoUpdate alone, with no IsNew check.
                Using Tr As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction
                    If Not (surf Is Nothing) Then 'for updating 1 time with all bndrs
                        NewStyleName = CType(Now.Day, String) & CType(Now.Month, String) & CType(Now.Year, String) & CType(Now.Hour, String) & CType(Now.Minute, String) & CType(Now.Second, String)
                        For i As Integer = 0 To Carts.Count - 1
                            If Carts.Item(i).BoundaryID <> Nothing Then

                                Carts.Item(i).Boundary = Tr.GetObject(Carts.Item(i).BoundaryID, OpenMode.ForWrite)
                                Carts.Item(i).BoundaryOriginal = Carts.Item(i).Boundary

                                Carts.Item(i).WithOutBoundary = False
                            Else
                                Carts.Item(i).WithOutBoundary = True
                            End If

                            If Carts(i).AutoUpdate Then
                                Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(StatusD)
                                GeneralClass.MeshDefinition(Db, Tr, Carts.Item(i), StatusD, C3dDoc)

                                XDataClass.WriteCartIDToNOD(Tr, Carts.Item(i).GetStringDataForNOD, C3dDoc)
                            End If
                        Next
                    End If
                    InternalProcess = False
                    Tr.Commit()
                End Using
        End Select


        ' Hatches are drawn after both transactions have ended, for every collected cartogram,
        ' including surface-linked ones that were skipped above.
        For i As Integer = 0 To Carts.Count - 1
            GeneralClass.drawhatches(Carts(i))

        Next
        InternalProcess = False
        StatusD.Close()
        Finally
            ' Clearing the flag here covers the early Exit Sub paths and any exception, so a
            ' failure cannot leave the reactor permanently disabled.
            InternalProcess = False
        End Try
    End Sub


End Class
