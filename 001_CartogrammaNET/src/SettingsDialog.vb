''' <summary>
''' A modal settings dialog for the drawing's point labels, hatches, minimum-distance filtering and
''' contour linetype scale, backed by the shared Settings object. On load it fills the four
''' text-style lists through GeneralClass.GetAllTextStyles using the Trans transaction, then copies
''' each Settings value into its control. LostFocus handlers check each numeric box as the user
''' leaves it. OK re-checks every numeric box, copies the controls back into Settings, writes the
''' file and reads it back. Cancel closes the dialog without touching Settings.
''' </summary>
Public Class SettingsDialog
    ''' <summary>
    ''' Holds the transaction that Load passes to GetAllTextStyles, so assign Trans before the
    ''' dialog is shown.
    ''' </summary>
    Private p_trans As Autodesk.AutoCAD.DatabaseServices.Transaction
    Friend Property Trans() As Autodesk.AutoCAD.DatabaseServices.Transaction
        Get
            Return p_trans
        End Get
        Set(ByVal Value As Autodesk.AutoCAD.DatabaseServices.Transaction)
            p_trans = Value
        End Set
    End Property
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Stops at the first box whose text CDbl cannot parse, focuses it and returns, so nothing
        ' is written and the dialog stays open. Only parseability is checked here; the
        ' positive-value rule for tb_contlts runs only in its LostFocus handler. The combo boxes
        ' are not checked, and an empty selection is passed on as Nothing.
        For Each numBox As Windows.Forms.Control In New Windows.Forms.Control() {Me.TB_EGPointTextHeight, Me.TB_FGPointTextHeight, Me.TB_DeltaPointTextHeight, Me.TB_VolumePointTextHeight, Me.TB_MinPointsDist, Me.TB_MinVolVal, Me.TB_HatchFillScale, Me.TB_HatchFillAngle, Me.TB_HatchCutScale, Me.TB_HatchCutAngle, Me.tb_contlts}
            If Not CheckDouble(numBox.Text) Then
                MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
                numBox.Focus()
                Exit Sub
            End If
        Next
        Settings.EGPointText.TextStyle = CType(Me.CB_EGPointTextStyle.SelectedItem, String)
        Settings.FGPointText.TextStyle = CType(Me.CB_FGPointTextStyle.SelectedItem, String)
        Settings.DeltaPointText.TextStyle = CType(Me.CB_DeltaPointTextStyle.SelectedItem, String)
        Settings.VolumeText.TextStyle = CType(Me.CB_VolumePointTextStyle.SelectedItem, String)
        ' Math.Abs turns a typed "-2.5" into a stored height of 2.5; the two hatch angles below
        ' are stored with their sign.
        Settings.EGPointText.TextHeight = Math.Abs(CDbl(Me.TB_EGPointTextHeight.Text))
        Settings.FGPointText.TextHeight = Math.Abs(CDbl(Me.TB_FGPointTextHeight.Text))
        Settings.DeltaPointText.TextHeight = Math.Abs(CDbl(Me.TB_DeltaPointTextHeight.Text))
        Settings.VolumeText.TextHeight = Math.Abs(CDbl(Me.TB_VolumePointTextHeight.Text))
        Settings.EGPointText.TextPrecions = CType(Me.CB_EGPointTextPrecision.SelectedItem, String)
        Settings.FGPointText.TextPrecions = CType(Me.CB_FGPointTextPrecision.SelectedItem, String)
        Settings.DeltaPointText.TextPrecions = CType(Me.CB_DeltaPointTextPrecision.SelectedItem, String)
        Settings.VolumeText.TextPrecions = CType(Me.CB_VolumeTextPrecision.SelectedItem, String)

        Settings.MinPointsDist = Me.ChB_MinDist.Checked
        Settings.ContourPoints = Me.ChB_CntrPoints.Checked
        Settings.MinPointsDistValue = Math.Abs(CDbl(Me.TB_MinPointsDist.Text))
        Settings.MinVolumeValue = Math.Abs(CDbl(Me.TB_MinVolVal.Text))
        Settings.FillHatch.HatchScale = Math.Abs(CDbl(Me.TB_HatchFillScale.Text))
        Settings.FillHatch.HatchAngle = CDbl(Me.TB_HatchFillAngle.Text)
        Settings.CutHatch.HatchScale = Math.Abs(CDbl(Me.TB_HatchCutScale.Text))
        Settings.CutHatch.HatchAngle = CDbl(Me.TB_HatchCutAngle.Text)
        Settings.PTableInsertion = Me.ChB_PointsTableInsertion.Checked
        Settings.ElevationsGrouping = Me.ChB_ElevationGrouping.Checked
        Settings.ContourLinetypeScale = CDbl(Me.tb_contlts.Text)
        ' Writes first and then reads back, so Settings ends up holding whatever the file holds
        ' after the save.
        Settings.WriteIntoFile()
        Settings.ReadFromFile()
        ' Setting DialogResult lets a caller of ShowDialog tell OK from Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SettingsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Any failing statement is skipped and the next one runs, so a missing text style or an
        ' unavailable transaction leaves that control as it was while the remaining controls are
        ' still filled.
        On Error Resume Next
        GeneralClass.GetAllTextStyles(Me.CB_EGPointTextStyle, Me.Trans)
        GeneralClass.GetAllTextStyles(Me.CB_FGPointTextStyle, Me.Trans)
        GeneralClass.GetAllTextStyles(Me.CB_DeltaPointTextStyle, Me.Trans)
        GeneralClass.GetAllTextStyles(Me.CB_VolumePointTextStyle, Me.Trans)
        Me.CB_EGPointTextStyle.SelectedItem = Settings.EGPointText.TextStyle
        Me.CB_FGPointTextStyle.SelectedItem = Settings.FGPointText.TextStyle
        Me.CB_DeltaPointTextStyle.SelectedItem = Settings.DeltaPointText.TextStyle
        Me.CB_VolumePointTextStyle.SelectedItem = Settings.VolumeText.TextStyle
        ' "0.0" shows one decimal, so a stored 12.34 appears as "12.3"; pressing OK without
        ' editing the box then saves 12.3.
        Me.TB_EGPointTextHeight.Text = Format(Settings.EGPointText.TextHeight, "0.0")
        Me.TB_FGPointTextHeight.Text = Format(Settings.FGPointText.TextHeight, "0.0")
        Me.TB_DeltaPointTextHeight.Text = Format(Settings.DeltaPointText.TextHeight, "0.0")
        Me.TB_VolumePointTextHeight.Text = Format(Settings.VolumeText.TextHeight, "0.0")
        ' Index 0 gives each precision list a defined starting selection before the stored value
        ' is applied.
        Me.CB_EGPointTextPrecision.SelectedIndex = 0
        Me.CB_FGPointTextPrecision.SelectedIndex = 0
        Me.CB_DeltaPointTextPrecision.SelectedIndex = 0
        Me.CB_VolumeTextPrecision.SelectedIndex = 0
        Me.CB_EGPointTextPrecision.SelectedItem = Settings.EGPointText.TextPrecions
        Me.CB_FGPointTextPrecision.SelectedItem = Settings.FGPointText.TextPrecions
        Me.CB_DeltaPointTextPrecision.SelectedItem = Settings.DeltaPointText.TextPrecions
        Me.CB_VolumeTextPrecision.SelectedItem = Settings.VolumeText.TextPrecions
        Me.ChB_MinDist.Checked = Settings.MinPointsDist
        ' CheckedChanged fires only when Checked actually changes, so the enabled state is set
        ' here as well to match the loaded value.
        If Me.ChB_MinDist.Checked Then
            Me.TB_MinPointsDist.Enabled = True
            Me.ChB_CntrPoints.Enabled = True
        Else
            Me.TB_MinPointsDist.Enabled = False
            Me.ChB_CntrPoints.Enabled = False
        End If
        Me.ChB_CntrPoints.Checked = Settings.ContourPoints
        Me.TB_MinPointsDist.Text = Format(Settings.MinPointsDistValue, "0.0")
        Me.TB_MinVolVal.Text = Format(Settings.MinVolumeValue, "0.0")
        Me.TB_HatchFillScale.Text = Format(Settings.FillHatch.HatchScale, "0.0")
        ' Angles are shown as whole numbers, so 30.4 appears as "30".
        Me.TB_HatchFillAngle.Text = Format(Settings.FillHatch.HatchAngle, "0")
        Me.TB_HatchCutScale.Text = Format(Settings.CutHatch.HatchScale, "0.0")
        Me.TB_HatchCutAngle.Text = Format(Settings.CutHatch.HatchAngle, "0")
        Me.ChB_PointsTableInsertion.Checked = Settings.PTableInsertion
        Me.ChB_ElevationGrouping.Checked = Settings.ElevationsGrouping
        ' Four decimals keep small linetype scales such as 0.0125 from showing as zero.
        Me.tb_contlts.Text = Format(Settings.ContourLinetypeScale, "0.0000")
    End Sub

    ''' <summary>
    ''' CDbl follows the current culture's decimal separator. An empty or non-numeric string throws,
    ''' so it returns False; anything CDbl accepts returns True.
    ''' </summary>
    Private Function CheckDouble(ByVal value As String) As Boolean
        Try
            Dim val As Double = CDbl(value)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns True only for text that parses to a value greater than zero, so "0", "-1" and "abc"
    ''' all return False.
    ''' </summary>
    Private Function CheckPositive(ByVal value As String) As Boolean
        Try
            If CDbl(value) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each of these handlers shows the error and puts focus back on the same box, so the user
    ''' stays in a box whose text does not parse. sender is used late-bound for Text and Focus.
    ''' </summary>
    Private Sub TB_DeltaPointTextHeight_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_DeltaPointTextHeight.LostFocus
        If Not CheckDouble(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        End If
    End Sub

    Private Sub TB_EGPointTextHeight_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_EGPointTextHeight.LostFocus
        If Not CheckDouble(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        End If
    End Sub

    Private Sub TB_FGPointTextHeight_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_FGPointTextHeight.LostFocus
        If Not CheckDouble(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        End If
    End Sub

    Private Sub TB_MinPointsDist_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_MinPointsDist.LostFocus
        If Not CheckDouble(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        End If
    End Sub

    Private Sub TB_MinVolVal_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_MinVolVal.LostFocus
        If Not CheckDouble(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        End If
    End Sub

    Private Sub TB_VolumePointTextHeight_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_VolumePointTextHeight.LostFocus
        If Not CheckDouble(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        End If
    End Sub

    Private Sub TB_HatchFillScale_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_HatchFillScale.LostFocus
        If Not CheckDouble(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        End If
    End Sub

    Private Sub TB_HatchFillAngle_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_HatchFillAngle.LostFocus
        If Not CheckDouble(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        End If
    End Sub

    Private Sub TB_HatchCutScale_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_HatchCutScale.LostFocus
        If Not CheckDouble(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        End If
    End Sub

    Private Sub TB_HatchCutAngle_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_HatchCutAngle.LostFocus
        If Not CheckDouble(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The checks run in sequence: "abc" fails the first and gets the not-a-number message, while
    ''' "0" or "-1" passes it and gets the must-be-positive message.
    ''' </summary>
    Private Sub tb_contlts_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tb_contlts.LostFocus
        If Not CheckDouble(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueNotDouble, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        ElseIf Not CheckPositive(sender.Text) Then
            MsgBox(CurrentLanguage.Messages.ValueMustBePositive, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            sender.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the minimum distance box and the contour points check box editable only while the
    ''' minimum distance option is checked.
    ''' </summary>
    Private Sub ChB_MinDist_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChB_MinDist.CheckedChanged
        Me.TB_MinPointsDist.Enabled = Me.ChB_MinDist.Checked
        Me.ChB_CntrPoints.Enabled = Me.ChB_MinDist.Checked
    End Sub
End Class
