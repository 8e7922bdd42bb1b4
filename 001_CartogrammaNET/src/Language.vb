''' <summary>
''' Holds language-dependent text as plain string fields, split across three classes: command-line
''' prompts and rejection messages for picking points, polylines, surfaces, axes and splitter
''' objects; headings for a table; and one interface label. Each class carries an XmlRoot attribute,
''' so System.Xml.Serialization reads and writes it under its own root element name. Every field is
''' exposed through a get/set property with no checks, defaults or conversions. The classes share no
''' state, the order in which properties are set does not matter, and any text left unassigned stays
''' Nothing.
''' </summary>
<System.Xml.Serialization.XmlRoot("Cartogramma.NET_Language_Commands")> _
Friend Class lngmsgcmdclass
    'Cartogramma.NET_Language_Commands
    'Нужно указать точку в окно чертежа
    'Line1: Укажите точку:
    Private p_pickpoint As String
    'Нужно указать полилинию
    'Line1: Укажите полилинию:
    Private p_pickpline As String
    'Сообщение о некорректно выбранном объекте при выборе полилинии
    'Line1: Полилиния не распознана. Пожалуйста, выберите полилинию:
    Private p_pickplinerehectmess As String
    'Нужно указать поверхность
    Private p_picksurf As String
    'Сообщение о некорректно выбранном объекте при выборе поверхности
    Private p_picksurfrejectmess As String
    'Сообщение о незамкнутой полилинии
    Private p_plinenotclosed As String
    ''' <summary>
    ''' Exposed through PLineNotClosed2; unlike its neighbours it has no sample text above it, so
    ''' its wording comes only from whatever assigns the property.
    ''' </summary>
    Private p_plinenotclosed2 As String
    'Выберите объекты картограммы на удаление:
    Private p_seleccartentfordelete As String
    'Выберите объекты картограммы для изменения или удаления:
    Private p_selectcartentforedit As String
    'Укажите ось по двум любым точкам:
    Private p_selectangle As String
    'Укажите точку вставки слева от объекта-табличной строки:
    Private p_pickptableinsertionpoint As String
    'Укажите ось по двум любым точкам:
    Private p_selectptableangle As String
    'Создание картограммы. Укажите объекты-разделители (полилинии или окружности методом последовательного выбора):
    Private p_selectsplitters As String
    'В наборе выбранных объектов не обнаружено ни одного доступного примитива (линии /Polyline /FeatureLine /Alignment). Пожалуйста, повторите выбор:
    Private p_selectsplittersreject As String
    'Выберите объекты-разделители (линии методом последовательного выбора):
    Private p_selectsplittersexistline As String


    'Выберите объекты-разделители (полилинии методом последовательного выбора):
    Private p_selectsplittersexistpolyline As String
    'Выберите объекты-разделители (линии профиля трубопровода методом последовательного выбора):
    Private p_selectsplittersexistfeatline As String
    'Выберите объекты-разделители (линии заданного в плане пути методом последовательного выбора):
    Private p_selectsplittersexistalignment As String
    ''' <summary>
    ''' An explicit parameterless constructor that does nothing, so every field starts as Nothing;
    ''' XmlSerializer needs such a constructor to create the instance before it fills the members.
    ''' </summary>
    Sub New()

    End Sub
    ''' <summary>
    ''' Each property below passes straight through: the getter returns its backing field and the
    ''' setter stores the value unchanged, so Nothing or an empty string comes back exactly as it
    ''' was given.
    ''' </summary>
    Friend Property PickPoint() As String
        Get
            Return p_pickpoint
        End Get
        Set(ByVal value As String)
            p_pickpoint = value
        End Set
    End Property

    Friend Property PickPLine() As String
        Get
            Return p_pickpline
        End Get
        Set(ByVal value As String)
            p_pickpline = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by p_pickplinerehectmess, whose spelling differs from the property name, so search
    ''' for the field name when tracing where this text is stored.
    ''' </summary>
    Friend Property PickPLineRejectMessage() As String
        Get
            Return p_pickplinerehectmess
        End Get
        Set(ByVal value As String)
            p_pickplinerehectmess = value
        End Set
    End Property
    Friend Property PickSurface() As String
        Get
            Return p_picksurf
        End Get
        Set(ByVal value As String)
            p_picksurf = value
        End Set
    End Property
    Friend Property PickSurfaceRejectMessage() As String
        Get
            Return p_picksurfrejectmess
        End Get
        Set(ByVal value As String)
            p_picksurfrejectmess = value
        End Set
    End Property
    ''' <summary>
    ''' The message for a polyline that is not closed; it is stored apart from PLineNotClosed2, so
    ''' setting one never changes the other.
    ''' </summary>
    Friend Property PLineNotClosed() As String
        Get
            Return p_plinenotclosed
        End Get
        Set(ByVal value As String)
            p_plinenotclosed = value
        End Set
    End Property
    Friend Property PLineNotClosed2() As String
        Get
            Return p_plinenotclosed2
        End Get
        Set(ByVal value As String)
            p_plinenotclosed2 = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by p_seleccartentfordelete, whose spelling differs from the field behind
    ''' SelectCartEntForEdit.
    ''' </summary>
    Friend Property SelectCartEntForDelete() As String
        Get
            Return p_seleccartentfordelete
        End Get
        Set(ByVal value As String)
            p_seleccartentfordelete = value
        End Set
    End Property
    Friend Property SelectCartEntForEdit() As String
        Get
            Return p_selectcartentforedit
        End Get
        Set(ByVal value As String)
            p_selectcartentforedit = value
        End Set
    End Property
    ''' <summary>
    ''' SelectAngle and SelectPTableAngle hold separate copies of the same sample prompt for picking
    ''' an axis by two points, so editing one text leaves the other as it was.
    ''' </summary>
    Friend Property SelectAngle() As String
        Get
            Return p_selectangle
        End Get
        Set(ByVal value As String)
            p_selectangle = value
        End Set
    End Property
    ''' <summary>
    ''' The prompt asking for the insertion point of the table row; it is paired with
    ''' SelectPTableAngle, which gives the axis.
    ''' </summary>
    Friend Property PickPTableInsertionPoint() As String
        Get
            Return p_pickptableinsertionpoint
        End Get
        Set(ByVal value As String)
            p_pickptableinsertionpoint = value
        End Set
    End Property
    Friend Property SelectPTableAngle() As String
        Get
            Return p_selectptableangle
        End Get
        Set(ByVal value As String)
            p_selectptableangle = value
        End Set
    End Property
    ''' <summary>
    ''' The general prompt for choosing splitters when a cartogram is created; SelectSplittersReject
    ''' covers a selection with none of the accepted entity types, and the four SelectSplittersExist
    ''' properties each ask for only one kind of entity.
    ''' </summary>
    Friend Property SelectSplitters() As String
        Get
            Return p_selectsplitters
        End Get
        Set(ByVal value As String)
            p_selectsplitters = value
        End Set
    End Property
    Friend Property SelectSplittersReject() As String
        Get
            Return p_selectsplittersreject
        End Get
        Set(ByVal value As String)
            p_selectsplittersreject = value
        End Set
    End Property
    Friend Property SelectSplittersExistLine() As String
        Get
            Return p_selectsplittersexistline
        End Get
        Set(ByVal value As String)
            p_selectsplittersexistline = value
        End Set
    End Property
    Friend Property SelectSplittersExistPolyLine() As String
        Get
            Return p_selectsplittersexistpolyline
        End Get
        Set(ByVal value As String)
            p_selectsplittersexistpolyline = value
        End Set
    End Property


    Friend Property SelectSplittersExistFeatLine() As String
        Get
            Return p_selectsplittersexistfeatline
        End Get
        Set(ByVal value As String)
            p_selectsplittersexistfeatline = value
        End Set
    End Property
    ''' <summary>
    ''' The last of the four single-kind splitter prompts; as with the others, an unassigned value
    ''' is returned as Nothing.
    ''' </summary>
    Friend Property SelectSplittersExistAlignment() As String
        Get
            Return p_selectsplittersexistalignment
        End Get
        Set(ByVal value As String)
            p_selectsplittersexistalignment = value
        End Set
    End Property


End Class

''' <summary>
''' Heading strings for a table, serialized under the root Cartogramma.NET_Language_Table; like the
''' command class, its properties only get and set their fields.
''' </summary>
<System.Xml.Serialization.XmlRoot("Cartogramma.NET_Language_Table")> _
Friend Class tableclass
    Private p_summ As String
    Private p_fill As String
    Private p_cut As String
    Private p_pointnumber As String
    Private p_egpoint As String
    Private p_fgpoint As String
    Private p_deltapoint As String
    ''' <summary>
    ''' Parameterless constructor that XmlSerializer can call; all seven headings start as Nothing
    ''' until they are assigned.
    ''' </summary>
    Sub New()

    End Sub
    ''' <summary>
    ''' Like every heading property here, this one stores the text as given; no heading is built
    ''' from another, so each must be set on its own.
    ''' </summary>
    Friend Property Summ() As String
        Get
            Return p_summ
        End Get
        Set(ByVal value As String)
            p_summ = value
        End Set
    End Property
    Friend Property Fill() As String
        Get
            Return p_fill
        End Get
        Set(ByVal value As String)
            p_fill = value
        End Set
    End Property
    Friend Property Cut() As String
        Get
            Return p_cut
        End Get
        Set(ByVal value As String)
            p_cut = value
        End Set
    End Property
    Friend Property PointNumber() As String
        Get
            Return p_pointnumber
        End Get
        Set(ByVal value As String)
            p_pointnumber = value
        End Set
    End Property
    Friend Property EGPoint() As String
        Get
            Return p_egpoint
        End Get
        Set(ByVal value As String)
            p_egpoint = value
        End Set
    End Property
    Friend Property FGPoint() As String
        Get
            Return p_fgpoint
        End Get
        Set(ByVal value As String)
            p_fgpoint = value
        End Set
    End Property
    ''' <summary>
    ''' The last of the seven pass-through heading properties; the setter does no trimming or
    ''' validation.
    ''' </summary>
    Friend Property DeltaPoint() As String
        Get
            Return p_deltapoint
        End Get
        Set(ByVal value As String)
            p_deltapoint = value
        End Set
    End Property
End Class

''' <summary>
''' Interface text, serialized under the root Cartogramma.NET_Language_Interface; it holds a single
''' string, exposed through Splitters.
''' </summary>
<System.Xml.Serialization.XmlRoot("Cartogramma.NET_Language_Interface")> _
Friend Class interfaceclass
    Private p_splitters As String
    ''' <summary>
    ''' Empty parameterless constructor, as in the other two classes, so the one field starts as
    ''' Nothing.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Pass-through property: the setter stores the value unchanged and the getter returns it, or
    ''' Nothing if it was never set.
    ''' </summary>
    Friend Property Splitters() As String
        Get
            Return p_splitters
        End Get
        Set(ByVal value As String)
            p_splitters = value
        End Set
    End Property
End Class
