Imports System.Xml.Linq
Imports Autodesk.AutoCAD.DatabaseServices
Imports CartogrammaNET

''' <summary>
''' SettingsDialog and settings.xml, splitter lines, English/Russian, colour picking, the ribbon button handler.
''' settings.xml lies beside the loaded plug-in; each test starts and ends without it, so other tests see the defaults.
''' </summary>
<Collection("Windows")>
Public Class SettingsTests
    Implements IDisposable

    ''' <summary>
    ''' The file lies beside the loaded plug-in assembly, the same place the plug-in's settings are
    ''' kept.
    ''' </summary>
    Private Shared ReadOnly SettingsFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(MainClass).Assembly.Location), "settings.xml")
    ''' <summary>EG rises from 10 at y=0 to 12 at y=60, FG is flat at 11: fill below y=30, cut above it.</summary>
    Private Const SlopedEG As String =
        "SURFACE EG" & vbLf & "0,0,10 60,0,10 60,60,12 0,60,12" & vbLf & "END" & vbLf &
        "SURFACE FG" & vbLf & "0,0,11 60,0,11 60,60,11 0,60,11" & vbLf & "END" & vbLf & StartTests.Boundary

    ''' <summary>
    ''' xUnit creates one instance per test, so the file is removed before each test; File.Delete
    ''' does not fail when the file is absent.
    ''' </summary>
    Public Sub New()
        IO.File.Delete(SettingsFile)
    End Sub

    ''' <summary>
    ''' Removing the file again after each test means a test that writes settings cannot change the
    ''' defaults other tests see.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(SettingsFile)
    End Sub

    ''' <summary>Runs C3D_NewCartogram_Create through its dialog: surfaces EG/FG, the boundary on layer B, start point
    ''' 10,10, angle 0, square size 20, then setup (whose windows the further steps answer), then OK.</summary>
    Private Shared Sub Create(h As HostDriver, lines As IEnumerable(Of String), setup As Action(Of CartogrammaDialog), ParamArray more() As Action(Of Form))
        ' The boundary handle on layer B, start point and angle answer the first three prompts;
        ' the caller's lines follow and answer later prompts such as splitter picks.
        h.CreateCartogram({HandleOf(h, "Polyline", "B"), "10,10", "0"}.Concat(lines),
                          Sub(d)
                              ' The size is set before the caller's setup runs, so a setup can
                              ' override it, as the 10 m test does.
                              d.TB_SquareSize.Text = "20"
                              If setup IsNot Nothing Then setup(d)
                          End Sub, more)
    End Sub

    Private Shared Function Entities(h As HostDriver) As List(Of Entity)
        Return h.Session.Database.AllObjects.OfType(Of Entity).ToList()
    End Function

    Private Shared Function HandleOf(h As HostDriver, type As String, Optional layer As String = Nothing) As String
        ' Matches the runtime type name exactly, so a derived type is not found under its base
        ' name; the first match in database order is taken.
        Return Entities(h).First(Function(e) e.GetType().Name = type AndAlso (layer Is Nothing OrElse e.Layer = layer)).Handle.ToString()
    End Function

    Private Shared Function VolumeTexts(h As HostDriver) As List(Of DBText)
        ' The exact type check keeps AttributeReference, which derives from DBText, out of the
        ' volume labels.
        Return Entities(h).Where(Function(e) e.GetType() Is GetType(DBText) AndAlso e.Layer.StartsWith("CARTOGRAM_HATCH_")).Cast(Of DBText).ToList()
    End Function

    ''' <summary>The cartogram ids a splitter carries under the SPLITTER key, read as auto-update reads them.</summary>
    Private Shared Function SplitterTags(h As HostDriver, handle As String) As List(Of String)
        ' The transaction exists only for the read; the list is returned before it is disposed.
        Using tr = h.Session.Database.TransactionManager.StartTransaction()
            Return XDataClass.GetEntityXDataValueSPLITTERS(Entities(h).First(Function(e) e.Handle.ToString() = handle), tr)
        End Using
    End Function

    Friend Shared Function Cells(h As HostDriver) As List(Of String)
        ' Cells are read from the listing text, so a cell counts only when it is closed, on
        ' CARTOGRAM_MESH and coloured BYBLOCK.
        Return h.Listing.Split(ChrW(10)).Where(Function(l) l.Contains("Polyline") AndAlso l.Contains(" closed layer CARTOGRAM_MESH color BYBLOCK")).ToList()
    End Function

    <Fact>
    Public Sub SettingsDialogShowsTheDefaultsWritesSettingsXmlAndTheCartogramUsesTheNewHeightsAndPrecisions()
        Dim h As New HostDriver(StartTests.TwoSurfaces)
        Dim shownHeight As String = Nothing, shownStyle As String = Nothing, styles As String() = Nothing, fileBefore As String = Nothing
        ' The settings button opens a SettingsDialog modally from inside the first step; the
        ' driver answers it with the second step on a later tick.
        Create(h, {}, Sub(d) d.btn_settings.PerformClick(),
               Sub(f)
                   Dim s = DirectCast(f, SettingsDialog)
                   ' The file is read while the settings dialog is still open, which is before its
                   ' OK writes the new values.
                   fileBefore = IO.File.ReadAllText(SettingsFile)
                   shownHeight = s.TB_VolumePointTextHeight.Text
                   shownStyle = CStr(s.CB_VolumePointTextStyle.SelectedItem)
                   ' The EG point style list is captured to check that the drawing's own text
                   ' styles are offered.
                   styles = s.CB_EGPointTextStyle.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray()
                   s.TB_VolumePointTextHeight.Text = "2.5"
                   ' Precision is chosen as a format string; "0.0" gives one decimal.
                   s.CB_VolumeTextPrecision.SelectedItem = "0.0"
                   s.TB_EGPointTextHeight.Text = "0.8"
                   s.CB_EGPointTextPrecision.SelectedItem = "0.000"
                   s.OK_Button.PerformClick()
               End Sub)
        ' A missing file was written with the defaults when the command started; the dialog showed them.
        Assert.Contains("<TextHeight>1.5</TextHeight>", fileBefore)
        Assert.Equal("1.5", shownHeight)
        Assert.Equal("CARTOGRAM", shownStyle)
        Assert.Contains("Standard", styles)
        ' After the dialog's OK the file holds the values entered.
        Dim x = XDocument.Load(SettingsFile).Root
        Assert.Equal("2.5", x.Element("VolumeText").Element("TextHeight").Value)
        Assert.Equal("0.0", x.Element("VolumeText").Element("TextPrecision").Value)
        Assert.Equal("0.000", x.Element("EGPointText").Element("TextPrecision").Value)
        ' The cells of 20 x 20 m hold +-133.33 m3; their labels now have height 2.5 and one decimal.
        Dim texts = VolumeTexts(h)
        Assert.Equal(4, texts.Count)
        Assert.All(texts, Sub(t) Assert.Equal(2.5, t.Height))
        ' With precision "0.0" the volume 133.33 is labelled 133.3, with its sign kept.
        Assert.Equal({"+133.3", "+133.3", "-133.3", "-133.3"}, texts.Select(Function(t) t.TextString).OrderBy(Function(s) s).ToArray())
        ' The EG attribute nearest y = 10 is chosen; with precision "0.000" its value is shown as
        ' 10.333.
        Dim eg = Entities(h).OfType(Of AttributeReference).First(Function(a) a.Tag = "EG" AndAlso a.Position.Y < 11)
        Assert.Equal("10.333", eg.TextString)
        Assert.Equal(0.8, eg.Height)
    End Sub

    <Fact>
    Public Sub SettingsForMinimumVolumeCirclesInsteadOfBlocksFillHatchAndContourLinetypeScaleReachTheDrawing()
        ' With the slope of 2 m over 60 m, EG at height y is 10 + y / 30.
        Dim h As New HostDriver(SlopedEG)
        Create(h, {}, Sub(d)
                          ' Set inside the setup, which runs after Create's default of 20, so the
                          ' cells are 10 m.
                          d.TB_SquareSize.Text = "10"
                          d.btn_settings.PerformClick()
                      End Sub,
               Sub(f)
                   Dim s = DirectCast(f, SettingsDialog)
                   ' Grouping is switched off, which draws circles at the grid nodes instead of
                   ' blocks.
                   s.ChB_ElevationGrouping.Checked = False
                   ' Volumes whose magnitude is below 20 get no label.
                   s.TB_MinVolVal.Text = "20"
                   s.TB_HatchFillScale.Text = "2.5"
                   s.TB_HatchFillAngle.Text = "45"
                   s.tb_contlts.Text = "0.5"
                   s.OK_Button.PerformClick()
               End Sub)
        ' Rows of 10 m cells hold +50, +16.67, -16.67, -50 m3: only |V| >= 20 is labelled.
        Assert.Equal(8, VolumeTexts(h).Count)
        Assert.All(VolumeTexts(h), Sub(t) Assert.Contains(t.TextString, {"+50.00", "-50.00"}))
        Dim ents = Entities(h)
        Assert.DoesNotContain(ents, Function(e) TypeOf e Is BlockReference)
        ' Exact comparison is possible because the node at 10,10 is the grid origin given at the
        ' start point prompt.
        Assert.Contains(ents, Function(e) TypeOf e Is Circle AndAlso DirectCast(e, Circle).Center.X = 10 AndAlso DirectCast(e, Circle).Center.Y = 10)
        ' EG at y = 10 is 10.333, shown with the default two decimals.
        Assert.Contains(ents, Function(e) e.GetType() Is GetType(DBText) AndAlso e.Layer = "CARTOGRAM_ELEV_GROUND" AndAlso DirectCast(e, DBText).TextString = "10.33")
        Dim fills = ents.OfType(Of Hatch).Where(Function(e) e.Layer = "CARTOGRAM_HATCH_FILL").ToList()
        ' Eight fill hatches cover both fill rows, so cells under the minimum volume are still
        ' hatched even though they have no label.
        Assert.Equal(8, fills.Count)
        Assert.All(fills, Sub(e)
                              Assert.Equal(2.5, e.PatternScale)
                              ' The angle is entered in degrees and stored in radians, so 45
                              ' becomes pi / 4.
                              Assert.Equal(Math.PI / 4, e.PatternAngle, 9)
                          End Sub)
        Dim contours = ents.Where(Function(e) e.Layer = "CARTOGRAM_CONTOURS").ToList()
        Assert.NotEmpty(contours)
        ' The linetype scale entered applies to every contour entity.
        Assert.All(contours, Sub(e) Assert.Equal(0.5, e.LinetypeScale))
    End Sub

    <Fact>
    Public Sub SettingsChecksRejectANonNumberAlsoOnOkAndAContourLinetypeScaleNotAboveZero()
        Dim h As New HostDriver(StartTests.TwoSurfaces)
        Dim okResult As Object = Nothing
        ' The first step opens the settings dialog modally and presses Cancel only after that
        ' dialog has closed, so no cartogram is made.
        h.Run("C3D_NewCartogram_Create", {},
              Sub(f)
                  DirectCast(f, CartogrammaDialog).btn_settings.PerformClick()
                  DirectCast(f, CartogrammaDialog).Cancel_Button.PerformClick()
              End Sub,
              Sub(f)
                  ' Each check's message box is answered as the window comes (closed).
                  Dim s = DirectCast(f, SettingsDialog)
                  ' Each box is checked when it loses focus, so moving focus to the next box
                  ' triggers the check on the one before.
                  s.TB_EGPointTextHeight.Focus()
                  ' "1,2x" is not a number; the message box the check shows has no step left and
                  ' is closed by the driver.
                  s.TB_EGPointTextHeight.Text = "1,2x"
                  s.tb_contlts.Focus()
                  s.TB_EGPointTextHeight.Text = "1.0"
                  s.tb_contlts.Focus()
                  ' A zero contour linetype scale is rejected once focus moves on to the minimum
                  ' volume box.
                  s.tb_contlts.Text = "0"
                  s.TB_MinVolVal.Focus()
                  ' OK while a box that has not lost focus holds no number keeps the dialog open
                  s.TB_MinVolVal.Text = "x"
                  ' An exception is kept as the result so that it fails the assertion below
                  ' instead of breaking the dialog step.
                  Try
                      s.OK_Button.PerformClick()
                      okResult = s.DialogResult
                  Catch ex As Exception
                      okResult = ex
                  End Try
                  s.Cancel_Button.PerformClick()
              End Sub)
        Dim m = ConstantModule.CurrentLanguage.Messages
        ' DialogResult None means OK left the dialog open.
        Assert.Equal(DialogResult.None, okResult)
        Assert.Contains(h.Windows, Function(w) w.Contains(m.ValueNotDouble))
        Assert.Contains(h.Windows, Function(w) w.Contains(m.ValueMustBePositive))
    End Sub

    <Fact>
    Public Sub ABrokenSettingsFileGivesTheReadErrorAndTheDefaults()
        ' The XML is cut short, so reading it fails.
        IO.File.WriteAllText(SettingsFile, "<Cartogramma.NET_Settings><VolumeText>")
        Dim h As New HostDriver(StartTests.TwoSurfaces)
        Dim shownHeight As String = Nothing
        ' The first window is the read error message box, closed by the first step; the main
        ' dialog and then the settings dialog follow in that order.
        h.Run("C3D_NewCartogram_Create", {},
              Sub(f) f.Close(),
              Sub(f)
                  DirectCast(f, CartogrammaDialog).btn_settings.PerformClick()
                  DirectCast(f, CartogrammaDialog).Cancel_Button.PerformClick()
              End Sub,
              Sub(f)
                  shownHeight = DirectCast(f, SettingsDialog).TB_VolumePointTextHeight.Text
                  f.Close()
              End Sub)
        ' Window entries begin with the form's type name, so the first window must be the message
        ' box.
        Assert.StartsWith("MessageBox", h.Windows(0))
        Assert.Contains(ConstantModule.CurrentLanguage.XMLReadError, h.Windows(0))
        ' After the failed read the dialog shows the default height.
        Assert.Equal("1.5", shownHeight)
    End Sub

    <Fact>
    Public Sub ASplitterLineSplitsTheCellsAndItsTagSurvivesAnEdit()
        ' The line crosses the whole drawing at y = 20.
        Dim h As New HostDriver(StartTests.TwoSurfaces & "LINE 0,20,0 60,20,0" & vbLf)
        Dim line = HandleOf(h, "Line")
        Dim rows As String() = Nothing
        ' The same line is given to both Add clicks; the second pick finds it already listed.
        Create(h, {line, line}, Sub(d) d.btn_splitterlines.PerformClick(),
               Sub(f)
                   Dim s = DirectCast(f, SplitterLinesDialog)
                   s.Button_Add.PerformClick()
                   s.Button_Add.PerformClick()
                   rows = s.LV_Splitters.Items.Cast(Of ListViewItem).Select(Function(i) i.Group.Header & ": " & i.Text & " " & i.SubItems(1).Text).ToArray()
                   s.OK_Button.PerformClick()
               End Sub)
        ' Only one row remains, and 60.0 is the line's length.
        Assert.Equal({"Lines & Polylines: Line 1 60.0"}, rows)
        Assert.Contains(ConstantModule.CurrentLanguage.Messages.CommandLine.SelectSplittersExistLine, h.Output.ToString())
        ' The 20 m cells between y=10 and y=30 are cut along y=20: 2 x 2 + 2 cells.
        Assert.Equal(6, Cells(h).Count)
        Assert.Contains(Cells(h), Function(c) c.Contains("(10,10) (10,20) (30,20) (30,10)"))
        Dim id = Assert.Single(SplitterTags(h, line))
        ' The tag has the form of the cartogram key, a dot and the rest of the id.
        Assert.StartsWith(ConstantModule.XDataKey & ".", id)

        Dim caption As String = Nothing, splitters As Integer = -1
        ' The edit is started from a volume label of the split cartogram.
        h.Run("C3D_NewCartogram_Edit", {VolumeTexts(h)(0).Handle.ToString() & " 20,40"},
              Sub(f)
                  Dim d = DirectCast(f, CartogrammaDialog)
                  caption = d.btn_splitterlines.Text
                  splitters = d.Cartogramm.Splitters.Lines.Count
                  d.OK_Button.PerformClick()
              End Sub)
        ' The button caption shows how many splitters the edit reloaded.
        Assert.Equal("Splitter Lines: 1", caption)
        Assert.Equal(1, splitters)
        Assert.Equal(6, Cells(h).Count)
        ' The edit keeps the splitter's single tag and does not add a second one.
        Assert.Equal({id}, SplitterTags(h, line))
    End Sub

    ''' <summary>Of two splitter lines, the first is deleted in an edit: its emptied tag does not hide the second from
    ''' the next edit, which still splits along it.</summary>
    <Fact>
    Public Sub ASplitterDeletedInAnEditLeavesTheOtherSplitting()
        ' Two lines at y = 20 and y = 40 cut the 20 m rows.
        Dim h As New HostDriver(StartTests.TwoSurfaces & "LINE 0,20,0 60,20,0" & vbLf & "LINE 0,40,0 60,40,0" & vbLf)
        Dim lines = Entities(h).OfType(Of Line).Select(Function(l) l.Handle.ToString()).ToArray()
        Create(h, lines, Sub(d) d.btn_splitterlines.PerformClick(),
               Sub(f)
                   Dim s = DirectCast(f, SplitterLinesDialog)
                   s.Button_Add.PerformClick()
                   s.Button_Add.PerformClick()
                   s.OK_Button.PerformClick()
               End Sub)
        ' Cutting the rows at y = 20 and y = 40 gives 4 + 2 + 2 = 8 cells.
        Assert.Equal(8, Cells(h).Count)
        ' The helper runs an edit: `more` acts on the main dialog before OK, and `splitters`
        ' answers any splitter dialog it opens.
        Dim edit = Sub(more As Action(Of CartogrammaDialog), splitters As Action(Of Form))
                       h.Run("C3D_NewCartogram_Edit", {VolumeTexts(h)(0).Handle.ToString() & " 20,40"},
                             Sub(f)
                                 more(DirectCast(f, CartogrammaDialog))
                                 DirectCast(f, CartogrammaDialog).OK_Button.PerformClick()
                             End Sub, splitters)
                   End Sub
        edit(Sub(d) d.btn_splitterlines.PerformClick(),
             Sub(f)
                 Dim s = DirectCast(f, SplitterLinesDialog)
                 ' Row 0 is the first line, at y = 20.
                 s.LV_Splitters.Items(0).Selected = True
                 s.Button_Delete.PerformClick()
                 s.OK_Button.PerformClick()
             End Sub)
        Dim kept = -1
        ' This edit opens no splitter dialog; it only counts the splitters reloaded from the
        ' drawing.
        edit(Sub(d) kept = d.Cartogramm.Splitters.Lines.Count, Nothing)
        Assert.Equal(1, kept)
        ' Only the cut at y = 40 remains, so 4 + 2 = 6 cells.
        Assert.Equal(6, Cells(h).Count)
        ' A cell from y = 30 to 40 shows the split at y = 40 survived the second edit.
        Assert.Contains(Cells(h), Function(c) c.Contains("(30,30) (10,30) (10,40) (30,40)"))
        ' The deleted line's tag is emptied, not left pointing at the cartogram.
        Assert.Empty(SplitterTags(h, lines(0)))
    End Sub

    <Fact>
    Public Sub SplitterDialogListsAFeatureLineAndAnAlignmentRejectsASecondPickDeletesTheSelectedRowAndSplitsAlongTheRest()
        Dim h As New HostDriver(StartTests.TwoSurfaces &
            "FEATURELINE F1" & vbLf & "0,25,10 30,25,11 60,25,13" & vbLf & "END" & vbLf &
            "ALIGNMENT A1" & vbLf & "LINE 35,0 35,60" & vbLf & "END" & vbLf)
        Dim fl = HandleOf(h, "FeatureLine"), al = HandleOf(h, "Alignment")
        Dim rows As String() = Nothing, reopened As String() = Nothing, after As String() = Nothing
        ' The length column is read only when present, so a row without that sub-item gives an
        ' empty string instead of failing.
        Dim list = Function(s As SplitterLinesDialog) s.LV_Splitters.Items.Cast(Of ListViewItem).Select(Function(i) i.Group.Header & ": " & i.Text & " " & If(i.SubItems.Count > 1, i.SubItems(1).Text, "")).ToArray()
        ' The third pick repeats the feature line and is rejected; the splitter button is clicked
        ' twice, so the dialog opens twice.
        Create(h, {fl, al, fl}, Sub(d)
                                    d.btn_splitterlines.PerformClick()
                                    d.btn_splitterlines.PerformClick()
                                End Sub,
               Sub(f)
                   Dim s = DirectCast(f, SplitterLinesDialog)
                   s.Button_Add.PerformClick()
                   s.Button_Add.PerformClick()
                   s.Button_Add.PerformClick()
                   rows = list(s)
                   s.OK_Button.PerformClick()
               End Sub,
               Sub(f)
                   ' Opened again: the list is filled from the splitters kept; the feature line row is deleted.
                   Dim s = DirectCast(f, SplitterLinesDialog)
                   reopened = list(s)
                   ' Row 0 is the feature line.
                   s.LV_Splitters.Items(0).Selected = True
                   s.Button_Delete.PerformClick()
                   after = s.LV_Splitters.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
                   s.OK_Button.PerformClick()
               End Sub)
        ' Feature line 3D length: sqrt(30^2+1^2) + sqrt(30^2+2^2) = 60.08.
        Assert.Equal({"Feature Lines: F1 60.1", "Alignments: A1 60.0"}, rows)
        Assert.Contains(ConstantModule.CurrentLanguage.Messages.CommandLine.SelectSplittersExistFeatLine, h.Output.ToString())
        ' The reopened dialog lists the same rows, with the same lengths.
        Assert.Equal(rows, reopened)
        Assert.Equal({"A1"}, after)
        ' Only the alignment x=35 splits: the right column of 20 m cells becomes 5 + 15 m wide.
        Assert.Equal(6, Cells(h).Count)
        ' The cell from x = 30 to 35 is the 5 m part of the split column.
        Assert.Contains(Cells(h), Function(c) c.Contains("(30,10) (30,30) (35,30) (35,10)"))
        Assert.Single(SplitterTags(h, al))
        ' The feature line, removed from the list, carries no tag.
        Assert.Empty(SplitterTags(h, fl))
        ' the polyline made from the alignment for the split is not left in the drawing
        Assert.DoesNotContain(Entities(h), Function(e) TypeOf e Is Polyline AndAlso Not e.IsErased AndAlso e.Layer <> "B" AndAlso Not e.Layer.StartsWith("CARTOGRAM"))
    End Sub

    <Theory>
    <InlineData(1049, "Картограмма 2017", "Сторона квадрата, м:", "Выберите границу картограммы (полилиния):", "Насыпь")>
    Public Sub CaptionsPromptsAndTableHeadingsFollowTheProductLanguage(lcid As Integer, title As String, squareLabel As String, prompt As String, fill As String)
        ' The language id passed to the session decides which texts the plug-in shows.
        Dim h As New HostDriver(StartTests.TwoSurfaces, lcid)
        Dim shownTitle As String = Nothing, shownLabel As String = Nothing
        Create(h, {}, Sub(d)
                          shownTitle = d.Text
                          shownLabel = d.Label_SquareSize.Text
                      End Sub)
        Assert.Equal(title, shownTitle)
        Assert.Equal(squareLabel, shownLabel)
        Assert.Contains(prompt, h.Output.ToString())
        ' Table cells are separated by " | " in the listing, so the fill heading is matched as a
        ' whole cell.
        Assert.Contains(h.Listing.Split(ChrW(10)), Function(l) l.Contains(" | " & fill & " | "))
    End Sub

    <Fact>
    Public Sub TheFillColourButtonShowsAColourDialogAndTheFillHatchesGetTheColourChosen()
        Dim h As New HostDriver(StartTests.TwoSurfaces)
        ' The colour button opens a ColorDialog, whose window is answered by the second step.
        Create(h, {}, Sub(d) d.Button_HatchFill_ColorSelect.PerformClick(),
               Sub(f)
                   ' The user picks 10,200,30 in the colour window and presses OK.
                   Dim dlg = DirectCast(f.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), System.Windows.Forms.ColorDialog)
                   dlg.Color = System.Drawing.Color.FromArgb(10, 200, 30)
                   f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
               End Sub)
        Dim fills = Entities(h).OfType(Of Hatch).Where(Function(e) e.Layer = "CARTOGRAM_HATCH_FILL").ToList()
        Assert.Equal(2, fills.Count)
        ' The colour picked in the window reached each fill hatch.
        Assert.All(fills, Sub(e) Assert.Equal({10, 200, 30}, {CInt(e.Color.Red), CInt(e.Color.Green), CInt(e.Color.Blue)}))
    End Sub

    <Fact>
    Public Sub TheRibbonButtonHandlerRunsTheCommandItNames()
        Dim h As New HostDriver(StartTests.TwoSurfaces)
        ' The trailing space ends the command on the command line, like pressing Enter.
        Dim button As New Autodesk.Windows.RibbonButton With {.CommandParameter = "C3D_NewCartogram_Create "}
        button.CommandHandler = New AdskCommandHandler
        ' Executing the handler only queues the command; nothing runs until the command line is
        ' idle.
        button.CommandHandler.Execute(button)
        Dim shown As String = Nothing
        ' The idle command line takes the string the button sent.
        h.Run("", {}, Sub(f)
                          shown = f.GetType().Name
                          f.Close()
                      End Sub)
        Assert.Equal("CartogrammaDialog", shown)
        ' No queued command is left after it has run.
        Assert.Empty(Autodesk.AutoCAD.ApplicationServices.HostServices.PendingCommands)
    End Sub
End Class
