''' <summary>
''' Holds four separate lists that group entities by type: AutoCAD lines and polylines, and Civil 3D
''' feature lines and alignments. Each list starts empty. Each property getter returns the stored
''' list reference itself, and each setter replaces that reference.
''' </summary>
Friend Class SplittersClass
    Private p_lines As New List(Of Autodesk.AutoCAD.DatabaseServices.Line)
    Private p_polylines As New List(Of Autodesk.AutoCAD.DatabaseServices.Polyline)
    Private p_featurelines As New List(Of Autodesk.Civil.DatabaseServices.FeatureLine)
    Private p_alignments As New List(Of Autodesk.Civil.DatabaseServices.Alignment)

    Friend Property Lines() As List(Of Autodesk.AutoCAD.DatabaseServices.Line)
        Set(ByVal value As List(Of Autodesk.AutoCAD.DatabaseServices.Line))
            ' Assigning Nothing replaces the list, so later reads of this property return Nothing
            ' instead of an empty list.
            p_lines = value
        End Set
        Get
            ' The caller gets the same list object, so adding or removing items through it changes
            ' this object's contents directly.
            Return p_lines
        End Get
    End Property


    Friend Property Polylines() As List(Of Autodesk.AutoCAD.DatabaseServices.Polyline)
        Set(ByVal value As List(Of Autodesk.AutoCAD.DatabaseServices.Polyline))
            p_polylines = value
        End Set
        Get
            Return p_polylines
        End Get
    End Property


    Friend Property FeatureLines() As List(Of Autodesk.Civil.DatabaseServices.FeatureLine)
        Set(ByVal value As List(Of Autodesk.Civil.DatabaseServices.FeatureLine))
            p_featurelines = value
        End Set
        Get
            Return p_featurelines
        End Get
    End Property


    Friend Property Alignments() As List(Of Autodesk.Civil.DatabaseServices.Alignment)
        Set(ByVal value As List(Of Autodesk.Civil.DatabaseServices.Alignment))
            p_alignments = value
        End Set
        Get
            Return p_alignments
        End Get
    End Property

End Class
