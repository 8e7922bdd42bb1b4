<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CartogrammaDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CartogrammaDialog))
        Me.TLP_Buttons = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.GB_Main = New System.Windows.Forms.GroupBox()
        Me.TLP_Main = New System.Windows.Forms.TableLayoutPanel()
        Me.CB_SurfaceEG = New System.Windows.Forms.ComboBox()
        Me.CB_SurfaceFG = New System.Windows.Forms.ComboBox()
        Me.Button_SelectBoundary = New System.Windows.Forms.Button()
        Me.ImageList_Main = New System.Windows.Forms.ImageList(Me.components)
        Me.Label_SurfaceEG = New System.Windows.Forms.Label()
        Me.Label_SurfaceFG = New System.Windows.Forms.Label()
        Me.Label_Boundary = New System.Windows.Forms.Label()
        Me.Label_StartPoint = New System.Windows.Forms.Label()
        Me.Button_PickStartPoint = New System.Windows.Forms.Button()
        Me.Label_Angle = New System.Windows.Forms.Label()
        Me.TB_Angle = New System.Windows.Forms.TextBox()
        Me.Button_GetDirection = New System.Windows.Forms.Button()
        Me.Button_DrawBoundary = New System.Windows.Forms.Button()
        Me.Button_PickSurfaceEG = New System.Windows.Forms.Button()
        Me.Button_PickSurfaceFG = New System.Windows.Forms.Button()
        Me.Label_BoundaryNotSelected = New System.Windows.Forms.Label()
        Me.Label_StartPointNotSelected = New System.Windows.Forms.Label()
        Me.GB_Settings = New System.Windows.Forms.GroupBox()
        Me.TLP_Settings = New System.Windows.Forms.TableLayoutPanel()
        Me.CB_CalcMeth = New System.Windows.Forms.ComboBox()
        Me.Label_CalcMeth = New System.Windows.Forms.Label()
        Me.Label_SquareSize = New System.Windows.Forms.Label()
        Me.TB_SquareSize = New System.Windows.Forms.TextBox()
        Me.ChB_HatchCut = New System.Windows.Forms.CheckBox()
        Me.ChB_HatchFill = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TB_HatchCut_Name = New System.Windows.Forms.TextBox()
        Me.TB_HatchFill_Name = New System.Windows.Forms.TextBox()
        Me.Button_HatchFill_Select = New System.Windows.Forms.Button()
        Me.Button_HatchCut_Select = New System.Windows.Forms.Button()
        Me.Button_HatchCut_ColorSelect = New System.Windows.Forms.Button()
        Me.Button_HatchFill_ColorSelect = New System.Windows.Forms.Button()
        Me.Label_HatchCut_Color = New System.Windows.Forms.Label()
        Me.Label_HatchFill_Color = New System.Windows.Forms.Label()
        Me.ChB_BoundaryPointsTable = New System.Windows.Forms.CheckBox()
        Me.chb_autoupdate = New System.Windows.Forms.CheckBox()
        Me.btn_settings = New System.Windows.Forms.Button()
        Me.btn_splitterlines = New System.Windows.Forms.Button()
        Me.TLP_Buttons.SuspendLayout()
        Me.GB_Main.SuspendLayout()
        Me.TLP_Main.SuspendLayout()
        Me.GB_Settings.SuspendLayout()
        Me.TLP_Settings.SuspendLayout()
        Me.SuspendLayout()
        '
        'TLP_Buttons
        '
        Me.TLP_Buttons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TLP_Buttons.ColumnCount = 2
        Me.TLP_Buttons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLP_Buttons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLP_Buttons.Controls.Add(Me.OK_Button, 0, 0)
        Me.TLP_Buttons.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TLP_Buttons.Location = New System.Drawing.Point(357, 376)
        Me.TLP_Buttons.Name = "TLP_Buttons"
        Me.TLP_Buttons.RowCount = 1
        Me.TLP_Buttons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLP_Buttons.Size = New System.Drawing.Size(146, 29)
        Me.TLP_Buttons.TabIndex = 4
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
        'GB_Main
        '
        Me.GB_Main.Controls.Add(Me.TLP_Main)
        Me.GB_Main.Location = New System.Drawing.Point(12, 12)
        Me.GB_Main.Name = "GB_Main"
        Me.GB_Main.Size = New System.Drawing.Size(491, 150)
        Me.GB_Main.TabIndex = 0
        Me.GB_Main.TabStop = False
        Me.GB_Main.Text = "GB_Main"
        '
        'TLP_Main
        '
        Me.TLP_Main.ColumnCount = 6
        Me.TLP_Main.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TLP_Main.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TLP_Main.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.TLP_Main.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
        Me.TLP_Main.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TLP_Main.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TLP_Main.Controls.Add(Me.CB_SurfaceEG, 1, 0)
        Me.TLP_Main.Controls.Add(Me.CB_SurfaceFG, 1, 1)
        Me.TLP_Main.Controls.Add(Me.Button_SelectBoundary, 1, 2)
        Me.TLP_Main.Controls.Add(Me.Label_SurfaceEG, 0, 0)
        Me.TLP_Main.Controls.Add(Me.Label_SurfaceFG, 0, 1)
        Me.TLP_Main.Controls.Add(Me.Label_Boundary, 0, 2)
        Me.TLP_Main.Controls.Add(Me.Label_StartPoint, 0, 3)
        Me.TLP_Main.Controls.Add(Me.Button_PickStartPoint, 1, 3)
        Me.TLP_Main.Controls.Add(Me.Label_Angle, 0, 4)
        Me.TLP_Main.Controls.Add(Me.TB_Angle, 1, 4)
        Me.TLP_Main.Controls.Add(Me.Button_GetDirection, 4, 4)
        Me.TLP_Main.Controls.Add(Me.Button_DrawBoundary, 4, 2)
        Me.TLP_Main.Controls.Add(Me.Button_PickSurfaceEG, 5, 0)
        Me.TLP_Main.Controls.Add(Me.Button_PickSurfaceFG, 5, 1)
        Me.TLP_Main.Controls.Add(Me.Label_BoundaryNotSelected, 2, 2)
        Me.TLP_Main.Controls.Add(Me.Label_StartPointNotSelected, 2, 3)
        Me.TLP_Main.Location = New System.Drawing.Point(6, 19)
        Me.TLP_Main.Name = "TLP_Main"
        Me.TLP_Main.RowCount = 5
        Me.TLP_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TLP_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TLP_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TLP_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TLP_Main.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLP_Main.Size = New System.Drawing.Size(479, 125)
        Me.TLP_Main.TabIndex = 0
        '
        'CB_SurfaceEG
        '
        Me.TLP_Main.SetColumnSpan(Me.CB_SurfaceEG, 4)
        Me.CB_SurfaceEG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CB_SurfaceEG.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_SurfaceEG.FormattingEnabled = True
        Me.CB_SurfaceEG.Location = New System.Drawing.Point(203, 3)
        Me.CB_SurfaceEG.Name = "CB_SurfaceEG"
        Me.CB_SurfaceEG.Size = New System.Drawing.Size(244, 21)
        Me.CB_SurfaceEG.TabIndex = 0
        '
        'CB_SurfaceFG
        '
        Me.TLP_Main.SetColumnSpan(Me.CB_SurfaceFG, 4)
        Me.CB_SurfaceFG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CB_SurfaceFG.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_SurfaceFG.FormattingEnabled = True
        Me.CB_SurfaceFG.Location = New System.Drawing.Point(203, 28)
        Me.CB_SurfaceFG.Name = "CB_SurfaceFG"
        Me.CB_SurfaceFG.Size = New System.Drawing.Size(244, 21)
        Me.CB_SurfaceFG.TabIndex = 2
        '
        'Button_SelectBoundary
        '
        Me.Button_SelectBoundary.ImageIndex = 0
        Me.Button_SelectBoundary.ImageList = Me.ImageList_Main
        Me.Button_SelectBoundary.Location = New System.Drawing.Point(203, 51)
        Me.Button_SelectBoundary.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button_SelectBoundary.Name = "Button_SelectBoundary"
        Me.Button_SelectBoundary.Size = New System.Drawing.Size(23, 23)
        Me.Button_SelectBoundary.TabIndex = 4
        Me.Button_SelectBoundary.UseVisualStyleBackColor = True
        '
        'ImageList_Main
        '
        Me.ImageList_Main.ImageStream = CType(resources.GetObject("ImageList_Main.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList_Main.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList_Main.Images.SetKeyName(0, "adsk_pickfromdrawing.png")
        Me.ImageList_Main.Images.SetKeyName(1, "adsk_pickpoint.png")
        Me.ImageList_Main.Images.SetKeyName(2, "adsk_drawpline.png")
        Me.ImageList_Main.Images.SetKeyName(3, "adsk_selectangle.png")
        Me.ImageList_Main.Images.SetKeyName(4, "adsk_pick.png")
        '
        'Label_SurfaceEG
        '
        Me.Label_SurfaceEG.AutoSize = True
        Me.Label_SurfaceEG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_SurfaceEG.Location = New System.Drawing.Point(3, 0)
        Me.Label_SurfaceEG.Name = "Label_SurfaceEG"
        Me.Label_SurfaceEG.Size = New System.Drawing.Size(194, 25)
        Me.Label_SurfaceEG.TabIndex = 2
        Me.Label_SurfaceEG.Text = "Label_SurfaceEG"
        Me.Label_SurfaceEG.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label_SurfaceFG
        '
        Me.Label_SurfaceFG.AutoSize = True
        Me.Label_SurfaceFG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_SurfaceFG.Location = New System.Drawing.Point(3, 25)
        Me.Label_SurfaceFG.Name = "Label_SurfaceFG"
        Me.Label_SurfaceFG.Size = New System.Drawing.Size(194, 25)
        Me.Label_SurfaceFG.TabIndex = 3
        Me.Label_SurfaceFG.Text = "Label_SurfaceFG"
        Me.Label_SurfaceFG.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label_Boundary
        '
        Me.Label_Boundary.AutoSize = True
        Me.Label_Boundary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_Boundary.Location = New System.Drawing.Point(3, 50)
        Me.Label_Boundary.Name = "Label_Boundary"
        Me.Label_Boundary.Size = New System.Drawing.Size(194, 25)
        Me.Label_Boundary.TabIndex = 4
        Me.Label_Boundary.Text = "Label_Boundary"
        Me.Label_Boundary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label_StartPoint
        '
        Me.Label_StartPoint.AutoSize = True
        Me.Label_StartPoint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_StartPoint.Location = New System.Drawing.Point(3, 75)
        Me.Label_StartPoint.Name = "Label_StartPoint"
        Me.Label_StartPoint.Size = New System.Drawing.Size(194, 25)
        Me.Label_StartPoint.TabIndex = 5
        Me.Label_StartPoint.Text = "Label_StartPoint"
        Me.Label_StartPoint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button_PickStartPoint
        '
        Me.Button_PickStartPoint.ImageIndex = 1
        Me.Button_PickStartPoint.ImageList = Me.ImageList_Main
        Me.Button_PickStartPoint.Location = New System.Drawing.Point(203, 76)
        Me.Button_PickStartPoint.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button_PickStartPoint.Name = "Button_PickStartPoint"
        Me.Button_PickStartPoint.Size = New System.Drawing.Size(23, 23)
        Me.Button_PickStartPoint.TabIndex = 6
        Me.Button_PickStartPoint.UseVisualStyleBackColor = True
        '
        'Label_Angle
        '
        Me.Label_Angle.AutoSize = True
        Me.Label_Angle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_Angle.Location = New System.Drawing.Point(3, 100)
        Me.Label_Angle.Name = "Label_Angle"
        Me.Label_Angle.Size = New System.Drawing.Size(194, 26)
        Me.Label_Angle.TabIndex = 7
        Me.Label_Angle.Text = "Label_Angle"
        Me.Label_Angle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TB_Angle
        '
        Me.TB_Angle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TLP_Main.SetColumnSpan(Me.TB_Angle, 2)
        Me.TB_Angle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TB_Angle.Location = New System.Drawing.Point(203, 103)
        Me.TB_Angle.Name = "TB_Angle"
        Me.TB_Angle.Size = New System.Drawing.Size(69, 20)
        Me.TB_Angle.TabIndex = 7
        Me.TB_Angle.Text = "0"
        Me.TB_Angle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Button_GetDirection
        '
        Me.Button_GetDirection.ImageIndex = 3
        Me.Button_GetDirection.ImageList = Me.ImageList_Main
        Me.Button_GetDirection.Location = New System.Drawing.Point(353, 101)
        Me.Button_GetDirection.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button_GetDirection.Name = "Button_GetDirection"
        Me.Button_GetDirection.Size = New System.Drawing.Size(23, 23)
        Me.Button_GetDirection.TabIndex = 8
        Me.Button_GetDirection.UseVisualStyleBackColor = True
        '
        'Button_DrawBoundary
        '
        Me.Button_DrawBoundary.ImageIndex = 2
        Me.Button_DrawBoundary.ImageList = Me.ImageList_Main
        Me.Button_DrawBoundary.Location = New System.Drawing.Point(353, 51)
        Me.Button_DrawBoundary.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button_DrawBoundary.Name = "Button_DrawBoundary"
        Me.Button_DrawBoundary.Size = New System.Drawing.Size(23, 23)
        Me.Button_DrawBoundary.TabIndex = 5
        Me.Button_DrawBoundary.UseVisualStyleBackColor = True
        Me.Button_DrawBoundary.Visible = False
        '
        'Button_PickSurfaceEG
        '
        Me.Button_PickSurfaceEG.ImageIndex = 0
        Me.Button_PickSurfaceEG.ImageList = Me.ImageList_Main
        Me.Button_PickSurfaceEG.Location = New System.Drawing.Point(453, 1)
        Me.Button_PickSurfaceEG.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button_PickSurfaceEG.Name = "Button_PickSurfaceEG"
        Me.Button_PickSurfaceEG.Size = New System.Drawing.Size(23, 23)
        Me.Button_PickSurfaceEG.TabIndex = 1
        Me.Button_PickSurfaceEG.UseVisualStyleBackColor = True
        '
        'Button_PickSurfaceFG
        '
        Me.Button_PickSurfaceFG.ImageIndex = 0
        Me.Button_PickSurfaceFG.ImageList = Me.ImageList_Main
        Me.Button_PickSurfaceFG.Location = New System.Drawing.Point(453, 26)
        Me.Button_PickSurfaceFG.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button_PickSurfaceFG.Name = "Button_PickSurfaceFG"
        Me.Button_PickSurfaceFG.Size = New System.Drawing.Size(23, 23)
        Me.Button_PickSurfaceFG.TabIndex = 3
        Me.Button_PickSurfaceFG.UseVisualStyleBackColor = True
        '
        'Label_BoundaryNotSelected
        '
        Me.Label_BoundaryNotSelected.AutoSize = True
        Me.TLP_Main.SetColumnSpan(Me.Label_BoundaryNotSelected, 2)
        Me.Label_BoundaryNotSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_BoundaryNotSelected.Location = New System.Drawing.Point(232, 50)
        Me.Label_BoundaryNotSelected.Name = "Label_BoundaryNotSelected"
        Me.Label_BoundaryNotSelected.Size = New System.Drawing.Size(115, 25)
        Me.Label_BoundaryNotSelected.TabIndex = 12
        Me.Label_BoundaryNotSelected.Text = "BoundaryNotSelected"
        Me.Label_BoundaryNotSelected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label_StartPointNotSelected
        '
        Me.Label_StartPointNotSelected.AutoSize = True
        Me.TLP_Main.SetColumnSpan(Me.Label_StartPointNotSelected, 3)
        Me.Label_StartPointNotSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_StartPointNotSelected.Location = New System.Drawing.Point(232, 75)
        Me.Label_StartPointNotSelected.Name = "Label_StartPointNotSelected"
        Me.Label_StartPointNotSelected.Size = New System.Drawing.Size(215, 25)
        Me.Label_StartPointNotSelected.TabIndex = 13
        Me.Label_StartPointNotSelected.Text = "PointNotSelected"
        Me.Label_StartPointNotSelected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GB_Settings
        '
        Me.GB_Settings.Controls.Add(Me.TLP_Settings)
        Me.GB_Settings.Location = New System.Drawing.Point(12, 168)
        Me.GB_Settings.Name = "GB_Settings"
        Me.GB_Settings.Size = New System.Drawing.Size(491, 182)
        Me.GB_Settings.TabIndex = 1
        Me.GB_Settings.TabStop = False
        Me.GB_Settings.Text = "GB_Settings"
        '
        'TLP_Settings
        '
        Me.TLP_Settings.ColumnCount = 7
        Me.TLP_Settings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TLP_Settings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
        Me.TLP_Settings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
        Me.TLP_Settings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TLP_Settings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 11.0!))
        Me.TLP_Settings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TLP_Settings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TLP_Settings.Controls.Add(Me.CB_CalcMeth, 1, 0)
        Me.TLP_Settings.Controls.Add(Me.Label_CalcMeth, 0, 0)
        Me.TLP_Settings.Controls.Add(Me.Label_SquareSize, 0, 1)
        Me.TLP_Settings.Controls.Add(Me.TB_SquareSize, 1, 1)
        Me.TLP_Settings.Controls.Add(Me.ChB_HatchCut, 0, 2)
        Me.TLP_Settings.Controls.Add(Me.ChB_HatchFill, 0, 3)
        Me.TLP_Settings.Controls.Add(Me.Button1, 3, 1)
        Me.TLP_Settings.Controls.Add(Me.TB_HatchCut_Name, 1, 2)
        Me.TLP_Settings.Controls.Add(Me.TB_HatchFill_Name, 1, 3)
        Me.TLP_Settings.Controls.Add(Me.Button_HatchFill_Select, 3, 3)
        Me.TLP_Settings.Controls.Add(Me.Button_HatchCut_Select, 3, 2)
        Me.TLP_Settings.Controls.Add(Me.Button_HatchCut_ColorSelect, 6, 2)
        Me.TLP_Settings.Controls.Add(Me.Button_HatchFill_ColorSelect, 6, 3)
        Me.TLP_Settings.Controls.Add(Me.Label_HatchCut_Color, 5, 2)
        Me.TLP_Settings.Controls.Add(Me.Label_HatchFill_Color, 5, 3)
        Me.TLP_Settings.Controls.Add(Me.ChB_BoundaryPointsTable, 0, 4)
        Me.TLP_Settings.Controls.Add(Me.chb_autoupdate, 0, 5)
        Me.TLP_Settings.Location = New System.Drawing.Point(6, 19)
        Me.TLP_Settings.Name = "TLP_Settings"
        Me.TLP_Settings.RowCount = 6
        Me.TLP_Settings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TLP_Settings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TLP_Settings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TLP_Settings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TLP_Settings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TLP_Settings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLP_Settings.Size = New System.Drawing.Size(479, 160)
        Me.TLP_Settings.TabIndex = 1
        '
        'CB_CalcMeth
        '
        Me.TLP_Settings.SetColumnSpan(Me.CB_CalcMeth, 4)
        Me.CB_CalcMeth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CB_CalcMeth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_CalcMeth.FormattingEnabled = True
        Me.CB_CalcMeth.Location = New System.Drawing.Point(203, 3)
        Me.CB_CalcMeth.Name = "CB_CalcMeth"
        Me.CB_CalcMeth.Size = New System.Drawing.Size(184, 21)
        Me.CB_CalcMeth.TabIndex = 0
        '
        'Label_CalcMeth
        '
        Me.Label_CalcMeth.AutoSize = True
        Me.Label_CalcMeth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_CalcMeth.Location = New System.Drawing.Point(3, 0)
        Me.Label_CalcMeth.Name = "Label_CalcMeth"
        Me.Label_CalcMeth.Size = New System.Drawing.Size(194, 25)
        Me.Label_CalcMeth.TabIndex = 2
        Me.Label_CalcMeth.Text = "Label_CalcMeth"
        Me.Label_CalcMeth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label_SquareSize
        '
        Me.Label_SquareSize.AutoSize = True
        Me.Label_SquareSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_SquareSize.Location = New System.Drawing.Point(3, 25)
        Me.Label_SquareSize.Name = "Label_SquareSize"
        Me.Label_SquareSize.Size = New System.Drawing.Size(194, 25)
        Me.Label_SquareSize.TabIndex = 3
        Me.Label_SquareSize.Text = "Label_SquareSize"
        Me.Label_SquareSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TB_SquareSize
        '
        Me.TB_SquareSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TB_SquareSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TB_SquareSize.Location = New System.Drawing.Point(203, 28)
        Me.TB_SquareSize.Name = "TB_SquareSize"
        Me.TB_SquareSize.Size = New System.Drawing.Size(69, 20)
        Me.TB_SquareSize.TabIndex = 1
        Me.TB_SquareSize.Text = "20.0"
        Me.TB_SquareSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ChB_HatchCut
        '
        Me.ChB_HatchCut.AutoSize = True
        Me.ChB_HatchCut.Checked = True
        Me.ChB_HatchCut.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChB_HatchCut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChB_HatchCut.Location = New System.Drawing.Point(3, 53)
        Me.ChB_HatchCut.Name = "ChB_HatchCut"
        Me.ChB_HatchCut.Size = New System.Drawing.Size(194, 19)
        Me.ChB_HatchCut.TabIndex = 3
        Me.ChB_HatchCut.Text = "ChB_HatchCut"
        Me.ChB_HatchCut.UseVisualStyleBackColor = True
        '
        'ChB_HatchFill
        '
        Me.ChB_HatchFill.AutoSize = True
        Me.ChB_HatchFill.Checked = True
        Me.ChB_HatchFill.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChB_HatchFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChB_HatchFill.Location = New System.Drawing.Point(3, 78)
        Me.ChB_HatchFill.Name = "ChB_HatchFill"
        Me.ChB_HatchFill.Size = New System.Drawing.Size(194, 19)
        Me.ChB_HatchFill.TabIndex = 4
        Me.ChB_HatchFill.Text = "ChB_HatchFill"
        Me.ChB_HatchFill.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(353, 26)
        Me.Button1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(23, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'TB_HatchCut_Name
        '
        Me.TB_HatchCut_Name.BackColor = System.Drawing.Color.White
        Me.TB_HatchCut_Name.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TLP_Settings.SetColumnSpan(Me.TB_HatchCut_Name, 2)
        Me.TB_HatchCut_Name.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.TB_HatchCut_Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TB_HatchCut_Name.Location = New System.Drawing.Point(203, 53)
        Me.TB_HatchCut_Name.Name = "TB_HatchCut_Name"
        Me.TB_HatchCut_Name.ReadOnly = True
        Me.TB_HatchCut_Name.Size = New System.Drawing.Size(144, 20)
        Me.TB_HatchCut_Name.TabIndex = 3
        Me.TB_HatchCut_Name.Text = "TB_HatchCut_Name"
        '
        'TB_HatchFill_Name
        '
        Me.TB_HatchFill_Name.BackColor = System.Drawing.Color.White
        Me.TB_HatchFill_Name.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TLP_Settings.SetColumnSpan(Me.TB_HatchFill_Name, 2)
        Me.TB_HatchFill_Name.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.TB_HatchFill_Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TB_HatchFill_Name.Location = New System.Drawing.Point(203, 78)
        Me.TB_HatchFill_Name.Name = "TB_HatchFill_Name"
        Me.TB_HatchFill_Name.ReadOnly = True
        Me.TB_HatchFill_Name.Size = New System.Drawing.Size(144, 20)
        Me.TB_HatchFill_Name.TabIndex = 7
        Me.TB_HatchFill_Name.Text = "TB_HatchFill_Name"
        '
        'Button_HatchFill_Select
        '
        Me.Button_HatchFill_Select.ImageIndex = 4
        Me.Button_HatchFill_Select.ImageList = Me.ImageList_Main
        Me.Button_HatchFill_Select.Location = New System.Drawing.Point(353, 76)
        Me.Button_HatchFill_Select.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button_HatchFill_Select.Name = "Button_HatchFill_Select"
        Me.Button_HatchFill_Select.Size = New System.Drawing.Size(23, 23)
        Me.Button_HatchFill_Select.TabIndex = 8
        Me.Button_HatchFill_Select.UseVisualStyleBackColor = True
        '
        'Button_HatchCut_Select
        '
        Me.Button_HatchCut_Select.ImageIndex = 4
        Me.Button_HatchCut_Select.ImageList = Me.ImageList_Main
        Me.Button_HatchCut_Select.Location = New System.Drawing.Point(353, 51)
        Me.Button_HatchCut_Select.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button_HatchCut_Select.Name = "Button_HatchCut_Select"
        Me.Button_HatchCut_Select.Size = New System.Drawing.Size(23, 23)
        Me.Button_HatchCut_Select.TabIndex = 4
        Me.Button_HatchCut_Select.UseVisualStyleBackColor = True
        '
        'Button_HatchCut_ColorSelect
        '
        Me.Button_HatchCut_ColorSelect.ImageIndex = 4
        Me.Button_HatchCut_ColorSelect.ImageList = Me.ImageList_Main
        Me.Button_HatchCut_ColorSelect.Location = New System.Drawing.Point(453, 51)
        Me.Button_HatchCut_ColorSelect.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button_HatchCut_ColorSelect.Name = "Button_HatchCut_ColorSelect"
        Me.Button_HatchCut_ColorSelect.Size = New System.Drawing.Size(23, 23)
        Me.Button_HatchCut_ColorSelect.TabIndex = 6
        Me.Button_HatchCut_ColorSelect.UseVisualStyleBackColor = True
        '
        'Button_HatchFill_ColorSelect
        '
        Me.Button_HatchFill_ColorSelect.ImageIndex = 4
        Me.Button_HatchFill_ColorSelect.ImageList = Me.ImageList_Main
        Me.Button_HatchFill_ColorSelect.Location = New System.Drawing.Point(453, 76)
        Me.Button_HatchFill_ColorSelect.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button_HatchFill_ColorSelect.Name = "Button_HatchFill_ColorSelect"
        Me.Button_HatchFill_ColorSelect.Size = New System.Drawing.Size(23, 23)
        Me.Button_HatchFill_ColorSelect.TabIndex = 10
        Me.Button_HatchFill_ColorSelect.UseVisualStyleBackColor = True
        '
        'Label_HatchCut_Color
        '
        Me.Label_HatchCut_Color.BackColor = System.Drawing.Color.Red
        Me.Label_HatchCut_Color.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label_HatchCut_Color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_HatchCut_Color.Location = New System.Drawing.Point(393, 53)
        Me.Label_HatchCut_Color.Margin = New System.Windows.Forms.Padding(3)
        Me.Label_HatchCut_Color.Name = "Label_HatchCut_Color"
        Me.Label_HatchCut_Color.Size = New System.Drawing.Size(54, 19)
        Me.Label_HatchCut_Color.TabIndex = 11
        '
        'Label_HatchFill_Color
        '
        Me.Label_HatchFill_Color.BackColor = System.Drawing.Color.Blue
        Me.Label_HatchFill_Color.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label_HatchFill_Color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_HatchFill_Color.Location = New System.Drawing.Point(393, 78)
        Me.Label_HatchFill_Color.Margin = New System.Windows.Forms.Padding(3)
        Me.Label_HatchFill_Color.Name = "Label_HatchFill_Color"
        Me.Label_HatchFill_Color.Size = New System.Drawing.Size(54, 19)
        Me.Label_HatchFill_Color.TabIndex = 12
        '
        'ChB_BoundaryPointsTable
        '
        Me.ChB_BoundaryPointsTable.AutoSize = True
        Me.TLP_Settings.SetColumnSpan(Me.ChB_BoundaryPointsTable, 7)
        Me.ChB_BoundaryPointsTable.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ChB_BoundaryPointsTable.Location = New System.Drawing.Point(3, 110)
        Me.ChB_BoundaryPointsTable.Name = "ChB_BoundaryPointsTable"
        Me.ChB_BoundaryPointsTable.Size = New System.Drawing.Size(473, 17)
        Me.ChB_BoundaryPointsTable.TabIndex = 13
        Me.ChB_BoundaryPointsTable.Text = "ChB_BoundaryPointsTable"
        Me.ChB_BoundaryPointsTable.UseVisualStyleBackColor = True
        '
        'chb_autoupdate
        '
        Me.chb_autoupdate.AutoSize = True
        Me.TLP_Settings.SetColumnSpan(Me.chb_autoupdate, 7)
        Me.chb_autoupdate.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.chb_autoupdate.Location = New System.Drawing.Point(3, 140)
        Me.chb_autoupdate.Name = "chb_autoupdate"
        Me.chb_autoupdate.Size = New System.Drawing.Size(473, 17)
        Me.chb_autoupdate.TabIndex = 14
        Me.chb_autoupdate.Text = "chb_autoupdate"
        Me.chb_autoupdate.UseVisualStyleBackColor = True
        '
        'btn_settings
        '
        Me.btn_settings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_settings.Location = New System.Drawing.Point(12, 354)
        Me.btn_settings.Name = "btn_settings"
        Me.btn_settings.Size = New System.Drawing.Size(150, 23)
        Me.btn_settings.TabIndex = 2
        Me.btn_settings.Text = "btn_settings"
        Me.btn_settings.UseVisualStyleBackColor = True
        '
        'btn_splitterlines
        '
        Me.btn_splitterlines.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_splitterlines.Location = New System.Drawing.Point(12, 383)
        Me.btn_splitterlines.Name = "btn_splitterlines"
        Me.btn_splitterlines.Size = New System.Drawing.Size(150, 23)
        Me.btn_splitterlines.TabIndex = 3
        Me.btn_splitterlines.Text = "btn_splitterlines"
        Me.btn_splitterlines.UseVisualStyleBackColor = True
        '
        'CartogrammaDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(515, 439)
        Me.ControlBox = False
        Me.Controls.Add(Me.btn_splitterlines)
        Me.Controls.Add(Me.btn_settings)
        Me.Controls.Add(Me.GB_Settings)
        Me.Controls.Add(Me.GB_Main)
        Me.Controls.Add(Me.TLP_Buttons)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(531, 455)
        Me.Name = "CartogrammaDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CartogrammaDialog"
        Me.TLP_Buttons.ResumeLayout(False)
        Me.GB_Main.ResumeLayout(False)
        Me.TLP_Main.ResumeLayout(False)
        Me.TLP_Main.PerformLayout()
        Me.GB_Settings.ResumeLayout(False)
        Me.TLP_Settings.ResumeLayout(False)
        Me.TLP_Settings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TLP_Buttons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GB_Main As System.Windows.Forms.GroupBox
    Friend WithEvents TLP_Main As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Button_DrawBoundary As System.Windows.Forms.Button
    Friend WithEvents CB_SurfaceEG As System.Windows.Forms.ComboBox
    Friend WithEvents CB_SurfaceFG As System.Windows.Forms.ComboBox
    Friend WithEvents Button_SelectBoundary As System.Windows.Forms.Button
    Friend WithEvents Label_SurfaceEG As System.Windows.Forms.Label
    Friend WithEvents Label_SurfaceFG As System.Windows.Forms.Label
    Friend WithEvents Label_Boundary As System.Windows.Forms.Label
    Friend WithEvents Label_StartPoint As System.Windows.Forms.Label
    Friend WithEvents Button_PickStartPoint As System.Windows.Forms.Button
    Friend WithEvents GB_Settings As System.Windows.Forms.GroupBox
    Friend WithEvents Label_Angle As System.Windows.Forms.Label
    Friend WithEvents TB_Angle As System.Windows.Forms.TextBox
    Friend WithEvents Button_GetDirection As System.Windows.Forms.Button
    Friend WithEvents TLP_Settings As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CB_CalcMeth As System.Windows.Forms.ComboBox
    Friend WithEvents Label_CalcMeth As System.Windows.Forms.Label
    Friend WithEvents Label_SquareSize As System.Windows.Forms.Label
    Friend WithEvents TB_SquareSize As System.Windows.Forms.TextBox
    Friend WithEvents ChB_HatchCut As System.Windows.Forms.CheckBox
    Friend WithEvents ChB_HatchFill As System.Windows.Forms.CheckBox
    Friend WithEvents Button_PickSurfaceEG As System.Windows.Forms.Button
    Friend WithEvents Button_PickSurfaceFG As System.Windows.Forms.Button
    Friend WithEvents ImageList_Main As System.Windows.Forms.ImageList
    Friend WithEvents Label_BoundaryNotSelected As System.Windows.Forms.Label
    Friend WithEvents Label_StartPointNotSelected As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TB_HatchCut_Name As System.Windows.Forms.TextBox
    Friend WithEvents TB_HatchFill_Name As System.Windows.Forms.TextBox
    Friend WithEvents Button_HatchFill_Select As System.Windows.Forms.Button
    Friend WithEvents Button_HatchCut_Select As System.Windows.Forms.Button
    Friend WithEvents Button_HatchCut_ColorSelect As System.Windows.Forms.Button
    Friend WithEvents Button_HatchFill_ColorSelect As System.Windows.Forms.Button
    Friend WithEvents Label_HatchCut_Color As System.Windows.Forms.Label
    Friend WithEvents Label_HatchFill_Color As System.Windows.Forms.Label
    Friend WithEvents ChB_BoundaryPointsTable As System.Windows.Forms.CheckBox
    Friend WithEvents btn_settings As System.Windows.Forms.Button
    Friend WithEvents btn_splitterlines As System.Windows.Forms.Button
    Friend WithEvents chb_autoupdate As System.Windows.Forms.CheckBox

End Class
