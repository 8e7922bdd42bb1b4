' An AutoCAD entity jig lets the user draw a boundary polyline point by point in the plane of the
' given UCS. A small class holds an editable 2D point. The constructor adds a placeholder vertex.
' Sampler asks for a point, and Update moves the last vertex onto it. AddDummyVertex and
' RemoveLastVertex grow or trim the outline. Append closes the polyline and adds it to a block
' table record inside the caller's transaction.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime


Class BoundaryPLineJigClass
    Inherits EntityJig
    ''' <summary>
    ''' Stored and exposed through CurrentInput but not read by the jig itself.
    ''' </summary>
    Private currentInputValue As Integer
    Private currentPoint As Point3d
    Private currentVertex As Integer = 0
    Private _plane As Plane
    Private _ucs As Matrix3d
    Public Property CurrentInput() As Integer
        Get
            Return Me.currentInputValue
        End Get
        Set(ByVal value As Integer)
            Me.currentInputValue = value
        End Set
    End Property
    Friend Sub New(ucs As Matrix3d)
        MyBase.New(New Polyline())
        _ucs = ucs
        ' Transforming the world Z axis by the UCS gives the drawing plane's normal. Both the
        ' polyline and the projection plane use it.
        Dim normal As Vector3d = Vector3d.ZAxis.TransformBy(ucs)
        _plane = New Plane(Point3d.Origin, normal)
        Dim plOrii As Polyline = TryCast(Me.Entity, Polyline)
        plOrii.SetDatabaseDefaults()
        plOrii.Normal = normal
        ' Update always moves the last vertex, so one must exist before the first point is
        ' sampled.
        AddDummyVertex()
    End Sub
    Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
        Dim options As New JigPromptPointOptions()
        ' With NullResponseAccepted, pressing Enter gives a status other than OK, which ends the
        ' jig through the Cancel return below.
        options.UserInputControls = (UserInputControls.Accept3dCoordinates Or UserInputControls.NoNegativeResponseAccepted Or UserInputControls.NullResponseAccepted)
        Dim polOrience As Polyline = TryCast(Entity, Polyline)
        Dim res As PromptPointResult
        Select Case polOrience.NumberOfVertices
            Case 0
                options.Message = vbLf & "Укажите первую точку границы: "
            Case Else
                options.Message = vbLf & "Укажите следующую точку: "
        End Select

        ' This overrides the Select Case above. Because of the placeholder, a count of 1 means no
        ' real point yet, so it shows the first-point prompt. A count of 0 cancels.
        If polOrience.NumberOfVertices = 1 Then
            options.Message = vbLf & "Укажите первую точку границы: "
        ElseIf polOrience.NumberOfVertices > 1 Then
            options.Message = vbLf & "Укажите следующую точку: "
        Else
            Return SamplerStatus.Cancel
        End If
        res = prompts.AcquirePoint(options)
        If res.Status = PromptStatus.OK Then
            currentPoint = res.Value
            Return SamplerStatus.OK
        End If
        Return SamplerStatus.Cancel
    End Function
    Protected Overrides Function Update() As Boolean
        Dim poly As Polyline = TryCast(Entity, Polyline)
        ' The picked point is converted to the polyline's plane. This fails if no vertex exists.
        poly.SetPointAt((poly.NumberOfVertices - 1), currentPoint.Convert2d(_plane))
        Return True
    End Function
    Public Sub AddDummyVertex()
        Dim poly As Polyline = TryCast(Entity, Polyline)
        poly.AddVertexAt(poly.NumberOfVertices, New Point2d(0, 0), 0, 0, 0)
    End Sub
    Public Sub RemoveLastVertex()
        Dim poly As Polyline = TryCast(Entity, Polyline)
        ' The guard makes calls on an empty polyline do nothing.
        If poly.NumberOfVertices > 0 Then
            poly.RemoveVertexAt(poly.NumberOfVertices - 1)
        End If
    End Sub
    ''' <summary>
    ''' Closes the drawn outline and appends it to _btr in _trans.
    ''' </summary>
    Public Function Append(_btr As BlockTableRecord, _trans As Transaction) As Polyline
        Dim poly As Polyline = TryCast(Entity, Polyline)
        ' Closing joins the last vertex to the first, so a leftover placeholder vertex becomes
        ' part of the outline.
        poly.Closed = True
        GeneralClass.AppendEntity(poly, _btr, _trans, 7, 0)
        Return poly
    End Function
End Class

Class SimplePoint2dClass
    Private p_x As Double
    Private p_y As Double
    ''' <summary>
    ''' Copies X and Y into fields that can be changed independently of the original Point2d.
    ''' </summary>
    Friend Sub New(point As Point2d)
        p_x = point.X
        p_y = point.Y
    End Sub
    Friend Property X() As Double
        Get
            Return p_x
        End Get
        Set(ByVal value As Double)
            p_x = value
        End Set
    End Property
    Friend Property Y() As Double
        Get
            Return p_y
        End Get
        Set(ByVal value As Double)
            p_y = value
        End Set
    End Property
End Class
