Imports CartogrammaNET

''' <summary>
''' Tests that drive the add-in through a HostDriver built from a text drawing (two surfaces plus a
''' closed square boundary, or the boundary alone), covering startup registration, the Create
''' dialog's surface lists and the no-surface path. Each test reads the shared static
''' ConstantModule.CurrentLanguage, and xUnit does not run tests of the same collection in parallel.
''' </summary>
<Collection("Windows")>
Public Class StartTests
    ''' <summary>
    ''' Closed square from 10,10 to 50,50 on layer B.
    ''' </summary>
    Friend Const Boundary As String = "PLINE closed layer=B" & vbLf & "10,10" & vbLf & "50,10" & vbLf & "50,50" & vbLf & "10,50" & vbLf & "END" & vbLf
    ''' <summary>
    ''' Both surfaces span 0..60 in X and Y, so each covers the boundary; EG varies from 10 to 12,
    ''' FG is flat at 11.
    ''' </summary>
    Friend Const TwoSurfaces As String =
        "SURFACE EG" & vbLf & "0,0,10 60,0,10 60,60,12 0,60,12 30,30,11" & vbLf & "END" & vbLf &
        "SURFACE FG" & vbLf & "0,0,11 60,0,11 60,60,11 0,60,11" & vbLf & "END" & vbLf & Boundary

    ''' <summary>NETLOAD runs Initialize: the language of the product's LCID, the drawing's ObjectModified and the
    ''' document manager's DocumentCreated and DocumentActivated handlers.</summary>
    <Fact>
    Public Sub NetloadRunsInitializeAndRegistersTheCommands()
        ' Cleared first so the assertion on AppName proves the host set the language from LCID
        ' 1049, not an earlier test.
        ConstantModule.CurrentLanguage = Nothing
        Dim h As New HostDriver(TwoSurfaces, 1049)
        Assert.Equal("Картограмма 2017", ConstantModule.CurrentLanguage.AppName)
        ' Reads an event's private delegate field by reflection and returns each subscriber's
        ' declaring type.
        Dim handlers = Function(o As Object, name As String) CType(o.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(o), [Delegate]).GetInvocationList().Select(Function(d) d.Method.DeclaringType).ToArray()
        Assert.Contains(GetType(ImplementClass), handlers(h.Session.Database, "ObjectModified"))
        Dim documents = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        Assert.Contains(GetType(ImplementClass), handlers(documents, "DocumentCreated"))
        Assert.Contains(GetType(ImplementClass), handlers(documents, "DocumentActivated"))
        ' Sorted so the check ignores registration order and demands exactly these four commands.
        Assert.Equal({"C3D_NewCartogram_Create", "C3D_NewCartogram_Delete", "C3D_NewCartogram_Edit", "C3D_NewCartogram_Update"},
                     h.Session.CommandNames.OrderBy(Function(n) n).ToArray())
    End Sub

    <Fact>
    Public Sub CreateListsBothSurfacesInBothListsAndCancelLeavesTheCartogramStyleAndLayers()
        Dim h As New HostDriver(TwoSurfaces)
        Dim eg As String() = Nothing, fg As String() = Nothing
        h.Run("C3D_NewCartogram_Create", {},
              Sub(f)
                  Dim d = DirectCast(f, CartogrammaDialog)
                  eg = d.CB_SurfaceEG.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray()
                  fg = d.CB_SurfaceFG.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray()
                  d.DialogResult = DialogResult.Cancel
              End Sub)
        Assert.Equal({"EG", "FG"}, eg)
        Assert.Equal({"EG", "FG"}, fg)
        ' Style and layers show in the listing despite Cancel, so Create adds them before the
        ' dialog closes.
        Dim lines = h.Listing.Split(ChrW(10))
        Assert.Contains(lines, Function(l) l.Contains("TextStyleTableRecord") AndAlso l.TrimEnd().EndsWith(" CARTOGRAM"))
        Assert.Contains(lines, Function(l) l.Contains("LayerTableRecord") AndAlso l.Contains("CARTOGRAM_"))
    End Sub

    <Fact>
    Public Sub CreateOnADrawingWithoutSurfacesShowsNoSurfacesAndEnds()
        Dim h As New HostDriver(Boundary)
        h.Run("C3D_NewCartogram_Create", {})
        ' Exactly one message window, holding the no-surfaces text.
        Assert.Single(h.Windows)
        Assert.Contains(ConstantModule.CurrentLanguage.Messages.NoSurfaces, h.Windows(0))
    End Sub
End Class
