Imports CartogrammaNET
Imports Autodesk.AutoCAD.DatabaseServices

<Collection("Windows")>
Public Class EditTests
    ' Two crossing planes (FG - EG = 0.5 + 0.01 y - 0.02 x) and two boundaries, one cartogram on each.
    Friend Const Drawing As String =
        "SURFACE EG" & vbLf & "0,0,100 100,0,102 100,100,102 0,100,100" & vbLf & "END" & vbLf &
        "SURFACE FG" & vbLf & "0,0,100.5 100,0,100.5 100,100,101.5 0,100,101.5" & vbLf & "END" & vbLf &
        "PLINE closed layer=B handle=A1" & vbLf & "10,10" & vbLf & "50,10" & vbLf & "50,50" & vbLf & "10,50" & vbLf & "END" & vbLf &
        "PLINE closed layer=B handle=A2" & vbLf & "55,55" & vbLf & "95,55" & vbLf & "95,95" & vbLf & "55,95" & vbLf & "END" & vbLf

    ''' <summary>Runs Create on the boundary with this handle: EG/FG, start point, angle in degrees, square size, method.</summary>
    Friend Shared Sub Create(h As HostDriver, boundary As String, origin As String, angle As String, size As String, Optional method As Integer = 0)
        ' The three lines answer the boundary, start point and direction prompts in that order,
        ' and the square size and calculation method are set on the dialog before its OK is
        ' pressed.
        h.CreateCartogram({boundary, origin, angle}, Sub(d)
                                                        d.TB_SquareSize.Text = size
                                                        d.CB_CalcMeth.SelectedIndex = method
                                                    End Sub)
    End Sub

    ''' <summary>The NOD record's entries (one string per cartogram).</summary>
    Friend Shared Function NodRecord(h As HostDriver) As String()
        ' Both the named objects dictionary and its record are reached by handle through the
        ' session database, so the result always reflects what the command last committed.
        Dim db = h.Session.Database
        Dim nod = DirectCast(db.GetObjectByHandle(db.NamedObjectsDictionaryId.Handle.Value), DBDictionary)
        ' With no entry under the cartogram key an empty array is returned instead of failing, so
        ' a test can compare the record after the last cartogram is gone.
        If Not nod.Contains(ConstantModule.XDataKey) Then Return {}
        Dim x = DirectCast(db.GetObjectByHandle(nod.GetAt(ConstantModule.XDataKey).Handle.Value), Xrecord)
        ' An Xrecord with no data also gives an empty array.
        If x.Data Is Nothing Then Return {}
        Return x.Data.AsArray().Select(Function(v) CStr(v.Value)).ToArray()
    End Function

    Friend Shared Function CartIds(h As HostDriver) As String()
        ' The id is the first '|'-separated field of each entry, so "first|EG|FG|20|..." gives
        ' "first"; ids come out in record order, which the edit test relies on to find the same
        ' cartogram again.
        Return NodRecord(h).Select(Function(r) r.Split("|"c)(0)).ToArray()
    End Function

    ''' <summary>Live entities whose extension dictionary carries this id under key (default: the cartogram key).</summary>
    Friend Shared Function Tagged(h As HostDriver, id As String, Optional key As String = Nothing) As List(Of Entity)
        ' Scans every entity in the database, so the cost grows with the drawing; the key defaults
        ' to the cartogram key through If(key, ...).
        Dim db = h.Session.Database
        Return db.AllObjects.OfType(Of Entity).Where(
            Function(e)
                ' Entities with no extension dictionary cannot carry a tag and are skipped before
                ' any lookup.
                If e.ExtensionDictionary.IsNull Then Return False
                Dim d = TryCast(db.GetObjectByHandle(e.ExtensionDictionary.Handle.Value), DBDictionary)
                ' TryCast guards against the handle resolving to something other than a
                ' dictionary; a missing, erased or key-less dictionary rejects the entity.
                If d Is Nothing OrElse d.IsErased OrElse Not d.Contains(If(key, ConstantModule.XDataKey)) Then Return False
                Dim x = DirectCast(db.GetObjectByHandle(d.GetAt(If(key, ConstantModule.XDataKey)).Handle.Value), Xrecord)
                ' Any value equal to the id matches, so an entity whose record holds several ids
                ' is found for each of them.
                Return x.Data IsNot Nothing AndAlso x.Data.AsArray().Any(Function(v) CStr(v.Value) = id)
            End Function).ToList()
    End Function

    ''' <summary>The cartogram's drawn entities (texts, cells, hatches, blocks, tables, circles) as "handle Describe" lines.</summary>
    Friend Shared Function Drawn(h As HostDriver, id As String) As String()
        ' Surfaces are dropped from the tagged set so the lines describe only what the cartogram
        ' draws; comparing two results shows whether another cartogram's drawing changed.
        Return Tagged(h, id).Where(Function(e) Not TypeOf e Is Autodesk.Civil.DatabaseServices.Surface).
            Select(Function(e) e.Handle.ToString() & " " & e.Describe()).ToArray()
    End Function

    ''' <summary>Cut/fill volume labels of the cartogram summed (fill positive, cut negative).</summary>
    Friend Shared Function NetVolume(h As HostDriver, id As String) As Double
        ' Each label is parsed with the invariant culture, which accepts a leading sign, so
        ' "+133.3" and "-133.3" sum to the net volume.
        Return Tagged(h, id).OfType(Of DBText).Where(Function(t) t.Layer.StartsWith("CARTOGRAM_HATCH_")).
            Sum(Function(t) Double.Parse(t.TextString, Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>Areas of the cartogram's cells (mesh polylines other than its cropped boundary).</summary>
    Friend Shared Function CellAreas(h As HostDriver, id As String) As Double()
        ' The cut-off 1599 separates cells from the cropped boundary: a 40 x 40 boundary has area
        ' 1600 and is left out, while a 20 m cell of 400 or a 10 m cell of 100 is kept.
        Return Tagged(h, id).OfType(Of Polyline).Where(Function(p) p.Layer = "CARTOGRAM_MESH" AndAlso p.Area < 1599).Select(Function(p) p.Area).ToArray()
    End Function

    ''' <summary>Two cartograms: 20 m squares on A1, and 12.5 m squares at 30.5 degrees from (55.5, 55.25) on A2.</summary>
    Private Shared Function TwoCartograms() As HostDriver
        ' Both boundaries are 40 x 40; the second cartogram uses a fractional origin, size and
        ' angle so that any rounding in its record would show up when it is compared later.
        Dim h As New HostDriver(Drawing)
        Create(h, "A1", "10,10", "0", "20")
        Create(h, "A2", "55.5,55.25", "30.5", "12.5")
        ' Both records must exist before any test uses ids(0) and ids(1).
        Assert.Equal(2, CartIds(h).Length)
        Return h
    End Function

    <Fact>
    Public Sub EditRebuildsTheGridWithTheNewSquareSizeUnderTheSameIdAndLeavesTheOtherCartogram()
        Dim h = TwoCartograms()
        ' The second cartogram's record and drawing are captured first so they can be compared
        ' after the first one is edited.
        Dim ids = CartIds(h), other = NodRecord(h)(1), otherDrawn = Drawn(h, ids(1))
        ' The first cartogram's drawn entities are kept as objects so it can be checked afterwards
        ' that each was erased rather than reused.
        Dim old = Tagged(h, ids(0)).Where(Function(e) Not TypeOf e Is Autodesk.Civil.DatabaseServices.Surface).ToList()
        ' Four 20 x 20 cells exactly cover the 40 x 40 boundary from 10,10, so the largest cell is
        ' 400.
        Assert.Equal(400, CellAreas(h, ids(0)).Max(), 6)
        ' The second boundary is tagged under the original-boundary key with its own id only.
        Assert.Equal({"A2"}, Tagged(h, ids(1), ConstantModule.XDataKeyBndrOriginal).Select(Function(e) e.Handle.ToString()))
        Dim shown As String = Nothing
        ' The edit is started by picking one of the cartogram's texts; the dialog step records the
        ' square size it was filled with and then changes it to 10.
        h.Run("C3D_NewCartogram_Edit", {Tagged(h, ids(0)).OfType(Of DBText).First().Handle.ToString()},
              Sub(f)
                  Dim d = DirectCast(f, CartogrammaDialog)
                  shown = d.TB_SquareSize.Text
                  d.TB_SquareSize.Text = "10"
                  d.OK_Button.PerformClick()
              End Sub)
        ' The dialog was filled from the stored record, which held size 20.
        Assert.Equal("20", shown)
        Assert.Equal(ids, CartIds(h))
        ' Every entity of the old grid is erased, so the edit rebuilds the drawing rather than
        ' modifying it.
        Assert.All(old, Sub(e) Assert.True(e.IsErased))
        Assert.Equal(100, CellAreas(h, ids(0)).Max(), 6)
        ' Sixteen 10 m cells sum to 1600, the full 40 x 40 boundary, so nothing was lost when the
        ' grid was rebuilt.
        Assert.Equal(1600, CellAreas(h, ids(0)).Sum(), 6)
        ' Field 3 of the record is the square size, now 10, while the id in field 0 is unchanged.
        Assert.Equal("10", NodRecord(h)(0).Split("|"c)(3))
        Assert.Equal(other, NodRecord(h)(1))
        Assert.Equal(otherDrawn, Drawn(h, ids(1)))
        Assert.Equal({"A2"}, Tagged(h, ids(1), ConstantModule.XDataKeyBndrOriginal).Select(Function(e) e.Handle.ToString()))
    End Sub

    <Fact>
    Public Sub EditWithoutChangesKeepsTheRecordAndItsHatchColours()
        Dim h As New HostDriver(Drawing)
        ' The fill hatch colour is set on the dialog before OK; the record stores it as three
        ' consecutive '|' fields.
        h.CreateCartogram({"A1", "10,10", "0"}, Sub(d) d.Label_HatchFill_Color.BackColor = System.Drawing.Color.FromArgb(10, 200, 30))
        Dim record = NodRecord(h)(0)
        Assert.Contains("|10|200|30|", record)
        ' An edit closed straight away with OK must write back exactly the same record, so
        ' reloading the dialog does not reset the colours.
        h.Run("C3D_NewCartogram_Edit", {Tagged(h, CartIds(h)(0)).OfType(Of DBText).First().Handle.ToString()},
              Sub(f) DirectCast(f, CartogrammaDialog).OK_Button.PerformClick())
        Assert.Equal(record, NodRecord(h)(0))
    End Sub

    <Fact>
    Public Sub UpdateAfterTheCompareSurfaceRoseGivesTheNewVolumesOnTheSameGrid()
        Dim h = TwoCartograms()
        Dim ids = CartIds(h), record = NodRecord(h)(1)
        ' The first cartogram's drawing is captured to show that an update of the second one
        ' leaves it alone.
        Dim before = NetVolume(h, ids(1)), otherDrawn = Drawn(h, ids(0))
        ' FG rises 1 m everywhere: FG - EG grows by 1, so the net volume over the 40 x 40 boundary grows by 1600 m3.
        For i = 0 To 3
            ' The four values are FG's corner elevations 100.5, 100.5, 101.5, 101.5, each raised
            ' by 1.
            h.Session.Execute("SETSURFACEPOINT 10 " & i & " " & {"101.5", "101.5", "102.5", "102.5"}(i))
        Next
        ' The update is started by picking the second cartogram's table.
        h.Run("C3D_NewCartogram_Update", {Tagged(h, ids(1)).OfType(Of Table).First().Handle.ToString()})
        ' The range allows for small numeric differences around the expected rise of 1600 m3.
        Assert.InRange(NetVolume(h, ids(1)) - before, 1598, 1602)
        ' An update recomputes volumes without rewriting the stored parameters, so the record is
        ' unchanged.
        Assert.Equal(record, NodRecord(h)(1))
        Assert.Equal(otherDrawn, Drawn(h, ids(0)))
    End Sub

    <Fact>
    Public Sub DeleteLeavesNothingTaggedWithTheIdAndNoNodEntry()
        Dim h = TwoCartograms()
        Dim ids = CartIds(h), other = NodRecord(h)(1), otherDrawn = Drawn(h, ids(1))
        ' A delete may be started from one of the cartogram's block references.
        h.Run("C3D_NewCartogram_Delete", {Tagged(h, ids(0)).OfType(Of BlockReference).First().Handle.ToString()})
        Assert.Empty(Tagged(h, ids(0)))
        ' The boundary loses its original-boundary tag as well.
        Assert.Empty(Tagged(h, ids(0), ConstantModule.XDataKeyBndrOriginal))
        ' Only the second cartogram's entry remains in the record.
        Assert.Equal({other}, NodRecord(h))
        Assert.Equal(otherDrawn, Drawn(h, ids(1)))
        ' The user's boundary polyline itself is kept in the drawing.
        Assert.Contains("A1     Polyline", h.Listing)
    End Sub

    ''' <summary>Edit and Update of an entity whose cartogram has no record left change nothing and do not fail.</summary>
    <Fact>
    Public Sub EditAndUpdateOfAnEntityWithoutARecordChangeNothing()
        ' Only one cartogram is created, so its record is the only entry.
        Dim h As New HostDriver(Drawing)
        Create(h, "A1", "10,10", "0", "20")
        Dim id = CartIds(h)(0), label = Tagged(h, id).OfType(Of DBText).First().Handle.ToString()
        Using tr = h.Session.Database.TransactionManager.StartTransaction()
            ' The record entry is removed in a separate committed transaction, which leaves
            ' entities tagged with an id that has no record.
            XDataClass.DeleteCartIDFromNOD(tr, id, Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument)
            tr.Commit()
        End Using
        ' The listing is taken after the record was removed, so only changes made by the two
        ' commands would show.
        Dim listing = h.Listing
        ' With no step given, any window these commands open is cancelled by the driver.
        h.Run("C3D_NewCartogram_Edit", {label})
        h.Run("C3D_NewCartogram_Update", {label})
        Assert.Equal(listing, h.Listing)
        ' Failure is detected through the host output as well as through the drawing.
        Assert.DoesNotContain("Unhandled exception", h.Output.ToString())
    End Sub

    <Fact>
    Public Sub NonCartogramPicksAndCancelsChangeNothing()
        ' Two cartograms ensure the picks below run against a drawing that does hold cartograms.
        Dim h = TwoCartograms()
        Dim listing = h.Listing
        ' Trimmed so that it matches wherever the message appears in the output.
        Dim msg = ConstantModule.CurrentLanguage.Messages.SelectedEntNotCart.Trim()
        For Each cmd In {"C3D_NewCartogram_Edit", "C3D_NewCartogram_Update", "C3D_NewCartogram_Delete"}
            ' Boundary A1 is picked as a non-cartogram entity and any window is closed with OK;
            ' the second run cancels the pick itself.
            h.Run(cmd, {"A1"}, Sub(f) f.DialogResult = DialogResult.OK)
            h.Run(cmd, {"*Cancel*"})
        Next
        ' Splitting on the message gives one more piece than it has occurrences, so the expression
        ' counts how many times it was printed.
        Assert.Equal(2, h.Output.ToString().Split({msg}, StringSplitOptions.None).Length - 1)
        Assert.Contains(msg, h.Windows.Last())
        ' A cartogram polyline is picked, the size is changed and the dialog is cancelled, which
        ' must discard the change.
        h.Run("C3D_NewCartogram_Edit", {Tagged(h, CartIds(h)(0)).OfType(Of Polyline).First().Handle.ToString()},
              Sub(f)
                  DirectCast(f, CartogrammaDialog).TB_SquareSize.Text = "10"
                  DirectCast(f, CartogrammaDialog).Cancel_Button.PerformClick()
              End Sub)
        Assert.Equal(listing, h.Listing)
    End Sub

    <Fact>
    Public Sub NodRecordReadsBackFractionalSizeAngleAndOriginInThisAndARussianCulture()
        Dim h As New HostDriver(Drawing)
        ' The culture is restored in Finally so later tests run in the thread's original culture.
        Dim saved = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' ru-RU uses a comma as the decimal separator, so both cultures must read the record
            ' string back the same way.
            For Each culture In {saved, New Globalization.CultureInfo("ru-RU")}
                Threading.Thread.CurrentThread.CurrentCulture = culture
                Using tr = h.Session.Database.TransactionManager.StartTransaction()
                    Dim cd = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
                    ' 0.53232542185827 is 30.5 degrees in radians (30.5 x pi / 180).
                    Dim c As New CartogrammClass With {.ID = "X", .SquareSize = 12.5, .Angle = 0.53232542185827,
                        .OriginPoint = New Autodesk.AutoCAD.Geometry.Point3d(55.5, 55.25, 0)}
                    c.BaseSurface = GeneralClass.GetSurfaceByName("EG", cd)
                    c.CompareSurface = GeneralClass.GetSurfaceByName("FG", cd)
                    Dim back As New CartogrammClass
                    ' The record string is written and read back in the same culture; exact
                    ' equality shows that no digits are lost in the text.
                    back.GetDataFromNOD(c.GetStringDataForNOD(), cd, tr)
                    ' The transaction is never committed, so disposing it discards anything the
                    ' read did.
                    Assert.Equal({12.5, 0.53232542185827, 55.5, 55.25}, {back.SquareSize, back.Angle, back.OriginPoint.X, back.OriginPoint.Y})
                End Using
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub ANewIdDiffersFromAnIdTheNodRecordAlreadyHolds()
        Dim h As New HostDriver(Drawing)
        Using tr = h.Session.Database.TransactionManager.StartTransaction()
            ' The record is written with the generated id in field 0, so the second call has to
            ' avoid an id already present.
            Dim first = XDataClass.CartIDGenerate(tr)
            XDataClass.WriteCartIDToNOD(tr, first & "|EG|FG|20|0|10|10|0|True|ANSI31|255|0|0|True|ANSI31|0|0|255|False|False", Nothing)
            ' The transaction is not committed, so the drawing is left as it was.
            Assert.NotEqual(first, XDataClass.CartIDGenerate(tr))
        End Using
    End Sub
End Class
