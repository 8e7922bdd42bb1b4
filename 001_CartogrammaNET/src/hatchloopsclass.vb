Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Class hatchloopsclass
    Private p_isfill As Boolean
    Private p_outer As ObjectId
    Private p_inner_text As ObjectId
    ''' <summary>
    ''' Starts empty, so Inner is not Nothing unless the setter is given Nothing.
    ''' </summary>
    Private p_inner As New List(Of ObjectId)
    ''' <summary>
    ''' This Hatch is only a holder for settings and is not added to any database here.
    ''' </summary>
    Private p_hatchsettings As New Hatch
    ''' <summary>
    ''' Свойство, хранящее информаацию првоходит ли основной контур штриховки
    ''' по границам вложенного контура
    ''' </summary>
    Friend Property IsFill() As Boolean
        Get
            Return p_isfill
        End Get
        Set(ByVal value As Boolean)
            p_isfill = value
        End Set
    End Property
    ''' <summary>
    ''' Внешняя линия штриховки
    ''' </summary>
    Friend Property Outer() As ObjectId
        Get
            Return p_outer
        End Get
        Set(ByVal value As ObjectId)
            p_outer = value
        End Set
    End Property

    ''' <summary>
    ''' Выноска объекта учета
    ''' </summary>
    Friend Property Inner_Text() As ObjectId
        Get
            Return p_inner_text
        End Get
        Set(ByVal value As ObjectId)
            p_inner_text = value
        End Set
    End Property

    ''' <summary>
    ''' Коллекция границ точеной площади расположенной внутри контура штриховки 
    ''' </summary>
    Friend Property Inner() As List(Of ObjectId)
        Get
            Return p_inner
        End Get
        Set(ByVal value As List(Of ObjectId))
            ' The given list itself is stored, so later changes the caller makes to it show up
            ' here.
            p_inner = value
        End Set
    End Property
    ''' <summary>
    ''' Свойство, хранящее настройки штркховки
    ''' </summary>
    Friend Property HatchSettings() As Hatch
        Get
            Return p_hatchsettings
        End Get
        Set(ByVal value As Hatch)
            p_hatchsettings = value
        End Set
    End Property
    
End Class
