' Collects the settings for a cartogram into a CartogrammClass instance and checks them before the
' dialog closes. The user picks two surfaces, a boundary polyline, a start point and an angle by
' hiding the form and working in the drawing. The transaction, block table record, civil document
' and database come in through properties and are passed on to the GeneralClass pick helpers and
' the boundary jig. The OK handler reads the remaining controls, normalizes the angle and sets
' DialogResult to OK only when every check passes. Cancel erases the entities in EntsToDeleteNET
' before closing.
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Windows.Data
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class CartogrammaDialog

#Region "Variables"

    Dim p_transaction As Transaction
    Dim p_btr As BlockTableRecord
    Dim p_civildoc As Autodesk.Civil.ApplicationServices.CivilDocument
    Dim p_db As Database
    ''' <summary>
    ''' Each dialog starts with its own CartogrammClass, and every handler below writes its results
    ''' into this one object.
    ''' </summary>
    Dim p_cartogramm As CartogrammClass = New CartogrammClass

#End Region

#Region "Properties"

    ''' <summary>
    ''' Transaction, BTR, CivilDoc and DB are only stored here and then passed to the pick helpers,
    ''' the jig and the surface lookup, so they need to be set before those buttons or OK are used.
    ''' </summary>
    Friend Property Transaction As Transaction
        Get
            Return p_transaction
        End Get
        Set(value As Transaction)
            p_transaction = value
        End Set
    End Property

    Friend Property BTR As BlockTableRecord
        Get
            Return p_btr
        End Get
        Set(value As BlockTableRecord)
            p_btr = value
        End Set
    End Property

    Friend Property CivilDoc As Autodesk.Civil.ApplicationServices.CivilDocument
        Get
            Return p_civildoc
        End Get
        Set(value As Autodesk.Civil.ApplicationServices.CivilDocument)
            p_civildoc = value
        End Set
    End Property

    Friend Property DB As Database
        Get
            Return p_db
        End Get
        Set(value As Database)
            p_db = value
        End Set
    End Property

    Friend Property Cartogramm As CartogrammClass
        Get
            Return p_cartogramm
        End Get
        Set(value As CartogrammClass)
            p_cartogramm = value
        End Set
    End Property

#End Region

    Private Sub Button_PickSurfaceEG_Click(sender As System.Object, e As System.EventArgs) Handles Button_PickSurfaceEG.Click
        Dim sSurfName As String = GeneralClass.PickSurfaceNameFromDrawing(Core.Application.DocumentManager.MdiActiveDocument.Editor, Transaction)
        ' An empty name means nothing was picked, and the current combo selection is kept.
        If sSurfName <> "" Then CB_SurfaceEG.SelectedItem = sSurfName
    End Sub

    Private Sub Button_PickSurfaceFG_Click(sender As System.Object, e As System.EventArgs) Handles Button_PickSurfaceFG.Click
        Dim sSurfName As String = GeneralClass.PickSurfaceNameFromDrawing(Core.Application.DocumentManager.MdiActiveDocument.Editor, Transaction)
        If sSurfName <> "" Then CB_SurfaceFG.SelectedItem = sSurfName
    End Sub

    Private Sub Button_SelectBoundary_Click(sender As System.Object, e As System.EventArgs) Handles Button_SelectBoundary.Click
        ' The form is hidden while the user works in the drawing and shown again at the end,
        ' whether or not a polyline was picked.
        Hide()
        Dim Boundary = GeneralClass.PickPLineFromDrawing(Core.Application.DocumentManager.MdiActiveDocument.Editor, Transaction, BTR)
        If Boundary IsNot Nothing Then
            Label_BoundaryNotSelected.Text = CurrentLanguage.Messages.Selected
            Cartogramm.Boundary = Boundary
            ' Boundary and BoundaryOriginal are given the same object, and its Id is kept
            ' separately in BoundaryID.
            Cartogramm.BoundaryOriginal = Boundary
            Cartogramm.BoundaryID = Boundary.Id
        End If
        Show()
    End Sub

    Private Sub Button_DrawBoundary_Click(sender As System.Object, e As System.EventArgs) Handles Button_DrawBoundary.Click
        Hide()

        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim J As New BoundaryPLineJigClass(ed.CurrentUserCoordinateSystem)
        ed.Drag(J)
        Dim PL As Polyline = New Polyline()
        Dim s As Autodesk.AutoCAD.EditorInput.PromptStatus

        Do
            ' Each drag moves the last vertex, so a new one is added for the next point. None ends
            ' the input, drops that unpicked vertex and leads to Append. Any other status besides
            ' OK leaves without appending.
            J.AddDummyVertex()
            s = ed.Drag(J).Status
            If s = Autodesk.AutoCAD.EditorInput.PromptStatus.None Then
                J.RemoveLastVertex()
                Exit Do

            ElseIf s <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                Show()
                Exit Sub
            End If

        Loop

        ' The drawn outline is stored like a picked one.
        Dim Boundary = J.Append(BTR, Transaction)
        Label_BoundaryNotSelected.Text = CurrentLanguage.Messages.Selected
        Cartogramm.Boundary = Boundary
        Cartogramm.BoundaryOriginal = Boundary
        Cartogramm.BoundaryID = Boundary.Id
        Show()

    End Sub

    Private Sub Button_PickStartPoint_Click(sender As System.Object, e As System.EventArgs) Handles Button_PickStartPoint.Click
        Hide()
        Dim OriginalPoint As Point3d
        Dim point As Point3d

        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor

        Dim gotPoint As Boolean
        OriginalPoint = GeneralClass.PickPointFromDrawing(ed, gotPoint, DB)
        ' The stored point is the value returned by the helper. Only the label uses the copy
        ' transformed by the inverse of the current UCS, so it shows coordinates in the user's
        ' system.
        point = OriginalPoint.TransformBy(ed.CurrentUserCoordinateSystem.Inverse())

        If gotPoint = True Then
            ' OK treats a point equal to the default Point3d (0,0,0) as "not selected". A real
            ' pick at the exact origin is shifted to (0.0001, 0.0001, 0.0001) so that it still
            ' counts as chosen.
            If OriginalPoint = New Point3d Then OriginalPoint = New Point3d(0.0001, 0.0001, 0.0001)
            ' The label shows two decimals, for example (12.345, 6.7) becomes "(12.35, 6.70)".
            Label_StartPointNotSelected.Text = "(" & Format(point.X, "0.00") & ", " & Format(point.Y, "0.00") & ")"
            Cartogramm.OriginPoint = OriginalPoint

        End If

        Show()

    End Sub

    Private Sub Button_GetDirection_Click(sender As System.Object, e As System.EventArgs) Handles Button_GetDirection.Click
        Hide()
        Dim angletext As String = GeneralClass.PickAngleFromDrawing(Core.Application.DocumentManager.MdiActiveDocument.Editor, Transaction)
        ' The helper returns "err" on failure. Otherwise its text is in radians and is converted
        ' to degrees here, for example 1.5708 gives about 90.0.
        If angletext <> "err" Then
            Dim angle As Double = CDbl(angletext) * 180 / Math.PI
            TB_Angle.Text = Format(angle, "0.0")
            Cartogramm.Angle = angle
        End If
        Show()
    End Sub

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        ' Both surfaces are looked up by the names selected in the combo boxes. They count as the
        ' same surface when their names match.
        Cartogramm.BaseSurface = GeneralClass.GetSurfaceByName(Transaction, CivilDoc, CB_SurfaceEG.SelectedItem)
        Cartogramm.CompareSurface = GeneralClass.GetSurfaceByName(Transaction, CivilDoc, CB_SurfaceFG.SelectedItem)
        Cartogramm.CalcMeth = CB_CalcMeth.SelectedIndex

        ' The checks run in a fixed order: surfaces, boundary, start point, angle, square size.
        ' The first failure shows its message and leaves the dialog open with DialogResult
        ' unchanged.
        If Cartogramm.BaseSurface.Name = Cartogramm.CompareSurface.Name Then
            MsgBox(CurrentLanguage.Messages.SameSurf, vbExclamation, CurrentLanguage.AppName)
            Exit Sub
        ElseIf Cartogramm.Boundary Is Nothing Then
            MsgBox(CurrentLanguage.Messages.BoundaryNotSelected, vbExclamation, CurrentLanguage.AppName)
            Exit Sub
        ElseIf Cartogramm.OriginPoint = Nothing Then
            MsgBox(CurrentLanguage.Messages.OriginPointNotSelected, vbExclamation, CurrentLanguage.AppName)
            Exit Sub
        End If

        Try
            Dim Angle As Double
            ' Commas become dots and the text is parsed with the invariant culture, so "12,5" and
            ' "12.5" both give 12.5.
            If Not (Double.TryParse(TB_Angle.Text.Replace(",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Angle)) Then
                MsgBox(CurrentLanguage.Messages.AngleNotDouble, vbExclamation, CurrentLanguage.AppName)
                Exit Sub
            Else
                Cartogramm.Angle = Angle
                ' The angle is reduced to the range 0 to 360. For example, 725 loses 360 twice and
                ' becomes 5, and -400 gains 360 in the inner loop to -40, then 360 more to 320.
                If Cartogramm.Angle > 360 Then
                    Do While (Cartogramm.Angle >= 360)
                        Cartogramm.Angle -= 360
                    Loop
                End If

                If Cartogramm.Angle < 0 Then
                    If Cartogramm.Angle < -360 Then
                        Do While (Cartogramm.Angle <= -360)
                            Cartogramm.Angle += 360
                        Loop
                    End If
                    Do While (Cartogramm.Angle < 0)
                        Cartogramm.Angle += 360
                    Loop
                End If

                ' Up to this point Cartogramm.Angle holds degrees, as set by the pick button and
                ' the Load handler. From here on it holds radians, so 90 becomes about 1.5708.
                Cartogramm.Angle = Cartogramm.Angle * Math.PI / 180
            End If

        Catch ex As Exception
            MsgBox(CurrentLanguage.Messages.AngleNotDouble, vbExclamation, CurrentLanguage.AppName)
            Exit Sub
        End Try

        Try
            Dim SquareSize As Double
            ' Uses the same comma-to-dot parsing as the angle, but the value is stored without any
            ' range check.
            If Not (Double.TryParse(TB_SquareSize.Text.Replace(",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, SquareSize)) Then
                MsgBox(CurrentLanguage.Messages.SquareSizeNotDouble, vbExclamation, CurrentLanguage.AppName)
                Exit Sub
            Else
                Cartogramm.SquareSize = SquareSize
            End If
        Catch ex As Exception
            MsgBox(CurrentLanguage.Messages.SquareSizeNotDouble, vbExclamation, CurrentLanguage.AppName)
            Exit Sub
        End Try

        Cartogramm.HatchCut.Enabled = ChB_HatchCut.Checked
        Cartogramm.HatchCut.Name = TB_HatchCut_Name.Text
        ' The hatch colours are taken from the label backgrounds, which the colour buttons set.
        ' Each component is stored separately.
        Cartogramm.HatchCut.Color_R = Label_HatchCut_Color.BackColor.R
        Cartogramm.HatchCut.Color_G = Label_HatchCut_Color.BackColor.G
        Cartogramm.HatchCut.Color_B = Label_HatchCut_Color.BackColor.B

        Cartogramm.HatchFill.Enabled = ChB_HatchFill.Checked
        Cartogramm.HatchFill.Name = TB_HatchFill_Name.Text
        Cartogramm.HatchFill.Color_R = Label_HatchFill_Color.BackColor.R
        Cartogramm.HatchFill.Color_G = Label_HatchFill_Color.BackColor.G
        Cartogramm.HatchFill.Color_B = Label_HatchFill_Color.BackColor.B
        Cartogramm.BorderPointsTable = ChB_BoundaryPointsTable.Checked
        Cartogramm.AutoUpdate = chb_autoupdate.Checked

        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        ' Each entity in EntsToDeleteNET is erased on its own, and a failure is swallowed, so one
        ' entity that cannot be erased does not stop the others.
        For Each Ent As Autodesk.AutoCAD.DatabaseServices.Entity In EntsToDeleteNET
            Try
                Ent.Erase(True)
            Catch ex As Exception
            End Try
        Next

        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub CartogrammaDialog_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' When no hatch patterns are available, both hatch options are unchecked and disabled.
        ' Unchecking also fires the CheckedChanged handlers, which disable the related name and
        ' colour controls.
        If HatchPatterns.Instance.AllPatterns.Count = 0 Then
            MsgBox(CurrentLanguage.Messages.NoHatchPatterns, vbCritical, CurrentLanguage.AppName)
            ChB_HatchCut.Checked = False
            ChB_HatchCut.Enabled = False
            ChB_HatchFill.Checked = False
            ChB_HatchFill.Enabled = False
        End If

        Dim Number As Double
        ' The text box's starting text is parsed with the current culture, then with dots turned
        ' into commas, then with commas turned into dots. If all three fail, the value is 0.
        If Double.TryParse(TB_Angle.Text, Number) = False Then
            If Double.TryParse(TB_Angle.Text.Replace(".", ","), Number) = False Then
                If Double.TryParse(TB_Angle.Text.Replace(",", "."), Number) = False Then
                    Cartogramm.Angle = 0
                Else
                    Cartogramm.Angle = Number
                End If
            Else
                Cartogramm.Angle = Number
            End If
        Else
            Cartogramm.Angle = Number
        End If

        ' Square size uses the same three parse attempts with a fallback of 0. OK parses it again
        ' later in any case.
        Dim SquareNumber As Double
        If Double.TryParse(TB_SquareSize.Text, SquareNumber) = False Then
            If Double.TryParse(TB_SquareSize.Text.Replace(".", ","), SquareNumber) = False Then
                If Double.TryParse(TB_SquareSize.Text.Replace(",", "."), SquareNumber) = False Then
                    Cartogramm.SquareSize = 0
                Else
                    Cartogramm.SquareSize = SquareNumber
                End If
            Else
                Cartogramm.SquareSize = SquareNumber
            End If
        Else
            Cartogramm.SquareSize = SquareNumber
        End If
        ' The button caption shows the total count of splitter alignments, feature lines, lines
        ' and polylines.
        btn_splitterlines.Text = CurrentLanguage.cInterface.Splitters & ": " & Cartogramm.Splitters.Alignments.Count + Cartogramm.Splitters.FeatureLines.Count + Cartogramm.Splitters.Lines.Count + Cartogramm.Splitters.Polylines.Count
    End Sub

    ''' <summary>
    ''' Binds the hatch palette dialog exported from acad.exe by its exported name. The chosen
    ''' pattern comes back through newpattern as a string pointer.
    ''' </summary>
    Private Declare Auto Function acedHatchPalletteDialog Lib "acad.exe" Alias "?acedHatchPalletteDialog@@YA_NPEB_W_NAEAPEA_W@Z" (ByVal currentPattern As String, ByVal showcustom As Boolean, ByRef newpattern As IntPtr) As Boolean

    Private Sub Button_HatchCut_Select_Click(sender As System.Object, e As System.EventArgs) Handles Button_HatchCut_Select.Click
        Dim HatchName As String = TB_HatchCut_Name.Text
        Dim HatchPtr As IntPtr

        ' The current text is passed in as the starting pattern. The text box changes only when
        ' the dialog returns True and the returned string is not empty.
        If acedHatchPalletteDialog(HatchName, True, HatchPtr) Then
            Dim SelectedHatch As String = PtrToStringAuto(HatchPtr)

            If SelectedHatch.Length > 0 Then
                TB_HatchCut_Name.Text = SelectedHatch
            End If
        End If

    End Sub

    Private Sub Button_HatchFill_Select_Click(sender As System.Object, e As System.EventArgs) Handles Button_HatchFill_Select.Click
        Dim HatchName As String = TB_HatchFill_Name.Text
        Dim HatchPtr As IntPtr

        If acedHatchPalletteDialog(HatchName, True, HatchPtr) Then
            Dim SelectedHatch As String = PtrToStringAuto(HatchPtr)

            If SelectedHatch.Length > 0 Then
                TB_HatchFill_Name.Text = SelectedHatch
            End If
        End If
    End Sub

    ''' <summary>
    ''' The checkbox enables or disables the pattern name box, the pattern button, the colour label
    ''' and the colour button together.
    ''' </summary>
    Private Sub ChB_HatchCut_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChB_HatchCut.CheckedChanged
        TB_HatchCut_Name.Enabled = ChB_HatchCut.Checked
        Button_HatchCut_Select.Enabled = ChB_HatchCut.Checked
        Label_HatchCut_Color.Enabled = ChB_HatchCut.Checked
        Button_HatchCut_ColorSelect.Enabled = ChB_HatchCut.Checked
    End Sub

    Private Sub ChB_HatchFill_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChB_HatchFill.CheckedChanged
        TB_HatchFill_Name.Enabled = ChB_HatchFill.Checked
        Button_HatchFill_Select.Enabled = ChB_HatchFill.Checked
        Label_HatchFill_Color.Enabled = ChB_HatchFill.Checked
        Button_HatchFill_ColorSelect.Enabled = ChB_HatchFill.Checked
    End Sub

    ''' <summary>
    ''' The AutoCAD colour dialog's ColorValue becomes the label background, which OK later reads as
    ''' the hatch colour.
    ''' </summary>
    Private Sub Button_HatchCut_ColorSelect_Click(sender As System.Object, e As System.EventArgs) Handles Button_HatchCut_ColorSelect.Click
        Dim ColorDlg As New Autodesk.AutoCAD.Windows.ColorDialog

        If ColorDlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Label_HatchCut_Color.BackColor = ColorDlg.Color.ColorValue
        End If
    End Sub

    Private Sub Button_HatchFill_ColorSelect_Click(sender As System.Object, e As System.EventArgs) Handles Button_HatchFill_ColorSelect.Click
        Dim ColorDlg As New Autodesk.AutoCAD.Windows.ColorDialog

        If ColorDlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Label_HatchFill_Color.BackColor = ColorDlg.Color.ColorValue
        End If
    End Sub

    Private Sub btn_settings_Click(sender As Object, e As EventArgs) Handles btn_settings.Click
        Dim Setts = New SettingsDialog
        ' CurrentLanguage is replaced with a LanguageClass built around the settings dialog before
        ' that dialog is configured and shown.
        CurrentLanguage = New LanguageClass(Nothing, Setts, Nothing)
        Setts.Trans = Transaction
        ' The points-table insertion option in the settings dialog is enabled and checked only
        ' when the boundary points table is checked here. Otherwise it is disabled and unchecked.
        If ChB_BoundaryPointsTable.Checked Then
            Setts.ChB_PointsTableInsertion.Enabled = True
            Setts.ChB_PointsTableInsertion.Checked = True
        Else
            Setts.ChB_PointsTableInsertion.Enabled = False
            Setts.ChB_PointsTableInsertion.Checked = False
        End If

        Setts.ShowDialog()
        Setts.Dispose()
    End Sub

    Private Sub btn_splitterlines_Click(sender As Object, e As EventArgs) Handles btn_splitterlines.Click
        Dim SplitSett As New SplitterLinesDialog
        ' A separate CartogrammaDialog is created only to build CurrentLanguage, and it is
        ' disposed afterwards. The splitter dialog gets this form through CartDialog.
        Dim LangDialog As New CartogrammaDialog
        CurrentLanguage = New LanguageClass(LangDialog, Nothing, SplitSett)
        SplitSett.Transaction = Transaction
        SplitSett.CartDialog = Me

        ' The caption is recounted from Cartogramm.Splitters only when the splitter dialog returns
        ' OK. Both helper forms are disposed either way.
        If SplitSett.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            btn_splitterlines.Text = CurrentLanguage.cInterface.Splitters & ": " & Cartogramm.Splitters.Alignments.Count + Cartogramm.Splitters.FeatureLines.Count + Cartogramm.Splitters.Lines.Count + Cartogramm.Splitters.Polylines.Count
        End If
        LangDialog.Dispose()
        SplitSett.Dispose()
    End Sub
End Class
