Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' Test helper: a host session on a drawing given as text, with CartogrammaNET loaded through the host's NETLOAD path,
''' prompt answers fed as lines, and the windows the commands open answered in order.
''' </summary>
Public Class HostDriver
    Public ReadOnly Session As New Host.Session
    Public ReadOnly Output As New StringWriter
    ''' <summary>Type name and caption/text of every window answered, in order.</summary>
    Public ReadOnly Windows As New List(Of String)

    Public Sub New(drawing As String, Optional lcid As Integer = 1033)
        Host.Session.Setup(lcid, New StringReader(""), Output)
        HostServices.CloseAll()
        Session.OpenText(drawing, Path.Combine(Path.GetTempPath(), "test.txt"))
        Session.NetLoad(GetType(CartogrammaNET.MainClass).Assembly.Location)
    End Sub

    ''' <summary>Runs one command line; answers its prompts from lines and each window it opens with the next step
    ''' (a window with no step left is cancelled).</summary>
    Public Sub Run(command As String, lines As IEnumerable(Of String), ParamArray steps() As Action(Of Form))
        HostServices.Input = New StringReader(String.Join(vbLf, lines))
        Dim pending As New Queue(Of Action(Of Form))(steps)
        Dim answered As New HashSet(Of Form)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
                        If Not f.Visible OrElse answered.Contains(f) OrElse TypeOf f Is CartogrammaNET.StatusDialog Then Continue For
                        answered.Add(f)
                        Windows.Add(f.GetType().Name & ": " & f.Text & " " & WindowText(f))
                        ' The step runs after this tick returns, so a window it opens is answered by the next ticks.
                        Dim stepAction As Action(Of Form) = If(pending.Count > 0, pending.Dequeue(), Sub(x) x.DialogResult = DialogResult.Cancel)
                        f.BeginInvoke(stepAction, f)
                        Exit For
                    Next
                End Sub
            timer.Start()
            Session.Execute(command)
        End Using
    End Sub

    ''' <summary>Runs C3D_NewCartogram_Create through its dialog: surfaces EG and FG, the boundary, start point and direction
    ''' buttons (answered by the first lines), then setup (whose windows the further steps answer), then OK.</summary>
    Public Sub CreateCartogram(lines As IEnumerable(Of String), setup As Action(Of CartogrammaNET.CartogrammaDialog), ParamArray more() As Action(Of Form))
        Dim steps As New List(Of Action(Of Form)) From {
            Sub(f)
                Dim d = DirectCast(f, CartogrammaNET.CartogrammaDialog)
                d.CB_SurfaceEG.SelectedItem = "EG"
                d.CB_SurfaceFG.SelectedItem = "FG"
                d.Button_SelectBoundary.PerformClick()
                d.Button_PickStartPoint.PerformClick()
                d.Button_GetDirection.PerformClick()
                If setup IsNot Nothing Then setup(d)
                d.OK_Button.PerformClick()
                ' a check that fails leaves the dialog open: it is cancelled, so the run ends
                If d.DialogResult <> DialogResult.OK Then d.Cancel_Button.PerformClick()
            End Sub}
        steps.AddRange(more)
        Run("C3D_NewCartogram_Create", lines, steps.ToArray())
    End Sub

    ''' <summary>All texts a window shows (a message box's message is drawn, not a control: its string fields).</summary>
    Private Shared Function WindowText(f As Form) As String
        Dim texts = f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) CStr(fi.GetValue(f)))
        Return String.Join(" | ", texts.Concat(f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
    End Function

    Public ReadOnly Property Listing As String
        Get
            Return Session.ListText()
        End Get
    End Property
End Class

<CollectionDefinition("Windows", DisableParallelization:=True)>
Public Class WindowsCollection
End Class
