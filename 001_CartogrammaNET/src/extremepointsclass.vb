' Collects the X and Y coordinates of points and polyline vertices into two parallel lists. It
' computes their minimum and maximum values when asked. Z values are dropped, so the result is a
' 2D bounding box.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Friend Class extremepointsclass
    Private p_x As New List(Of Double)
    Private p_y As New List(Of Double)

    Friend ReadOnly Property max_x() As Double
        Get
            ' LINQ Max and Min throw InvalidOperationException on an empty list, so eat must be
            ' called at least once before any extreme is read.
            Return p_x.Max
        End Get
    End Property
    Friend ReadOnly Property min_x() As Double
        Get
            Return p_x.Min
        End Get
    End Property
    Friend ReadOnly Property max_y() As Double
        Get
            Return p_y.Max
        End Get
    End Property
    Friend ReadOnly Property min_y() As Double
        Get
            Return p_y.Min
        End Get
    End Property

    Friend Overridable Sub eat(ByVal point2d As Point2d)
        p_x.Add(point2d.X)
        p_y.Add(point2d.Y)
    End Sub

    Friend Overridable Sub eat(ByVal point3d As Point3d)
        p_x.Add(point3d.X)
        p_y.Add(point3d.Y)
    End Sub

    Friend Overridable Sub eat(ByVal pline As Polyline)
        Dim n As Integer = pline.NumberOfVertices
        ' Take vertices (0,0), (4,0) and (0,3). This loop adds three X and three Y values, which
        ' gives min_x 0, max_x 4, min_y 0 and max_y 3.
        For i As Integer = 0 To n - 1 Step 1
            p_x.Add(pline.GetPoint2dAt(i).X)
            p_y.Add(pline.GetPoint2dAt(i).Y)
        Next
    End Sub
End Class
