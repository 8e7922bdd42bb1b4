' Builds the add-in's user-facing text in English or Russian, chosen from the AutoCAD product
' locale, and keeps it in string properties and in nested message, ribbon and table holder objects
' that other code reads. The constructor fills everything. It first reads the active Civil 3D
' drawing's distance, area and volume units into two-entry abbreviation arrays. Then, in one
' language branch, it writes captions straight onto whichever of the three dialogs were passed in
' and fills the string members. Both branches fill the same members, so every string is set
' whichever language is chosen.
Imports System.Xml.Serialization

''' <summary>
''' Holds one complete set of strings for the language picked at construction; nothing is recomputed
''' afterwards, so a changed drawing unit needs a new instance. The Messages, Ribbon, Table and
''' cInterface holders are created inline, so they already exist when the constructor body assigns
''' into them.
''' </summary>
<XmlRoot("Cartogramma.NET_Language")> Friend Class LanguageClass

    ''' <summary>
    ''' Configuration-file error texts span several lines joined with vbLf and carry no leading line
    ''' feed, unlike the command-line prompts further down.
    ''' </summary>
    Friend Property XMLReadError As String
    Friend Property XMLWriteError As String

    Friend Property AppName As String


    'CartogrammaDialog
    Friend Property PBText As String
    ''' <summary>
    ''' PBText, PBText2 and PBText3 are three stage captions, in order: geometry calculation, points
    ''' calculation and drawing.
    ''' </summary>
    Friend Property PBText2 As String
    Friend Property PBText3 As String

    'Messages
    Friend Messages As New lngmsgclass
    'Ribbon
    Friend Ribbon As New ribbonclass
    'Table
    Friend Table As New tableclass
    'Interface
    Friend cInterface As New interfaceclass
    'Splitters
    'EditCartogram Line
    Friend Property Line As String
    '''EditCartogram Polyline
    Friend Property Polyline As String
    '''EditCartogram FeatureLine
    Friend Property FeatureLine As String
    '''EditCartogram Alignment
    Friend Property Alignment As String


    ''' <summary>
    ''' All three dialog arguments are optional; pass only the dialogs that need captions now, and
    ''' the string members are filled in any case. CivilApplication.ActiveDocument is read before
    ''' any argument is checked, so an open Civil 3D drawing is needed even when no dialog is
    ''' passed. Passing the same CartogrammaDialog twice appends its calculation-method items a
    ''' second time.
    ''' </summary>
    Friend Sub New(Optional ByRef D As CartogrammaDialog = Nothing, Optional ByRef D_Setts As SettingsDialog = Nothing, Optional ByRef D_Splitter As SplitterLinesDialog = Nothing)
        'AutoCAD language. By default this is in english
        Dim lng As lngenum
        ' Product locale 1049 selects Russian; every other locale falls back to English, so, for
        ' example, a German AutoCAD shows English text.
        If Autodesk.AutoCAD.Runtime.SystemObjects.DynamicLinker.ProductLcid = 1049 Then
            lng = lngenum.RUS
        Else
            lng = lngenum.ENG
        End If
        'Подготовка названий величин в принятых единицах
        Dim Document As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
        ' Each unit array holds the English abbreviation at index 0 and the Russian one at index
        ' 1, matching the two language branches below. A unit type not listed in its Select Case
        ' leaves both entries Nothing, and the unit suffix then comes out empty, e.g. "Square side
        ' length, :".
        Dim distunits(1) As String, areaunits(1) As String, volunits(1) As String
        'Единицы длины
        Select Case Document.Settings.DrawingSettings.AmbientSettings.Distance.Unit.Value
            ' The distance unit feeds the square-side label and the settings dialog's distance
            ' unit label; a drawing in Meter yields {"m", "м"}.
            Case Autodesk.Civil.LinearUnitType.Centimeter
                distunits = {"cm", "см"}
            Case Autodesk.Civil.LinearUnitType.Decimeter
                distunits = {"dm", "дм"}
            Case Autodesk.Civil.LinearUnitType.Foot
                distunits = {"ft", "фт"}
            Case Autodesk.Civil.LinearUnitType.Inch
                distunits = {"in", "дюйм"}
            Case Autodesk.Civil.LinearUnitType.Kilometer
                distunits = {"km", "км"}
            Case Autodesk.Civil.LinearUnitType.Meter
                distunits = {"m", "м"}
            Case Autodesk.Civil.LinearUnitType.Mile
                distunits = {"mi", "миля"}
            Case Autodesk.Civil.LinearUnitType.Millimeter
                distunits = {"mm", "мм"}
            Case Autodesk.Civil.LinearUnitType.Yard
                distunits = {"yard", "ярд"}
        End Select
        'Единицы площади
        Select Case Document.Settings.DrawingSettings.AmbientSettings.Area.Unit.Value
            Case Autodesk.Civil.AreaUnitType.Acre
                areaunits = {"ac", "акр"}
            Case Autodesk.Civil.AreaUnitType.Hectare
                areaunits = {"ha", "га"}
            Case Autodesk.Civil.AreaUnitType.SquareFoot
                areaunits = {"sq.ft", "кв.фт"}
            Case Autodesk.Civil.AreaUnitType.SquareKilometer
                areaunits = {"sq.km", "кв.км"}
            Case Autodesk.Civil.AreaUnitType.SquareMeter
                areaunits = {"sq.m", "кв.м"}
            Case Autodesk.Civil.AreaUnitType.SquareMile
                areaunits = {"sq.mi", "кв.миля"}
            Case Autodesk.Civil.AreaUnitType.SquareYard
                areaunits = {"sq.yard", "кв.ярд"}
        End Select
        'Единицы объема
        Select Case Document.Settings.DrawingSettings.AmbientSettings.Volume.Unit.Value
            ' Only cubic foot, cubic meter and cubic yard are mapped; any other volume unit leaves
            ' the settings dialog's volume unit label blank.
            Case Autodesk.Civil.VolumeUnitType.CubicFoot
                volunits = {"cub.foot", "куб.фут"}
            Case Autodesk.Civil.VolumeUnitType.CubicMeter
                volunits = {"cub.m", "куб.м"}
            Case Autodesk.Civil.VolumeUnitType.CubicYard
                volunits = {"cub.yard", "куб.ярд"}
        End Select
        ' Both branches set the same members in the same groups. A member added to one branch must
        ' also be added to the other, or it stays Nothing for that language.
        Select Case lng
            Case lngenum.ENG
                ' Captions are written only onto dialogs that were actually passed; a null
                ' argument skips its whole block.
                If D IsNot Nothing Then
                    'CartogrammaDialog
                    D.Text = "Draw cartogram 2017"
                    D.GB_Main.Text = "Input data"
                    D.Label_SurfaceEG.Text = "Ground surface:"
                    D.Label_SurfaceFG.Text = "Designed surface:"
                    D.Label_Boundary.Text = "Cartogram boundary:"
                    D.Label_StartPoint.Text = "Mesh origin point:"
                    D.Label_Angle.Text = "Cartogram angle, degree:"
                    D.GB_Settings.Text = "Settings"
                    D.Label_CalcMeth.Text = "Calculation method:"
                    ' The suffix follows the drawing's distance unit: with Foot this reads "Square
                    ' side length, ft:".
                    D.Label_SquareSize.Text = "Square side length, " + distunits(0) + ":"
                    D.ChB_HatchCut.Text = "Hatch in cut:"
                    D.ChB_HatchFill.Text = "Hatch in fill:"
                    D.OK_Button.Text = "OK"
                    D.Cancel_Button.Text = "Cancel"
                    D.Label_BoundaryNotSelected.Text = "Not selected!"
                    D.Label_StartPointNotSelected.Text = "Not selected!"
                    ' Items are appended to whatever the combo box already holds, in this fixed
                    ' order. SelectedIndex below indexes into this list, so swapping these two
                    ' lines changes which method is preselected.
                    D.CB_CalcMeth.Items.Add("Triangulation")
                    D.CB_CalcMeth.Items.Add("Square-sampling")
                    ' The enum value is used directly as the list position, so
                    ' CalculationMethodEnum.Triangles has to match the index of the triangulation
                    ' item.
                    D.CB_CalcMeth.SelectedIndex = CalculationMethodEnum.Triangles
                    D.btn_settings.Text = "Settings"
                    D.btn_splitterlines.Text = "Splitter Lines"
                    ' cInterface.Splitters copies the button caption, so it is set only when a
                    ' CartogrammaDialog is passed; otherwise it keeps whatever interfaceclass
                    ' initialised it to.
                    cInterface.Splitters = D.btn_splitterlines.Text
                    D.ChB_BoundaryPointsTable.Text = "Create boundary points table"
                    D.chb_autoupdate.Text = "Auto update"
                End If
                If D_Setts IsNot Nothing Then
                    'SettingsDialog
                    D_Setts.Text = "Settings"
                    D_Setts.GB_EGSettings.Text = "EG Points"
                    D_Setts.GB_FGSettings.Text = "FG Points"
                    D_Setts.GB_DeltaSettings.Text = "Delta Points"
                    D_Setts.GB_VolumeSettings.Text = "Volume"
                    D_Setts.GB_CommonSettings.Text = "Common"
                    D_Setts.GB_HatchFillSettings.Text = "Fill hatch"
                    D_Setts.GB_HatchCutSettings.Text = "Cut hatch"
                    D_Setts.gb_contoursettings.Text = "Contours"
                    D_Setts.Label_EGPointTextHeight.Text = "Text height:"
                    D_Setts.Label_EGPointTextPrecision.Text = "Precision:"
                    D_Setts.Label_EGPointTextStyle.Text = "Text style:"
                    D_Setts.Label_FGPointTextHeight.Text = "Text height:"
                    D_Setts.Label_FGPointTextPrecision.Text = "Precision:"
                    D_Setts.Label_FGPointTextStyle.Text = "Text style:"
                    D_Setts.Label_DeltaPointTextHeight.Text = "Text height:"
                    D_Setts.Label_DeltaPointTextPrecision.Text = "Precision:"
                    D_Setts.Label_DeltaPointTextStyle.Text = "Text style:"
                    D_Setts.Label_VolumePointTextHeight.Text = "Text height:"
                    D_Setts.Label_VolumePointTextPrecision.Text = "Precision:"
                    D_Setts.Label_VolumePointTextStyle.Text = "Text style:"
                    D_Setts.ChB_MinDist.Text = "Min points distance:"
                    D_Setts.ChB_CntrPoints.Text = "contour points"
                    D_Setts.Label_MinVolVal.Text = "Min volume:"
                    ' Unit labels show only the bare abbreviation, e.g. "cub.m" and "m" for a
                    ' metric drawing.
                    D_Setts.Label_VolUnit.Text = volunits(0)
                    D_Setts.Label_DistUnit.Text = distunits(0)
                    D_Setts.ChB_PointsTableInsertion.Text = "Specify insertion point of boundary points table"
                    D_Setts.ChB_ElevationGrouping.Text = "Elevations grouping"
                    D_Setts.Label_HatchFillScale.Text = "Scale:"
                    D_Setts.Label_HatchFillAngle.Text = "Angle:"
                    D_Setts.Label_HatchCutScale.Text = "Scale:"
                    D_Setts.Label_HatchCutAngle.Text = "Angle:"
                    D_Setts.label_contlts.Text = "Linetype scale:"
                    D_Setts.OK_Button.Text = "OK"
                    D_Setts.Cancel_Button.Text = "Cancel"
                End If
                ' The splitter list view must already contain at least three groups. Groups(0) to
                ' Groups(2) are indexed directly, and an index out of range throws.
                If D_Splitter IsNot Nothing Then
                    'SplitterLinesDialog
                    D_Splitter.Text = "Splitter Lines"
                    D_Splitter.LVColumn_LineType.Text = "Splitter Lines"
                    D_Splitter.LVColumn_Length.Text = "Length"
                    ' Group order is fixed: 0 for lines and polylines, 1 for feature lines, 2 for
                    ' alignments. The Russian branch uses the same order.
                    D_Splitter.LV_Splitters.Groups(0).Header = "Lines & Polylines"
                    D_Splitter.LV_Splitters.Groups(1).Header = "Feature Lines"
                    D_Splitter.LV_Splitters.Groups(2).Header = "Alignments"
                    D_Splitter.OK_Button.Text = "OK"
                    D_Splitter.Cancel_Button.Text = "Cancel"
                End If

                'Application
                AppName = "Cartogram 2017"
                ' Ends as a yes/no question about overwriting the file with defaults, whereas the
                ' write error below is a plain statement.
                XMLReadError = "Unable to read the configuration file, perhaps it corrupted!" & vbLf & "The application will run with the default settings." & vbLf & vbLf & "Overwrite the configuration file with default values" & ChrW(&H200B) & ChrW(&H200B) & "?"
                XMLWriteError = "Unable to write the configuration file, perhaps access to path is denied!" & vbLf & "Cartogram will be created with the default settings."


                'CartogrammaDialog
                PBText = "Cartogram geometry calculation..."
                PBText2 = "Cartogram points calculation..."
                PBText3 = "Cartogram drawing..."

                'EditCartogram Line
                Line = "Line"
                'EditCartogram Polyline
                Polyline = "Polyline"
                'EditCartogram FeatureLine
                FeatureLine = "Feature line"
                'EditCartogram Alignment
                Alignment = "Alignment"

                'Messages
                Messages.AppInitError = "AutoCAD Civil 3D 2017 initialization error!"
                ' General messages have no leading line feed, unlike the EditCartogram and
                ' command-line texts below.
                Messages.NoSurfaces = "This drawing does not contains any surfaces!"
                Messages.SameSurf = "Compare Surface must be different than Base Surface!"
                Messages.Selected = "Selected"
                Messages.AngleNotDouble = "Catrogram angle must be a numeric!"
                Messages.SquareSizeNotDouble = "Catrogram square size must be a numeric!"
                Messages.ValueNotDouble = "Value must be a numeric!"
                Messages.ValueMustBePositive = "Value must be positive!"
                Messages.NoHatchPatterns = "Not found any hatch patterns!"
                Messages.UnableHatch = "Failed to create hatch!"

                'EditCartogram
                Messages.BoundaryNotSelected = vbLf & "Boundary not selected!"
                ' A leading vbLf makes the text start on a fresh line when written to the AutoCAD
                ' command window after earlier output.
                Messages.OriginPointNotSelected = vbLf & "Origin point not selected!"
                Messages.SelectedEntNotCart = vbLf & "Selected entity does not belong to any cartogram!"

                'Messages.CommandLine
                Messages.CommandLine.PickPoint = vbLf & "Specify mesh origin point:"
                ' Prompts for interactive picks; where a pick can be refused, a matching reject
                ' message sits next to the prompt.
                Messages.CommandLine.PickPLine = vbLf & "Select cartogram boundary (polyline):"
                Messages.CommandLine.PickPLineRejectMessage = vbLf & "Cartgram boundary must be polyline only!"
                Messages.CommandLine.PickSurface = vbLf & "Select surface:"
                Messages.CommandLine.PickSurfaceRejectMessage = vbLf & "Selected entity is not surface!"
                Messages.CommandLine.PLineNotClosed = vbLf & "Selected polyline is not closed and can't be used as boundary!"
                ' PLineNotClosed2 repeats PLineNotClosed without the leading line feed and adds a
                ' question about closing the polyline, so it reads as a two-line yes/no prompt.
                Messages.CommandLine.PLineNotClosed2 = "Selected polyline is not closed and can't be used as boundary!" & vbLf & "Set selected polyline closed?"
                Messages.CommandLine.SelectCartEntForDelete = vbLf & "Select any cartogramm entity:"
                ' The delete and edit selection prompts have identical text but stay separate
                ' members, so either can be reworded alone.
                Messages.CommandLine.SelectCartEntForEdit = vbLf & "Select any cartogramm entity:"
                Messages.CommandLine.SelectAngle = vbLf & "Specify cartogram angle:"
                Messages.CommandLine.PickPTableInsertionPoint = vbLf & "Specify table insertion point:"
                Messages.CommandLine.SelectPTableAngle = vbLf & "Specify table angle:"
                Messages.CommandLine.SelectSplitters = vbLf & "Select line, polyline, feature line or alignment:"
                Messages.CommandLine.SelectSplittersReject = vbLf & "Selected entity must be line, polyline, feature line or alignment..."
                ' There is one duplicate message per splitter object type, reported when an object
                ' already in the list is picked again.
                Messages.CommandLine.SelectSplittersExistLine = vbLf & "Selected line already was added..."
                Messages.CommandLine.SelectSplittersExistPolyLine = vbLf & "Selected polyline already was added..."
                Messages.CommandLine.SelectSplittersExistFeatLine = vbLf & "Selected feature line was added..."
                Messages.CommandLine.SelectSplittersExistAlignment = vbLf & "Selected alignment was added..."

                'Ribbon
                Ribbon.TabName = "Cartogram"
                ' The tab and the panel share one caption in each language.
                Ribbon.PanelName = "Cartogram"
                Ribbon.Button_Create_Name = "Create"
                Ribbon.Button_Edit_Name = "Edit"
                Ribbon.Button_Delete_Name = "Delete"

                'Table
                Table.Fill = "Fill"
                Table.Cut = "Cut"
                ' \U+00B3 is AutoCAD's text escape for a Unicode character, here the superscript
                ' three, so the header renders as "summ, m³" in a drawing. The unit is fixed to
                ' cubic meters rather than taken from volunits.
                Table.Summ = "summ, m\U+00B3"
                Table.PointNumber = "Point No"
                Table.EGPoint = "EG point"
                Table.FGPoint = "FG point"
                Table.DeltaPoint = "Delta point"

            ' The Russian branch mirrors the English one member for member and reads index 1 of
            ' the unit arrays.
            Case lngenum.RUS
                If D IsNot Nothing Then
                    'CartogrammaDialog
                    D.Text = "Картограмма 2017"
                    D.GB_Main.Text = "Данные"
                    D.Label_SurfaceEG.Text = "Черная поверхность:"
                    D.Label_SurfaceFG.Text = "Красная поверхность:"
                    D.Label_Boundary.Text = "Граница картограммы:"
                    D.Label_StartPoint.Text = "Начальная точка:"
                    D.Label_Angle.Text = "Угол поворота, градусы:"
                    D.GB_Settings.Text = "Параметры"
                    D.Label_CalcMeth.Text = "Метод расчета:"
                    ' With Meter as the distance unit this reads "Сторона квадрата, м:".
                    D.Label_SquareSize.Text = "Сторона квадрата, " + distunits(1) + ":"
                    D.ChB_HatchCut.Text = "Штриховка выемки:"
                    D.ChB_HatchFill.Text = "Штриховка насыпи:"
                    D.OK_Button.Text = "OK"
                    D.Cancel_Button.Text = "Отмена"
                    D.Label_BoundaryNotSelected.Text = "Не выбран!"
                    D.Label_StartPointNotSelected.Text = "Не выбрана!"
                    D.CB_CalcMeth.Items.Add("Триангуляция")
                    D.CB_CalcMeth.Items.Add("Метод квадратов")
                    ' Same item order and preselection as the English branch, so a given combo
                    ' index means the same method in both languages.
                    D.CB_CalcMeth.SelectedIndex = CalculationMethodEnum.Triangles
                    D.btn_settings.Text = "Настройки"
                    D.btn_splitterlines.Text = "Линии разделения"
                    ' Kept in step with the Russian button caption, on the same condition as in
                    ' the English branch.
                    cInterface.Splitters = D.btn_splitterlines.Text
                    D.ChB_BoundaryPointsTable.Text = "Создать таблицу отметок по границе"
                    D.chb_autoupdate.Text = "Автоматическое обновление"
                End If
                'SettingsDialog
                If D_Setts IsNot Nothing Then
                    'SettingsDialog
                    D_Setts.Text = "Настройки"
                    D_Setts.GB_EGSettings.Text = "Черные отметки"
                    D_Setts.GB_FGSettings.Text = "Красные отметки"
                    D_Setts.GB_DeltaSettings.Text = "Разница отметок"
                    D_Setts.GB_VolumeSettings.Text = "Объем"
                    D_Setts.GB_CommonSettings.Text = "Общие"
                    D_Setts.GB_HatchFillSettings.Text = "Штриховка насыпи"
                    D_Setts.GB_HatchCutSettings.Text = "Штриховка выемки"
                    D_Setts.gb_contoursettings.Text = "Нулевые горизонтали"
                    D_Setts.Label_EGPointTextHeight.Text = "Высота текста:"
                    D_Setts.Label_EGPointTextPrecision.Text = "Точность:"
                    D_Setts.Label_EGPointTextStyle.Text = "Стиль текста:"
                    D_Setts.Label_FGPointTextHeight.Text = "Высота текста:"
                    D_Setts.Label_FGPointTextPrecision.Text = "Точность:"
                    D_Setts.Label_FGPointTextStyle.Text = "Стиль текста:"
                    D_Setts.Label_DeltaPointTextHeight.Text = "Высота текста:"
                    D_Setts.Label_DeltaPointTextPrecision.Text = "Точность:"
                    D_Setts.Label_DeltaPointTextStyle.Text = "Стиль текста:"
                    D_Setts.Label_VolumePointTextHeight.Text = "Высота текста:"
                    D_Setts.Label_VolumePointTextPrecision.Text = "Точность:"
                    D_Setts.Label_VolumePointTextStyle.Text = "Стиль текста:"
                    D_Setts.ChB_MinDist.Text = "Min расстояние:"
                    D_Setts.ChB_CntrPoints.Text = "точки горизонталей"
                    D_Setts.Label_MinVolVal.Text = "Min объем:"
                    ' Russian abbreviations from index 1, e.g. "куб.м" and "м" for a metric
                    ' drawing.
                    D_Setts.Label_VolUnit.Text = volunits(1)
                    D_Setts.Label_DistUnit.Text = distunits(1)
                    D_Setts.ChB_PointsTableInsertion.Text = "Указать точку вставки таблицы отметок по границе"
                    D_Setts.ChB_ElevationGrouping.Text = "Группировка отметок"
                    D_Setts.Label_HatchFillScale.Text = "Масштаб:"
                    D_Setts.Label_HatchFillAngle.Text = "Угол поворота:"
                    D_Setts.Label_HatchCutScale.Text = "Масштаб:"
                    D_Setts.Label_HatchCutAngle.Text = "Угол поворота:"
                    D_Setts.label_contlts.Text = "Масштаб типа линии:"
                    D_Setts.OK_Button.Text = "OK"
                    D_Setts.Cancel_Button.Text = "Отмена"
                End If
                'SplitterLinesDialog
                If D_Splitter IsNot Nothing Then
                    'SplitterLinesDialog
                    D_Splitter.Text = "Линии разделения"
                    D_Splitter.LVColumn_LineType.Text = "Линии разделения"
                    D_Splitter.LVColumn_Length.Text = "Длина"
                    ' Same 0 to 2 group order as the English branch: lines and polylines, feature
                    ' lines, alignments.
                    D_Splitter.LV_Splitters.Groups(0).Header = "Отрезки & полилинии"
                    D_Splitter.LV_Splitters.Groups(1).Header = "Характерные линии"
                    D_Splitter.LV_Splitters.Groups(2).Header = "Трассы"
                    D_Splitter.OK_Button.Text = "OK"
                    D_Splitter.Cancel_Button.Text = "Отмена"
                End If

                'Application
                AppName = "Картограмма 2017"
                XMLReadError = "Не удалось прочитать файл настроек, возможно, он поврежден!" & vbLf & "Приложение будет запущено с настройками по умолчанию." & vbLf & vbLf & "Перезаписать файл настроек значениями по умолчанию?"
                XMLWriteError = "Не удалось сохранить файл настроек, возможно, к нему ограничен доступ!" & vbLf & "Картограмма будет построена с настройками по умолчанию."

                'EditCartogram Line
                Line = "Отрезок"
                'EditCartogram Polyline
                Polyline = "Полилиния"
                'EditCartogram FeatureLine
                FeatureLine = "Характерная линия"
                'EditCartogram Alignment
                Alignment = "Трасса"

                'CartogrammaDialog
                PBText = "Расчет геометрии картограммы..."
                PBText2 = "Расчет точек картограммы..."
                PBText3 = "Вычерчивание картограммы..."

                'Messages
                Messages.AppInitError = "Ошибка инициализации AutoCAD Civil 3D 2017!"
                Messages.NoSurfaces = "Текущий чертеж не содержит поверхностей!"
                Messages.SameSurf = "Поверхность сравнения не может быть такой же, как базовая поверхность!"
                Messages.Selected = "Выбрана"
                Messages.AngleNotDouble = "Значение угла поворта должно быть числом!"
                Messages.SquareSizeNotDouble = "Значение стороны квадрата должно быть числом!"
                Messages.ValueNotDouble = "Значение должно быть числом!"
                Messages.ValueMustBePositive = "Значение должно быть положительным!"
                Messages.NoHatchPatterns = "Не найдено ни одной штриховки!"
                Messages.UnableHatch = "Не удалось создать штриховку!"

                'EditCartogram
                Messages.BoundaryNotSelected = vbLf & "Не выбрана граница!"
                Messages.OriginPointNotSelected = vbLf & "Не выбрана начальная точка!"
                Messages.SelectedEntNotCart = vbLf & "Выбранный элемент не принадлежит ни к одной картограмме!"

                'Messages.CommandLine
                Messages.CommandLine.PickPoint = vbLf & "Укажите точку начала сетки:"
                Messages.CommandLine.PickPLine = vbLf & "Выберите границу картограммы (полилиния):"
                Messages.CommandLine.PickPLineRejectMessage = vbLf & "Границей картограммы может быть только полилиния!"
                Messages.CommandLine.PickSurface = vbLf & "Выберите поверхность:"
                Messages.CommandLine.PickSurfaceRejectMessage = vbLf & "Выбранный объект не является поверхностью!"
                Messages.CommandLine.PLineNotClosed = vbLf & "Выбранная полилиния не замкнута и не может быть использована в качестве границы!"
                Messages.CommandLine.PLineNotClosed2 = "Выбранная полилиния не замкнута и не может быть использована в качестве границы!" & vbLf & "Замкнуть выбранную полилинию?"
                Messages.CommandLine.SelectCartEntForDelete = vbLf & "Выберите элемент картограммы:"
                Messages.CommandLine.SelectCartEntForEdit = vbLf & "Выберите элемент картограммы:"
                Messages.CommandLine.SelectAngle = vbLf & "Укажите угол поворота картограммы:"
                Messages.CommandLine.PickPTableInsertionPoint = vbLf & "Укажите точку вставки таблицы:"
                Messages.CommandLine.SelectPTableAngle = vbLf & "Укажите угол поворота таблицы:"
                Messages.CommandLine.SelectSplitters = vbLf & "Выберите отрезок, полилинию, характерную линию или трассу:"
                Messages.CommandLine.SelectSplittersReject = vbLf & "Выбранный элемент должен быть линией, полилинией, характерной линией или трассой..."
                Messages.CommandLine.SelectSplittersExistLine = vbLf & "Выбранный отрезок уже добавлен..."
                Messages.CommandLine.SelectSplittersExistPolyLine = vbLf & "Выбранная полилиния уже добавлена..."
                Messages.CommandLine.SelectSplittersExistFeatLine = vbLf & "Выбранная характерная линия уже добавлена..."
                Messages.CommandLine.SelectSplittersExistAlignment = vbLf & "Выбранная трасса уже добавлена..."

                'Ribbon
                Ribbon.TabName = "Картограмма"
                Ribbon.PanelName = "Картограмма"
                Ribbon.Button_Create_Name = "Создать"
                Ribbon.Button_Edit_Name = "Редактировать"
                Ribbon.Button_Delete_Name = "Удалить"

                'Table
                Table.Fill = "Насыпь"
                Table.Cut = "Выемка"
                ' Same escape as the English header, giving "всего, м³" in a drawing.
                Table.Summ = "всего, м\U+00B3"
                Table.PointNumber = "Номер точки"
                Table.EGPoint = "Черная отметка"
                Table.FGPoint = "Красная отметка"
                Table.DeltaPoint = "Разница отметок"

        End Select

    End Sub


End Class


''' <summary>
''' Holds the ribbon tab, panel and three button captions, reached through LanguageClass.Ribbon and
''' filled by its constructor.
''' </summary>
<XmlRoot("Cartogramma.NET_Language_Ribbon")> Friend Class ribbonclass
    'Ribbon
    Friend Property TabName As String
    Friend Property PanelName As String
    Friend Property Button_Create_Name As String
    Friend Property Button_Edit_Name As String
    Friend Property Button_Delete_Name As String
End Class

''' <summary>
''' Holds message strings reached through LanguageClass.Messages; command-line prompts sit one level
''' deeper, in CommandLine.
''' </summary>
<XmlRoot("Cartogramma.NET_Language_Messages")> Friend Class lngmsgclass
    Friend Property AppInitError As String
    Friend Property NoSurfaces As String
    Friend Property SameSurf As String
    Friend Property Selected As String
    Friend Property AngleNotDouble As String
    Friend Property SquareSizeNotDouble As String
    Friend Property ValueNotDouble As String
    Friend Property ValueMustBePositive As String
    Friend Property BoundaryNotSelected As String
    Friend Property OriginPointNotSelected As String
    Friend Property SelectedEntNotCart As String
    Friend Property NoHatchPatterns As String
    Friend Property UnableHatch As String
    ''' <summary>
    ''' Created inline with its owner, so the LanguageClass constructor can assign
    ''' Messages.CommandLine members without a null check.
    ''' </summary>
    Friend CommandLine As New lngmsgcmdclass
End Class
