<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsDialog
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.GB_EGSettings = New System.Windows.Forms.GroupBox()
        Me.TB_EGPointTextHeight = New System.Windows.Forms.TextBox()
        Me.CB_EGPointTextStyle = New System.Windows.Forms.ComboBox()
        Me.CB_EGPointTextPrecision = New System.Windows.Forms.ComboBox()
        Me.Label_EGPointTextPrecision = New System.Windows.Forms.Label()
        Me.Label_EGPointTextHeight = New System.Windows.Forms.Label()
        Me.Label_EGPointTextStyle = New System.Windows.Forms.Label()
        Me.GB_FGSettings = New System.Windows.Forms.GroupBox()
        Me.TB_FGPointTextHeight = New System.Windows.Forms.TextBox()
        Me.CB_FGPointTextPrecision = New System.Windows.Forms.ComboBox()
        Me.CB_FGPointTextStyle = New System.Windows.Forms.ComboBox()
        Me.Label_FGPointTextPrecision = New System.Windows.Forms.Label()
        Me.Label_FGPointTextHeight = New System.Windows.Forms.Label()
        Me.Label_FGPointTextStyle = New System.Windows.Forms.Label()
        Me.GB_DeltaSettings = New System.Windows.Forms.GroupBox()
        Me.TB_DeltaPointTextHeight = New System.Windows.Forms.TextBox()
        Me.CB_DeltaPointTextPrecision = New System.Windows.Forms.ComboBox()
        Me.CB_DeltaPointTextStyle = New System.Windows.Forms.ComboBox()
        Me.Label_DeltaPointTextPrecision = New System.Windows.Forms.Label()
        Me.Label_DeltaPointTextHeight = New System.Windows.Forms.Label()
        Me.Label_DeltaPointTextStyle = New System.Windows.Forms.Label()
        Me.GB_VolumeSettings = New System.Windows.Forms.GroupBox()
        Me.CB_VolumeTextPrecision = New System.Windows.Forms.ComboBox()
        Me.TB_VolumePointTextHeight = New System.Windows.Forms.TextBox()
        Me.CB_VolumePointTextStyle = New System.Windows.Forms.ComboBox()
        Me.Label_VolumePointTextPrecision = New System.Windows.Forms.Label()
        Me.Label_VolumePointTextHeight = New System.Windows.Forms.Label()
        Me.Label_VolumePointTextStyle = New System.Windows.Forms.Label()
        Me.GB_CommonSettings = New System.Windows.Forms.GroupBox()
        Me.ChB_ElevationGrouping = New System.Windows.Forms.CheckBox()
        Me.ChB_CntrPoints = New System.Windows.Forms.CheckBox()
        Me.ChB_PointsTableInsertion = New System.Windows.Forms.CheckBox()
        Me.Label_DistUnit = New System.Windows.Forms.Label()
        Me.Label_VolUnit = New System.Windows.Forms.Label()
        Me.TB_MinPointsDist = New System.Windows.Forms.TextBox()
        Me.TB_MinVolVal = New System.Windows.Forms.TextBox()
        Me.Label_MinVolVal = New System.Windows.Forms.Label()
        Me.ChB_MinDist = New System.Windows.Forms.CheckBox()
        Me.GB_HatchFillSettings = New System.Windows.Forms.GroupBox()
        Me.TB_HatchFillAngle = New System.Windows.Forms.TextBox()
        Me.Label_HatchFillAngle = New System.Windows.Forms.Label()
        Me.TB_HatchFillScale = New System.Windows.Forms.TextBox()
        Me.Label_HatchFillScale = New System.Windows.Forms.Label()
        Me.GB_HatchCutSettings = New System.Windows.Forms.GroupBox()
        Me.TB_HatchCutAngle = New System.Windows.Forms.TextBox()
        Me.Label_HatchCutAngle = New System.Windows.Forms.Label()
        Me.TB_HatchCutScale = New System.Windows.Forms.TextBox()
        Me.Label_HatchCutScale = New System.Windows.Forms.Label()
        Me.gb_contoursettings = New System.Windows.Forms.GroupBox()
        Me.tb_contlts = New System.Windows.Forms.TextBox()
        Me.label_contlts = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GB_EGSettings.SuspendLayout()
        Me.GB_FGSettings.SuspendLayout()
        Me.GB_DeltaSettings.SuspendLayout()
        Me.GB_VolumeSettings.SuspendLayout()
        Me.GB_CommonSettings.SuspendLayout()
        Me.GB_HatchFillSettings.SuspendLayout()
        Me.GB_HatchCutSettings.SuspendLayout()
        Me.gb_contoursettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(367, 383)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "ОК"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Отмена"
        '
        'GB_EGSettings
        '
        Me.GB_EGSettings.Controls.Add(Me.TB_EGPointTextHeight)
        Me.GB_EGSettings.Controls.Add(Me.CB_EGPointTextStyle)
        Me.GB_EGSettings.Controls.Add(Me.CB_EGPointTextPrecision)
        Me.GB_EGSettings.Controls.Add(Me.Label_EGPointTextPrecision)
        Me.GB_EGSettings.Controls.Add(Me.Label_EGPointTextHeight)
        Me.GB_EGSettings.Controls.Add(Me.Label_EGPointTextStyle)
        Me.GB_EGSettings.ForeColor = System.Drawing.Color.Blue
        Me.GB_EGSettings.Location = New System.Drawing.Point(12, 12)
        Me.GB_EGSettings.Name = "GB_EGSettings"
        Me.GB_EGSettings.Size = New System.Drawing.Size(162, 176)
        Me.GB_EGSettings.TabIndex = 1
        Me.GB_EGSettings.TabStop = False
        Me.GB_EGSettings.Text = "GB_EGSettings"
        '
        'TB_EGPointTextHeight
        '
        Me.TB_EGPointTextHeight.Location = New System.Drawing.Point(6, 90)
        Me.TB_EGPointTextHeight.Name = "TB_EGPointTextHeight"
        Me.TB_EGPointTextHeight.Size = New System.Drawing.Size(150, 20)
        Me.TB_EGPointTextHeight.TabIndex = 4
        Me.TB_EGPointTextHeight.Text = "1.0"
        Me.TB_EGPointTextHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CB_EGPointTextStyle
        '
        Me.CB_EGPointTextStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_EGPointTextStyle.FormattingEnabled = True
        Me.CB_EGPointTextStyle.Location = New System.Drawing.Point(6, 42)
        Me.CB_EGPointTextStyle.Name = "CB_EGPointTextStyle"
        Me.CB_EGPointTextStyle.Size = New System.Drawing.Size(150, 21)
        Me.CB_EGPointTextStyle.TabIndex = 3
        '
        'CB_EGPointTextPrecision
        '
        Me.CB_EGPointTextPrecision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_EGPointTextPrecision.FormattingEnabled = True
        Me.CB_EGPointTextPrecision.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000", "0.0000", "0.00000", "0.000000", "0.0000000", "0.00000000"})
        Me.CB_EGPointTextPrecision.Location = New System.Drawing.Point(6, 137)
        Me.CB_EGPointTextPrecision.Name = "CB_EGPointTextPrecision"
        Me.CB_EGPointTextPrecision.Size = New System.Drawing.Size(150, 21)
        Me.CB_EGPointTextPrecision.TabIndex = 8
        '
        'Label_EGPointTextPrecision
        '
        Me.Label_EGPointTextPrecision.AutoSize = True
        Me.Label_EGPointTextPrecision.ForeColor = System.Drawing.Color.Black
        Me.Label_EGPointTextPrecision.Location = New System.Drawing.Point(3, 121)
        Me.Label_EGPointTextPrecision.Name = "Label_EGPointTextPrecision"
        Me.Label_EGPointTextPrecision.Size = New System.Drawing.Size(142, 13)
        Me.Label_EGPointTextPrecision.TabIndex = 2
        Me.Label_EGPointTextPrecision.Text = "Label_EGPointTextPrecision"
        '
        'Label_EGPointTextHeight
        '
        Me.Label_EGPointTextHeight.AutoSize = True
        Me.Label_EGPointTextHeight.ForeColor = System.Drawing.Color.Black
        Me.Label_EGPointTextHeight.Location = New System.Drawing.Point(6, 74)
        Me.Label_EGPointTextHeight.Name = "Label_EGPointTextHeight"
        Me.Label_EGPointTextHeight.Size = New System.Drawing.Size(130, 13)
        Me.Label_EGPointTextHeight.TabIndex = 1
        Me.Label_EGPointTextHeight.Text = "Label_EGPointTextHeight"
        '
        'Label_EGPointTextStyle
        '
        Me.Label_EGPointTextStyle.AutoSize = True
        Me.Label_EGPointTextStyle.ForeColor = System.Drawing.Color.Black
        Me.Label_EGPointTextStyle.Location = New System.Drawing.Point(6, 26)
        Me.Label_EGPointTextStyle.Name = "Label_EGPointTextStyle"
        Me.Label_EGPointTextStyle.Size = New System.Drawing.Size(122, 13)
        Me.Label_EGPointTextStyle.TabIndex = 0
        Me.Label_EGPointTextStyle.Text = "Label_EGPointTextStyle"
        '
        'GB_FGSettings
        '
        Me.GB_FGSettings.Controls.Add(Me.TB_FGPointTextHeight)
        Me.GB_FGSettings.Controls.Add(Me.CB_FGPointTextPrecision)
        Me.GB_FGSettings.Controls.Add(Me.CB_FGPointTextStyle)
        Me.GB_FGSettings.Controls.Add(Me.Label_FGPointTextPrecision)
        Me.GB_FGSettings.Controls.Add(Me.Label_FGPointTextHeight)
        Me.GB_FGSettings.Controls.Add(Me.Label_FGPointTextStyle)
        Me.GB_FGSettings.ForeColor = System.Drawing.Color.Blue
        Me.GB_FGSettings.Location = New System.Drawing.Point(180, 12)
        Me.GB_FGSettings.Name = "GB_FGSettings"
        Me.GB_FGSettings.Size = New System.Drawing.Size(162, 176)
        Me.GB_FGSettings.TabIndex = 6
        Me.GB_FGSettings.TabStop = False
        Me.GB_FGSettings.Text = "GB_FGSettings"
        '
        'TB_FGPointTextHeight
        '
        Me.TB_FGPointTextHeight.Location = New System.Drawing.Point(6, 90)
        Me.TB_FGPointTextHeight.Name = "TB_FGPointTextHeight"
        Me.TB_FGPointTextHeight.Size = New System.Drawing.Size(150, 20)
        Me.TB_FGPointTextHeight.TabIndex = 4
        Me.TB_FGPointTextHeight.Text = "1.0"
        Me.TB_FGPointTextHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CB_FGPointTextPrecision
        '
        Me.CB_FGPointTextPrecision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_FGPointTextPrecision.FormattingEnabled = True
        Me.CB_FGPointTextPrecision.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000", "0.0000", "0.00000", "0.000000", "0.0000000", "0.00000000"})
        Me.CB_FGPointTextPrecision.Location = New System.Drawing.Point(6, 137)
        Me.CB_FGPointTextPrecision.Name = "CB_FGPointTextPrecision"
        Me.CB_FGPointTextPrecision.Size = New System.Drawing.Size(150, 21)
        Me.CB_FGPointTextPrecision.TabIndex = 9
        '
        'CB_FGPointTextStyle
        '
        Me.CB_FGPointTextStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_FGPointTextStyle.FormattingEnabled = True
        Me.CB_FGPointTextStyle.Location = New System.Drawing.Point(6, 42)
        Me.CB_FGPointTextStyle.Name = "CB_FGPointTextStyle"
        Me.CB_FGPointTextStyle.Size = New System.Drawing.Size(150, 21)
        Me.CB_FGPointTextStyle.TabIndex = 3
        '
        'Label_FGPointTextPrecision
        '
        Me.Label_FGPointTextPrecision.AutoSize = True
        Me.Label_FGPointTextPrecision.ForeColor = System.Drawing.Color.Black
        Me.Label_FGPointTextPrecision.Location = New System.Drawing.Point(3, 121)
        Me.Label_FGPointTextPrecision.Name = "Label_FGPointTextPrecision"
        Me.Label_FGPointTextPrecision.Size = New System.Drawing.Size(141, 13)
        Me.Label_FGPointTextPrecision.TabIndex = 2
        Me.Label_FGPointTextPrecision.Text = "Label_FGPointTextPrecision"
        '
        'Label_FGPointTextHeight
        '
        Me.Label_FGPointTextHeight.AutoSize = True
        Me.Label_FGPointTextHeight.ForeColor = System.Drawing.Color.Black
        Me.Label_FGPointTextHeight.Location = New System.Drawing.Point(6, 74)
        Me.Label_FGPointTextHeight.Name = "Label_FGPointTextHeight"
        Me.Label_FGPointTextHeight.Size = New System.Drawing.Size(129, 13)
        Me.Label_FGPointTextHeight.TabIndex = 1
        Me.Label_FGPointTextHeight.Text = "Label_FGPointTextHeight"
        '
        'Label_FGPointTextStyle
        '
        Me.Label_FGPointTextStyle.AutoSize = True
        Me.Label_FGPointTextStyle.ForeColor = System.Drawing.Color.Black
        Me.Label_FGPointTextStyle.Location = New System.Drawing.Point(6, 26)
        Me.Label_FGPointTextStyle.Name = "Label_FGPointTextStyle"
        Me.Label_FGPointTextStyle.Size = New System.Drawing.Size(121, 13)
        Me.Label_FGPointTextStyle.TabIndex = 0
        Me.Label_FGPointTextStyle.Text = "Label_FGPointTextStyle"
        '
        'GB_DeltaSettings
        '
        Me.GB_DeltaSettings.Controls.Add(Me.TB_DeltaPointTextHeight)
        Me.GB_DeltaSettings.Controls.Add(Me.CB_DeltaPointTextPrecision)
        Me.GB_DeltaSettings.Controls.Add(Me.CB_DeltaPointTextStyle)
        Me.GB_DeltaSettings.Controls.Add(Me.Label_DeltaPointTextPrecision)
        Me.GB_DeltaSettings.Controls.Add(Me.Label_DeltaPointTextHeight)
        Me.GB_DeltaSettings.Controls.Add(Me.Label_DeltaPointTextStyle)
        Me.GB_DeltaSettings.ForeColor = System.Drawing.Color.Blue
        Me.GB_DeltaSettings.Location = New System.Drawing.Point(12, 194)
        Me.GB_DeltaSettings.Name = "GB_DeltaSettings"
        Me.GB_DeltaSettings.Size = New System.Drawing.Size(162, 176)
        Me.GB_DeltaSettings.TabIndex = 6
        Me.GB_DeltaSettings.TabStop = False
        Me.GB_DeltaSettings.Text = "GB_DeltaSettings"
        '
        'TB_DeltaPointTextHeight
        '
        Me.TB_DeltaPointTextHeight.Location = New System.Drawing.Point(6, 90)
        Me.TB_DeltaPointTextHeight.Name = "TB_DeltaPointTextHeight"
        Me.TB_DeltaPointTextHeight.Size = New System.Drawing.Size(150, 20)
        Me.TB_DeltaPointTextHeight.TabIndex = 4
        Me.TB_DeltaPointTextHeight.Text = "1.0"
        Me.TB_DeltaPointTextHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CB_DeltaPointTextPrecision
        '
        Me.CB_DeltaPointTextPrecision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_DeltaPointTextPrecision.FormattingEnabled = True
        Me.CB_DeltaPointTextPrecision.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000", "0.0000", "0.00000", "0.000000", "0.0000000", "0.00000000"})
        Me.CB_DeltaPointTextPrecision.Location = New System.Drawing.Point(6, 137)
        Me.CB_DeltaPointTextPrecision.Name = "CB_DeltaPointTextPrecision"
        Me.CB_DeltaPointTextPrecision.Size = New System.Drawing.Size(150, 21)
        Me.CB_DeltaPointTextPrecision.TabIndex = 10
        '
        'CB_DeltaPointTextStyle
        '
        Me.CB_DeltaPointTextStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_DeltaPointTextStyle.FormattingEnabled = True
        Me.CB_DeltaPointTextStyle.Location = New System.Drawing.Point(6, 42)
        Me.CB_DeltaPointTextStyle.Name = "CB_DeltaPointTextStyle"
        Me.CB_DeltaPointTextStyle.Size = New System.Drawing.Size(150, 21)
        Me.CB_DeltaPointTextStyle.TabIndex = 3
        '
        'Label_DeltaPointTextPrecision
        '
        Me.Label_DeltaPointTextPrecision.AutoSize = True
        Me.Label_DeltaPointTextPrecision.ForeColor = System.Drawing.Color.Black
        Me.Label_DeltaPointTextPrecision.Location = New System.Drawing.Point(3, 121)
        Me.Label_DeltaPointTextPrecision.Name = "Label_DeltaPointTextPrecision"
        Me.Label_DeltaPointTextPrecision.Size = New System.Drawing.Size(152, 13)
        Me.Label_DeltaPointTextPrecision.TabIndex = 2
        Me.Label_DeltaPointTextPrecision.Text = "Label_DeltaPointTextPrecision"
        '
        'Label_DeltaPointTextHeight
        '
        Me.Label_DeltaPointTextHeight.AutoSize = True
        Me.Label_DeltaPointTextHeight.ForeColor = System.Drawing.Color.Black
        Me.Label_DeltaPointTextHeight.Location = New System.Drawing.Point(6, 74)
        Me.Label_DeltaPointTextHeight.Name = "Label_DeltaPointTextHeight"
        Me.Label_DeltaPointTextHeight.Size = New System.Drawing.Size(140, 13)
        Me.Label_DeltaPointTextHeight.TabIndex = 1
        Me.Label_DeltaPointTextHeight.Text = "Label_DeltaPointTextHeight"
        '
        'Label_DeltaPointTextStyle
        '
        Me.Label_DeltaPointTextStyle.AutoSize = True
        Me.Label_DeltaPointTextStyle.ForeColor = System.Drawing.Color.Black
        Me.Label_DeltaPointTextStyle.Location = New System.Drawing.Point(6, 26)
        Me.Label_DeltaPointTextStyle.Name = "Label_DeltaPointTextStyle"
        Me.Label_DeltaPointTextStyle.Size = New System.Drawing.Size(132, 13)
        Me.Label_DeltaPointTextStyle.TabIndex = 0
        Me.Label_DeltaPointTextStyle.Text = "Label_DeltaPointTextStyle"
        '
        'GB_VolumeSettings
        '
        Me.GB_VolumeSettings.Controls.Add(Me.CB_VolumeTextPrecision)
        Me.GB_VolumeSettings.Controls.Add(Me.TB_VolumePointTextHeight)
        Me.GB_VolumeSettings.Controls.Add(Me.CB_VolumePointTextStyle)
        Me.GB_VolumeSettings.Controls.Add(Me.Label_VolumePointTextPrecision)
        Me.GB_VolumeSettings.Controls.Add(Me.Label_VolumePointTextHeight)
        Me.GB_VolumeSettings.Controls.Add(Me.Label_VolumePointTextStyle)
        Me.GB_VolumeSettings.ForeColor = System.Drawing.Color.Blue
        Me.GB_VolumeSettings.Location = New System.Drawing.Point(180, 194)
        Me.GB_VolumeSettings.Name = "GB_VolumeSettings"
        Me.GB_VolumeSettings.Size = New System.Drawing.Size(162, 176)
        Me.GB_VolumeSettings.TabIndex = 7
        Me.GB_VolumeSettings.TabStop = False
        Me.GB_VolumeSettings.Text = "GB_VolumeSettings"
        '
        'CB_VolumeTextPrecision
        '
        Me.CB_VolumeTextPrecision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_VolumeTextPrecision.FormattingEnabled = True
        Me.CB_VolumeTextPrecision.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000", "0.0000", "0.00000", "0.000000", "0.0000000", "0.00000000"})
        Me.CB_VolumeTextPrecision.Location = New System.Drawing.Point(6, 137)
        Me.CB_VolumeTextPrecision.Name = "CB_VolumeTextPrecision"
        Me.CB_VolumeTextPrecision.Size = New System.Drawing.Size(150, 21)
        Me.CB_VolumeTextPrecision.TabIndex = 11
        '
        'TB_VolumePointTextHeight
        '
        Me.TB_VolumePointTextHeight.Location = New System.Drawing.Point(6, 90)
        Me.TB_VolumePointTextHeight.Name = "TB_VolumePointTextHeight"
        Me.TB_VolumePointTextHeight.Size = New System.Drawing.Size(150, 20)
        Me.TB_VolumePointTextHeight.TabIndex = 4
        Me.TB_VolumePointTextHeight.Text = "2.5"
        Me.TB_VolumePointTextHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CB_VolumePointTextStyle
        '
        Me.CB_VolumePointTextStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_VolumePointTextStyle.FormattingEnabled = True
        Me.CB_VolumePointTextStyle.Location = New System.Drawing.Point(6, 42)
        Me.CB_VolumePointTextStyle.Name = "CB_VolumePointTextStyle"
        Me.CB_VolumePointTextStyle.Size = New System.Drawing.Size(150, 21)
        Me.CB_VolumePointTextStyle.TabIndex = 3
        '
        'Label_VolumePointTextPrecision
        '
        Me.Label_VolumePointTextPrecision.AutoSize = True
        Me.Label_VolumePointTextPrecision.ForeColor = System.Drawing.Color.Black
        Me.Label_VolumePointTextPrecision.Location = New System.Drawing.Point(3, 121)
        Me.Label_VolumePointTextPrecision.Name = "Label_VolumePointTextPrecision"
        Me.Label_VolumePointTextPrecision.Size = New System.Drawing.Size(162, 13)
        Me.Label_VolumePointTextPrecision.TabIndex = 2
        Me.Label_VolumePointTextPrecision.Text = "Label_VolumePointTextPrecision"
        '
        'Label_VolumePointTextHeight
        '
        Me.Label_VolumePointTextHeight.AutoSize = True
        Me.Label_VolumePointTextHeight.ForeColor = System.Drawing.Color.Black
        Me.Label_VolumePointTextHeight.Location = New System.Drawing.Point(6, 74)
        Me.Label_VolumePointTextHeight.Name = "Label_VolumePointTextHeight"
        Me.Label_VolumePointTextHeight.Size = New System.Drawing.Size(150, 13)
        Me.Label_VolumePointTextHeight.TabIndex = 1
        Me.Label_VolumePointTextHeight.Text = "Label_VolumePointTextHeight"
        '
        'Label_VolumePointTextStyle
        '
        Me.Label_VolumePointTextStyle.AutoSize = True
        Me.Label_VolumePointTextStyle.ForeColor = System.Drawing.Color.Black
        Me.Label_VolumePointTextStyle.Location = New System.Drawing.Point(6, 26)
        Me.Label_VolumePointTextStyle.Name = "Label_VolumePointTextStyle"
        Me.Label_VolumePointTextStyle.Size = New System.Drawing.Size(142, 13)
        Me.Label_VolumePointTextStyle.TabIndex = 0
        Me.Label_VolumePointTextStyle.Text = "Label_VolumePointTextStyle"
        '
        'GB_CommonSettings
        '
        Me.GB_CommonSettings.Controls.Add(Me.ChB_ElevationGrouping)
        Me.GB_CommonSettings.Controls.Add(Me.ChB_CntrPoints)
        Me.GB_CommonSettings.Controls.Add(Me.ChB_PointsTableInsertion)
        Me.GB_CommonSettings.Controls.Add(Me.Label_DistUnit)
        Me.GB_CommonSettings.Controls.Add(Me.Label_VolUnit)
        Me.GB_CommonSettings.Controls.Add(Me.TB_MinPointsDist)
        Me.GB_CommonSettings.Controls.Add(Me.TB_MinVolVal)
        Me.GB_CommonSettings.Controls.Add(Me.Label_MinVolVal)
        Me.GB_CommonSettings.Controls.Add(Me.ChB_MinDist)
        Me.GB_CommonSettings.ForeColor = System.Drawing.Color.Blue
        Me.GB_CommonSettings.Location = New System.Drawing.Point(348, 12)
        Me.GB_CommonSettings.Name = "GB_CommonSettings"
        Me.GB_CommonSettings.Size = New System.Drawing.Size(162, 176)
        Me.GB_CommonSettings.TabIndex = 8
        Me.GB_CommonSettings.TabStop = False
        Me.GB_CommonSettings.Text = "GB_CommonSettings"
        '
        'ChB_ElevationGrouping
        '
        Me.ChB_ElevationGrouping.AutoSize = True
        Me.ChB_ElevationGrouping.ForeColor = System.Drawing.Color.Black
        Me.ChB_ElevationGrouping.Location = New System.Drawing.Point(6, 153)
        Me.ChB_ElevationGrouping.Name = "ChB_ElevationGrouping"
        Me.ChB_ElevationGrouping.Size = New System.Drawing.Size(139, 17)
        Me.ChB_ElevationGrouping.TabIndex = 9
        Me.ChB_ElevationGrouping.Text = "ChB_ElevationGrouping"
        Me.ChB_ElevationGrouping.UseVisualStyleBackColor = True
        '
        'ChB_CntrPoints
        '
        Me.ChB_CntrPoints.AutoSize = True
        Me.ChB_CntrPoints.ForeColor = System.Drawing.Color.Black
        Me.ChB_CntrPoints.Location = New System.Drawing.Point(22, 100)
        Me.ChB_CntrPoints.Name = "ChB_CntrPoints"
        Me.ChB_CntrPoints.Size = New System.Drawing.Size(100, 17)
        Me.ChB_CntrPoints.TabIndex = 8
        Me.ChB_CntrPoints.Text = "ChB_CntrPoints"
        Me.ChB_CntrPoints.UseVisualStyleBackColor = True
        '
        'ChB_PointsTableInsertion
        '
        Me.ChB_PointsTableInsertion.ForeColor = System.Drawing.Color.Black
        Me.ChB_PointsTableInsertion.Location = New System.Drawing.Point(6, 118)
        Me.ChB_PointsTableInsertion.Name = "ChB_PointsTableInsertion"
        Me.ChB_PointsTableInsertion.Size = New System.Drawing.Size(150, 32)
        Me.ChB_PointsTableInsertion.TabIndex = 6
        Me.ChB_PointsTableInsertion.Text = "ChB_PointsTableInsertion"
        Me.ChB_PointsTableInsertion.UseVisualStyleBackColor = True
        '
        'Label_DistUnit
        '
        Me.Label_DistUnit.AutoSize = True
        Me.Label_DistUnit.ForeColor = System.Drawing.Color.Black
        Me.Label_DistUnit.Location = New System.Drawing.Point(120, 78)
        Me.Label_DistUnit.Name = "Label_DistUnit"
        Me.Label_DistUnit.Size = New System.Drawing.Size(15, 13)
        Me.Label_DistUnit.TabIndex = 5
        Me.Label_DistUnit.Text = "m"
        '
        'Label_VolUnit
        '
        Me.Label_VolUnit.AutoSize = True
        Me.Label_VolUnit.ForeColor = System.Drawing.Color.Black
        Me.Label_VolUnit.Location = New System.Drawing.Point(120, 36)
        Me.Label_VolUnit.Name = "Label_VolUnit"
        Me.Label_VolUnit.Size = New System.Drawing.Size(36, 13)
        Me.Label_VolUnit.TabIndex = 4
        Me.Label_VolUnit.Text = "cub.m"
        '
        'TB_MinPointsDist
        '
        Me.TB_MinPointsDist.Location = New System.Drawing.Point(6, 75)
        Me.TB_MinPointsDist.Name = "TB_MinPointsDist"
        Me.TB_MinPointsDist.Size = New System.Drawing.Size(108, 20)
        Me.TB_MinPointsDist.TabIndex = 3
        Me.TB_MinPointsDist.Text = "1.0"
        Me.TB_MinPointsDist.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TB_MinVolVal
        '
        Me.TB_MinVolVal.Location = New System.Drawing.Point(6, 33)
        Me.TB_MinVolVal.Name = "TB_MinVolVal"
        Me.TB_MinVolVal.Size = New System.Drawing.Size(108, 20)
        Me.TB_MinVolVal.TabIndex = 1
        Me.TB_MinVolVal.Text = "1.0"
        Me.TB_MinVolVal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label_MinVolVal
        '
        Me.Label_MinVolVal.AutoSize = True
        Me.Label_MinVolVal.ForeColor = System.Drawing.Color.Black
        Me.Label_MinVolVal.Location = New System.Drawing.Point(6, 16)
        Me.Label_MinVolVal.Name = "Label_MinVolVal"
        Me.Label_MinVolVal.Size = New System.Drawing.Size(86, 13)
        Me.Label_MinVolVal.TabIndex = 0
        Me.Label_MinVolVal.Text = "Label_MinVolVal"
        '
        'ChB_MinDist
        '
        Me.ChB_MinDist.AutoSize = True
        Me.ChB_MinDist.ForeColor = System.Drawing.Color.Black
        Me.ChB_MinDist.Location = New System.Drawing.Point(6, 58)
        Me.ChB_MinDist.Name = "ChB_MinDist"
        Me.ChB_MinDist.Size = New System.Drawing.Size(87, 17)
        Me.ChB_MinDist.TabIndex = 7
        Me.ChB_MinDist.Text = "ChB_MinDist"
        Me.ChB_MinDist.UseVisualStyleBackColor = True
        '
        'GB_HatchFillSettings
        '
        Me.GB_HatchFillSettings.Controls.Add(Me.TB_HatchFillAngle)
        Me.GB_HatchFillSettings.Controls.Add(Me.Label_HatchFillAngle)
        Me.GB_HatchFillSettings.Controls.Add(Me.TB_HatchFillScale)
        Me.GB_HatchFillSettings.Controls.Add(Me.Label_HatchFillScale)
        Me.GB_HatchFillSettings.ForeColor = System.Drawing.Color.Blue
        Me.GB_HatchFillSettings.Location = New System.Drawing.Point(348, 260)
        Me.GB_HatchFillSettings.Name = "GB_HatchFillSettings"
        Me.GB_HatchFillSettings.Size = New System.Drawing.Size(162, 58)
        Me.GB_HatchFillSettings.TabIndex = 9
        Me.GB_HatchFillSettings.TabStop = False
        Me.GB_HatchFillSettings.Text = "GB_HatchFillSettings"
        '
        'TB_HatchFillAngle
        '
        Me.TB_HatchFillAngle.Location = New System.Drawing.Point(86, 32)
        Me.TB_HatchFillAngle.Name = "TB_HatchFillAngle"
        Me.TB_HatchFillAngle.Size = New System.Drawing.Size(70, 20)
        Me.TB_HatchFillAngle.TabIndex = 3
        Me.TB_HatchFillAngle.Text = "0"
        Me.TB_HatchFillAngle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label_HatchFillAngle
        '
        Me.Label_HatchFillAngle.AutoSize = True
        Me.Label_HatchFillAngle.ForeColor = System.Drawing.Color.Black
        Me.Label_HatchFillAngle.Location = New System.Drawing.Point(83, 16)
        Me.Label_HatchFillAngle.Name = "Label_HatchFillAngle"
        Me.Label_HatchFillAngle.Size = New System.Drawing.Size(34, 13)
        Me.Label_HatchFillAngle.TabIndex = 2
        Me.Label_HatchFillAngle.Text = "Angle"
        '
        'TB_HatchFillScale
        '
        Me.TB_HatchFillScale.Location = New System.Drawing.Point(6, 32)
        Me.TB_HatchFillScale.Name = "TB_HatchFillScale"
        Me.TB_HatchFillScale.Size = New System.Drawing.Size(70, 20)
        Me.TB_HatchFillScale.TabIndex = 1
        Me.TB_HatchFillScale.Text = "1.0"
        Me.TB_HatchFillScale.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label_HatchFillScale
        '
        Me.Label_HatchFillScale.AutoSize = True
        Me.Label_HatchFillScale.ForeColor = System.Drawing.Color.Black
        Me.Label_HatchFillScale.Location = New System.Drawing.Point(6, 16)
        Me.Label_HatchFillScale.Name = "Label_HatchFillScale"
        Me.Label_HatchFillScale.Size = New System.Drawing.Size(34, 13)
        Me.Label_HatchFillScale.TabIndex = 0
        Me.Label_HatchFillScale.Text = "Scale"
        '
        'GB_HatchCutSettings
        '
        Me.GB_HatchCutSettings.Controls.Add(Me.TB_HatchCutAngle)
        Me.GB_HatchCutSettings.Controls.Add(Me.Label_HatchCutAngle)
        Me.GB_HatchCutSettings.Controls.Add(Me.TB_HatchCutScale)
        Me.GB_HatchCutSettings.Controls.Add(Me.Label_HatchCutScale)
        Me.GB_HatchCutSettings.ForeColor = System.Drawing.Color.Blue
        Me.GB_HatchCutSettings.Location = New System.Drawing.Point(348, 196)
        Me.GB_HatchCutSettings.Name = "GB_HatchCutSettings"
        Me.GB_HatchCutSettings.Size = New System.Drawing.Size(162, 58)
        Me.GB_HatchCutSettings.TabIndex = 10
        Me.GB_HatchCutSettings.TabStop = False
        Me.GB_HatchCutSettings.Text = "GB_HatchCutSettings"
        '
        'TB_HatchCutAngle
        '
        Me.TB_HatchCutAngle.Location = New System.Drawing.Point(86, 32)
        Me.TB_HatchCutAngle.Name = "TB_HatchCutAngle"
        Me.TB_HatchCutAngle.Size = New System.Drawing.Size(70, 20)
        Me.TB_HatchCutAngle.TabIndex = 3
        Me.TB_HatchCutAngle.Text = "0"
        Me.TB_HatchCutAngle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label_HatchCutAngle
        '
        Me.Label_HatchCutAngle.AutoSize = True
        Me.Label_HatchCutAngle.ForeColor = System.Drawing.Color.Black
        Me.Label_HatchCutAngle.Location = New System.Drawing.Point(83, 16)
        Me.Label_HatchCutAngle.Name = "Label_HatchCutAngle"
        Me.Label_HatchCutAngle.Size = New System.Drawing.Size(34, 13)
        Me.Label_HatchCutAngle.TabIndex = 2
        Me.Label_HatchCutAngle.Text = "Angle"
        '
        'TB_HatchCutScale
        '
        Me.TB_HatchCutScale.Location = New System.Drawing.Point(6, 32)
        Me.TB_HatchCutScale.Name = "TB_HatchCutScale"
        Me.TB_HatchCutScale.Size = New System.Drawing.Size(70, 20)
        Me.TB_HatchCutScale.TabIndex = 1
        Me.TB_HatchCutScale.Text = "1.0"
        Me.TB_HatchCutScale.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label_HatchCutScale
        '
        Me.Label_HatchCutScale.AutoSize = True
        Me.Label_HatchCutScale.ForeColor = System.Drawing.Color.Black
        Me.Label_HatchCutScale.Location = New System.Drawing.Point(6, 16)
        Me.Label_HatchCutScale.Name = "Label_HatchCutScale"
        Me.Label_HatchCutScale.Size = New System.Drawing.Size(34, 13)
        Me.Label_HatchCutScale.TabIndex = 0
        Me.Label_HatchCutScale.Text = "Scale"
        '
        'gb_contoursettings
        '
        Me.gb_contoursettings.Controls.Add(Me.tb_contlts)
        Me.gb_contoursettings.Controls.Add(Me.label_contlts)
        Me.gb_contoursettings.ForeColor = System.Drawing.Color.Blue
        Me.gb_contoursettings.Location = New System.Drawing.Point(348, 324)
        Me.gb_contoursettings.Name = "gb_contoursettings"
        Me.gb_contoursettings.Size = New System.Drawing.Size(162, 46)
        Me.gb_contoursettings.TabIndex = 11
        Me.gb_contoursettings.TabStop = False
        Me.gb_contoursettings.Text = "gb_contoursettings"
        '
        'tb_contlts
        '
        Me.tb_contlts.Location = New System.Drawing.Point(86, 19)
        Me.tb_contlts.Name = "tb_contlts"
        Me.tb_contlts.Size = New System.Drawing.Size(70, 20)
        Me.tb_contlts.TabIndex = 5
        Me.tb_contlts.Text = "-0"
        Me.tb_contlts.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'label_contlts
        '
        Me.label_contlts.ForeColor = System.Drawing.Color.Black
        Me.label_contlts.Location = New System.Drawing.Point(6, 16)
        Me.label_contlts.Name = "label_contlts"
        Me.label_contlts.Size = New System.Drawing.Size(74, 27)
        Me.label_contlts.TabIndex = 4
        Me.label_contlts.Text = "label_contlts"
        '
        'SettingsDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(525, 424)
        Me.Controls.Add(Me.gb_contoursettings)
        Me.Controls.Add(Me.GB_HatchCutSettings)
        Me.Controls.Add(Me.GB_HatchFillSettings)
        Me.Controls.Add(Me.GB_CommonSettings)
        Me.Controls.Add(Me.GB_VolumeSettings)
        Me.Controls.Add(Me.GB_DeltaSettings)
        Me.Controls.Add(Me.GB_FGSettings)
        Me.Controls.Add(Me.GB_EGSettings)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SettingsDialog"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GB_EGSettings.ResumeLayout(False)
        Me.GB_EGSettings.PerformLayout()
        Me.GB_FGSettings.ResumeLayout(False)
        Me.GB_FGSettings.PerformLayout()
        Me.GB_DeltaSettings.ResumeLayout(False)
        Me.GB_DeltaSettings.PerformLayout()
        Me.GB_VolumeSettings.ResumeLayout(False)
        Me.GB_VolumeSettings.PerformLayout()
        Me.GB_CommonSettings.ResumeLayout(False)
        Me.GB_CommonSettings.PerformLayout()
        Me.GB_HatchFillSettings.ResumeLayout(False)
        Me.GB_HatchFillSettings.PerformLayout()
        Me.GB_HatchCutSettings.ResumeLayout(False)
        Me.GB_HatchCutSettings.PerformLayout()
        Me.gb_contoursettings.ResumeLayout(False)
        Me.gb_contoursettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GB_EGSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TB_EGPointTextHeight As System.Windows.Forms.TextBox
    Friend WithEvents CB_EGPointTextStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label_EGPointTextPrecision As System.Windows.Forms.Label
    Friend WithEvents Label_EGPointTextHeight As System.Windows.Forms.Label
    Friend WithEvents Label_EGPointTextStyle As System.Windows.Forms.Label
    Friend WithEvents GB_FGSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TB_FGPointTextHeight As System.Windows.Forms.TextBox
    Friend WithEvents CB_FGPointTextStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label_FGPointTextPrecision As System.Windows.Forms.Label
    Friend WithEvents Label_FGPointTextHeight As System.Windows.Forms.Label
    Friend WithEvents Label_FGPointTextStyle As System.Windows.Forms.Label
    Friend WithEvents GB_DeltaSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TB_DeltaPointTextHeight As System.Windows.Forms.TextBox
    Friend WithEvents CB_DeltaPointTextStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label_DeltaPointTextPrecision As System.Windows.Forms.Label
    Friend WithEvents Label_DeltaPointTextHeight As System.Windows.Forms.Label
    Friend WithEvents Label_DeltaPointTextStyle As System.Windows.Forms.Label
    Friend WithEvents GB_VolumeSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TB_VolumePointTextHeight As System.Windows.Forms.TextBox
    Friend WithEvents CB_VolumePointTextStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label_VolumePointTextPrecision As System.Windows.Forms.Label
    Friend WithEvents Label_VolumePointTextHeight As System.Windows.Forms.Label
    Friend WithEvents Label_VolumePointTextStyle As System.Windows.Forms.Label
    Friend WithEvents CB_EGPointTextPrecision As System.Windows.Forms.ComboBox
    Friend WithEvents CB_FGPointTextPrecision As System.Windows.Forms.ComboBox
    Friend WithEvents CB_DeltaPointTextPrecision As System.Windows.Forms.ComboBox
    Friend WithEvents CB_VolumeTextPrecision As System.Windows.Forms.ComboBox
    Friend WithEvents GB_CommonSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TB_MinPointsDist As System.Windows.Forms.TextBox
    Friend WithEvents TB_MinVolVal As System.Windows.Forms.TextBox
    Friend WithEvents Label_MinVolVal As System.Windows.Forms.Label
    Friend WithEvents Label_DistUnit As System.Windows.Forms.Label
    Friend WithEvents Label_VolUnit As System.Windows.Forms.Label
    Friend WithEvents GB_HatchFillSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TB_HatchFillAngle As System.Windows.Forms.TextBox
    Friend WithEvents Label_HatchFillAngle As System.Windows.Forms.Label
    Friend WithEvents TB_HatchFillScale As System.Windows.Forms.TextBox
    Friend WithEvents Label_HatchFillScale As System.Windows.Forms.Label
    Friend WithEvents GB_HatchCutSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TB_HatchCutAngle As System.Windows.Forms.TextBox
    Friend WithEvents Label_HatchCutAngle As System.Windows.Forms.Label
    Friend WithEvents TB_HatchCutScale As System.Windows.Forms.TextBox
    Friend WithEvents Label_HatchCutScale As System.Windows.Forms.Label
    Friend WithEvents ChB_PointsTableInsertion As System.Windows.Forms.CheckBox
    Friend WithEvents ChB_MinDist As System.Windows.Forms.CheckBox
    Friend WithEvents ChB_CntrPoints As System.Windows.Forms.CheckBox
    Friend WithEvents ChB_ElevationGrouping As System.Windows.Forms.CheckBox
    Friend WithEvents gb_contoursettings As System.Windows.Forms.GroupBox
    Friend WithEvents tb_contlts As System.Windows.Forms.TextBox
    Friend WithEvents label_contlts As System.Windows.Forms.Label
End Class
