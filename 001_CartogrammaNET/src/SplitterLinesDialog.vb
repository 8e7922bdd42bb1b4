Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Settings
Imports Autodesk.Civil
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' Add and Delete change CartDialog.Cartogramm.Splitters directly, so every change takes effect at
''' once. Cancel only sets the dialog result and does not restore the earlier lists.
''' </summary>
Public Class SplitterLinesDialog
#Region "Variables"
    ' Определение переменных, которые отслеживаются во все время выполнения кода
    ' CartDialog - окно редактирования картограммы
    ' Transaction - главная транзакция
    Private p_cartdialog As New CartogrammaDialog
    ''' <summary>
    ''' Set by the caller before the dialog is used. Every GetObject call here goes through it, and
    ''' the entities added to the splitter lists come from it, so they are usable only while that
    ''' transaction stays open.
    ''' </summary>
    Private p_trans As Transaction
#End Region

#Region "Properties"
    ' Определение свойств
    Friend Property CartDialog() As CartogrammaDialog
        Get
            Return p_cartdialog
        End Get
        Set(ByVal value As CartogrammaDialog)
            p_cartdialog = value
        End Set
    End Property
    ''' <summary>
    ''' Must be assigned before Button_Add is clicked, since picking and type checking both read
    ''' from it.
    ''' </summary>
    Friend Property Transaction() As Transaction
        Get
            Return p_trans
        End Get
        Set(ByVal value As Transaction)
            p_trans = value
        End Set
    End Property
#End Region

#Region "Buttons"
    ' Подтверждение формы
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub
    ' Выход из формы без подтверждения
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
    ' Добавление новых линий - разделителей
    Private Sub Button_Add_Click(sender As Object, e As EventArgs) Handles Button_Add.Click
        ' Скрыть окно
        Me.Hide()
        ' Both windows are hidden so the user can pick in the drawing. Every path out of this
        ' handler must show them again, the parent first.
        CartDialog.Hide()
        ' Определение текущего редактора
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' Запросить выбор разделительных линий
        Dim oid As ObjectId = GeneralClass.PickSplitterLine(ed, Transaction)
        ' Выйти если объект не выбран
        If oid = Nothing Then
            CartDialog.Show()
            Me.Show()
            Exit Sub
        End If

        ' Переменная списка объектов
        Dim lvitem As ListViewItem
        ' Переменная подстановок объектов
        Dim LVSubItem As ListViewItem.ListViewSubItem

        ' Проверить тип выбранных линий и добавить в список
        Select Case CType(Transaction.GetObject(oid, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Entity).GetType.ToString
            Case "Autodesk.AutoCAD.DatabaseServices.Line"
                ' Duplicates are detected by ObjectId. A repeated pick prints a message and skips
                ' the add, but still reaches the rebuild below.
                For Each existLine In CartDialog.Cartogramm.Splitters.Lines
                    If oid = existLine.ObjectId Then
                        ed.WriteMessage(vbLf & CurrentLanguage.Messages.CommandLine.SelectSplittersExistLine)
                        GoTo ExitToDialog
                    End If
                Next
                ' The entity is opened for write through the shared transaction and is kept in the
                ' list as an object, not as an id.
                CartDialog.Cartogramm.Splitters.Lines.Add(CType(Transaction.GetObject(oid, OpenMode.ForWrite), Line))
            Case "Autodesk.AutoCAD.DatabaseServices.Polyline"
                For Each pline In CartDialog.Cartogramm.Splitters.Polylines
                    If oid = pline.ObjectId Then
                        ed.WriteMessage(vbLf & CurrentLanguage.Messages.CommandLine.SelectSplittersExistPolyLine)
                        GoTo ExitToDialog
                    End If
                Next
                CartDialog.Cartogramm.Splitters.Polylines.Add(CType(Transaction.GetObject(oid, OpenMode.ForWrite), Polyline))
            Case "Autodesk.Civil.DatabaseServices.Alignment"
                For Each existAlignment In CartDialog.Cartogramm.Splitters.Alignments
                    If oid = existAlignment.ObjectId Then
                        ed.WriteMessage(vbLf & CurrentLanguage.Messages.CommandLine.SelectSplittersExistAlignment)
                        GoTo ExitToDialog
                    End If
                Next
                CartDialog.Cartogramm.Splitters.Alignments.Add(CType(Transaction.GetObject(oid, OpenMode.ForWrite), Alignment))
            Case "Autodesk.Civil.DatabaseServices.FeatureLine"
                For Each fline In CartDialog.Cartogramm.Splitters.FeatureLines
                    If oid = fline.ObjectId Then
                        ed.WriteMessage(vbLf & CurrentLanguage.Messages.CommandLine.SelectSplittersExistFeatLine)
                        GoTo ExitToDialog
                    End If
                Next
                CartDialog.Cartogramm.Splitters.FeatureLines.Add(CType(Transaction.GetObject(oid, OpenMode.ForWrite), FeatureLine))
        End Select
' The list is always rebuilt in full from the four collections, so row order and numbering follow
' the collections, not the pick order.
ExitToDialog:
        ' Очистка списка
        Me.LV_Splitters.Items.Clear()
        ' Перезаполнение
        For objCount As Integer = 0 To CartDialog.Cartogramm.Splitters.Lines.Count - 1
            ' Создание новой строки в таблице
            lvitem = New ListViewItem

            ' Добавление объекта в список границ
            lvitem.Text = CurrentLanguage.Line & " " & CStr(objCount + 1)
            ' The group indexes follow the designer's AddRange order: 0 is LVG_Plines, 1 is
            ' LVG_FeatLines and 2 is LVG_Alignments. Lines and polylines share group 0.
            lvitem.Group = LV_Splitters.Groups(0)
            ' The Tag holds the ObjectId as a string. Button_Delete matches rows back to entities
            ' by comparing against this string.
            lvitem.Tag = CartDialog.Cartogramm.Splitters.Lines(objCount).ObjectId.ToString

            ' Добавление дополнительных значений
            LVSubItem = New ListViewItem.ListViewSubItem
            ' Вывод длинн разделителей картограммы
            LVSubItem.Text = Format(CartDialog.Cartogramm.Splitters.Lines(objCount).Length, "0.0")
            lvitem.SubItems.Add(LVSubItem)

            ' Добавить строку в таблицу
            Me.LV_Splitters.Items.Add(lvitem)
        Next objCount
        For objCount As Integer = 0 To CartDialog.Cartogramm.Splitters.Polylines.Count - 1
            ' Создание новой строки в таблице
            lvitem = New ListViewItem

            ' Добавление объекта в список границ
            lvitem.Text = CurrentLanguage.Polyline & " " & CStr(objCount + 1)
            lvitem.Group = LV_Splitters.Groups(0)
            lvitem.Tag = CartDialog.Cartogramm.Splitters.Polylines(objCount).ObjectId.ToString

            ' Добавление дополнительных значений
            LVSubItem = New ListViewItem.ListViewSubItem
            ' Вывод длинн разделителей картограммы
            LVSubItem.Text = Format(CartDialog.Cartogramm.Splitters.Polylines(objCount).Length, "0.0")
            lvitem.SubItems.Add(LVSubItem)

            ' Добавить строку в таблицу
            Me.LV_Splitters.Items.Add(lvitem)
        Next objCount
        For objCount As Integer = 0 To CartDialog.Cartogramm.Splitters.FeatureLines.Count - 1
            ' Создание новой строки в таблице
            lvitem = New ListViewItem

            ' Добавление объекта в список границ
            If CartDialog.Cartogramm.Splitters.FeatureLines(objCount).Name = "" Then
                lvitem.Text = CurrentLanguage.FeatureLine & " " & CStr(objCount + 1)
            Else
                lvitem.Text = CartDialog.Cartogramm.Splitters.FeatureLines(objCount).Name
            End If
            lvitem.Group = LV_Splitters.Groups(1)
            lvitem.Tag = CartDialog.Cartogramm.Splitters.FeatureLines(objCount).ObjectId.ToString

            ' The length comes from the COM object's Length3D. A sloped feature line therefore
            ' shows more than its plan length.
            Dim fline As AeccLandFeatureLine = CartDialog.Cartogramm.Splitters.FeatureLines(objCount).AcadObject
            ' Добавление дополнительных значений
            LVSubItem = New ListViewItem.ListViewSubItem
            ' Вывод длинн разделителей картограммы
            LVSubItem.Text = Format(fline.Length3D, "0.0")
            lvitem.SubItems.Add(LVSubItem)

            ' Добавить строку в таблицу
            Me.LV_Splitters.Items.Add(lvitem)
        Next objCount
        For objCount As Integer = 0 To CartDialog.Cartogramm.Splitters.Alignments.Count - 1
            ' Создание новой строки в таблице
            lvitem = New ListViewItem

            ' Добавление объекта в список границ
            lvitem.Text = CartDialog.Cartogramm.Splitters.Alignments(objCount).Name
            lvitem.Group = LV_Splitters.Groups(2)
            lvitem.Tag = CartDialog.Cartogramm.Splitters.Alignments(objCount).ObjectId.ToString

            ' Добавление дополнительных значений
            LVSubItem = New ListViewItem.ListViewSubItem
            ' Вывод длинн разделителей картограммы
            LVSubItem.Text = Format(CartDialog.Cartogramm.Splitters.Alignments(objCount).Length, "0.0")
            lvitem.SubItems.Add(LVSubItem)

            ' Добавить строку в таблицу
            Me.LV_Splitters.Items.Add(lvitem)
        Next objCount

        ' Вывести окно
        CartDialog.Show()
        Me.Show()
    End Sub
    ' Удаление линий - разделителей
    Private Sub Button_Delete_Click(sender As Object, e As EventArgs) Handles Button_Delete.Click
        ' All four lists are searched, because the Tag alone does not say which list the entity is
        ' in.
        For objCount As Integer = 0 To CartDialog.Cartogramm.Splitters.Lines.Count - 1
            ' Проверка соответствия идентификаторов объекта и записанного в Tag
            If CartDialog.Cartogramm.Splitters.Lines(objCount).ObjectId.ToString = LV_Splitters.SelectedItems(0).Tag Then
                ' Exit For is required. The loop bound was fixed before RemoveAt shrank the list,
                ' so going on would index past its end.
                CartDialog.Cartogramm.Splitters.Lines.RemoveAt(objCount)
                Exit For
            End If
        Next objCount
        For objCount As Integer = 0 To CartDialog.Cartogramm.Splitters.Polylines.Count - 1
            ' Проверка соответствия идентификаторов объекта и записанного в Tag
            If CartDialog.Cartogramm.Splitters.Polylines(objCount).ObjectId.ToString = LV_Splitters.SelectedItems(0).Tag Then
                CartDialog.Cartogramm.Splitters.Polylines.RemoveAt(objCount)
                Exit For
            End If
        Next objCount
        For objCount As Integer = 0 To CartDialog.Cartogramm.Splitters.FeatureLines.Count - 1
            ' Проверка соответствия идентификаторов объекта и записанного в Tag
            If CartDialog.Cartogramm.Splitters.FeatureLines(objCount).ObjectId.ToString = LV_Splitters.SelectedItems(0).Tag Then
                CartDialog.Cartogramm.Splitters.FeatureLines.RemoveAt(objCount)
                Exit For
            End If
        Next objCount
        For objCount As Integer = 0 To CartDialog.Cartogramm.Splitters.Alignments.Count - 1
            ' Проверка соответствия идентификаторов объекта и записанного в Tag
            If CartDialog.Cartogramm.Splitters.Alignments(objCount).ObjectId.ToString = LV_Splitters.SelectedItems(0).Tag Then
                CartDialog.Cartogramm.Splitters.Alignments.RemoveAt(objCount)
                Exit For
            End If
        Next objCount

        ' Удаление строки из таблицы
        Me.LV_Splitters.Items.RemoveAt(LV_Splitters.SelectedIndices(0))
    End Sub
#End Region

#Region "Form Loading"
    ' Загрузка формы
    Private Sub SplitterLinesDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Переменная списка объектов
        Dim lvitem As ListViewItem
        ' Переменная подстановок объектов
        Dim LVSubItem As ListViewItem.ListViewSubItem

        ' Заполнение таблицы границ
        For objCount = 0 To CartDialog.Cartogramm.Splitters.Lines.Count - 1
            ' Создание новой строки в таблице
            lvitem = New ListViewItem

            ' Добавление объекта в список границ
            lvitem.Text = CurrentLanguage.Line & " " & CStr(objCount + 1)
            ' Load fills the list from the existing splitters in the same order and groups as the
            ' rebuild in Button_Add.
            lvitem.Group = LV_Splitters.Groups(0)
            lvitem.Tag = CartDialog.Cartogramm.Splitters.Lines(objCount).ObjectId.ToString

            ' Добавление дополнительных значений
            LVSubItem = New ListViewItem.ListViewSubItem
            ' Вывод длинн разделителей картограммы
            LVSubItem.Text = Format(CartDialog.Cartogramm.Splitters.Lines(objCount).Length, "0.0")
            lvitem.SubItems.Add(LVSubItem)

            ' Добавить строку в таблицу
            Me.LV_Splitters.Items.Add(lvitem)
        Next
        For objCount = 0 To CartDialog.Cartogramm.Splitters.Polylines.Count - 1
            ' Создание новой строки в таблице
            lvitem = New ListViewItem

            ' Добавление объекта в список границ
            lvitem.Text = CurrentLanguage.Polyline & " " & CStr(objCount + 1)
            lvitem.Group = LV_Splitters.Groups(0)
            lvitem.Tag = CartDialog.Cartogramm.Splitters.Polylines(objCount).ObjectId.ToString

            ' Добавление дополнительных значений
            LVSubItem = New ListViewItem.ListViewSubItem
            ' Вывод длинн разделителей картограммы
            LVSubItem.Text = Format(CartDialog.Cartogramm.Splitters.Polylines(objCount).Length, "0.0")
            lvitem.SubItems.Add(LVSubItem)

            ' Добавить строку в таблицу
            Me.LV_Splitters.Items.Add(lvitem)
        Next
        For objCount = 0 To CartDialog.Cartogramm.Splitters.FeatureLines.Count - 1
            ' Создание новой строки в таблице
            lvitem = New ListViewItem

            ' Добавление объекта в список границ
            If CartDialog.Cartogramm.Splitters.FeatureLines(objCount).Name = "" Then
                lvitem.Text = CurrentLanguage.FeatureLine & " " & CStr(objCount + 1)
            Else
                lvitem.Text = CartDialog.Cartogramm.Splitters.FeatureLines(objCount).Name
            End If
            lvitem.Group = LV_Splitters.Groups(1)
            lvitem.Tag = CartDialog.Cartogramm.Splitters.FeatureLines(objCount).ObjectId.ToString

            Dim fline As AeccLandFeatureLine = CartDialog.Cartogramm.Splitters.FeatureLines(objCount).AcadObject
            LVSubItem = New ListViewItem.ListViewSubItem
            LVSubItem.Text = Format(fline.Length3D, "0.0")
            lvitem.SubItems.Add(LVSubItem)

            ' Добавить строку в таблицу
            Me.LV_Splitters.Items.Add(lvitem)
        Next
        For objCount = 0 To CartDialog.Cartogramm.Splitters.Alignments.Count - 1
            ' Создание новой строки в таблице
            lvitem = New ListViewItem

            ' Добавление объекта в список границ
            lvitem.Text = CartDialog.Cartogramm.Splitters.Alignments(objCount).Name
            lvitem.Group = LV_Splitters.Groups(2)
            lvitem.Tag = CartDialog.Cartogramm.Splitters.Alignments(objCount).ObjectId.ToString

            ' Добавление дополнительных значений
            LVSubItem = New ListViewItem.ListViewSubItem
            ' Вывод длинн разделителей картограммы
            LVSubItem.Text = Format(CartDialog.Cartogramm.Splitters.Alignments(objCount).Length, "0.0")
            lvitem.SubItems.Add(LVSubItem)

            ' Добавить строку в таблицу
            Me.LV_Splitters.Items.Add(lvitem)
        Next
    End Sub
#End Region

#Region "List View"
    ' Изменение выделения в таблице
    Private Sub LV_Splitters_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LV_Splitters.SelectedIndexChanged
        ' This is the only place Button_Delete is enabled. The designer starts it disabled.
        If LV_Splitters.SelectedItems.Count = 0 Then
            Button_Delete.Enabled = False
        Else
            Button_Delete.Enabled = True
        End If
    End Sub
#End Region
End Class
