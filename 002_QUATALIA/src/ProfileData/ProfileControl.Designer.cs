namespace QUATALIA.ProfileData {
    partial class ProfileControl {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        private void InitializeComponent() {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            this.gb_profile = new System.Windows.Forms.GroupBox();
            this.button_pickprofile = new System.Windows.Forms.Button();
            this.tb_profile_end = new System.Windows.Forms.TextBox();
            this.cb_profile = new System.Windows.Forms.ComboBox();
            this.tb_profile_start = new System.Windows.Forms.TextBox();
            this.label_profile_start = new System.Windows.Forms.Label();
            this.cb_alignment = new System.Windows.Forms.ComboBox();
            this.label_profile_end = new System.Windows.Forms.Label();
            this.cb_site = new System.Windows.Forms.ComboBox();
            this.label_profile = new System.Windows.Forms.Label();
            this.label_alignment = new System.Windows.Forms.Label();
            this.label_site = new System.Windows.Forms.Label();
            this.gb_properties = new System.Windows.Forms.GroupBox();
            this.gb_profilepoints = new System.Windows.Forms.GroupBox();
            this.chb_alignmentgeometry = new System.Windows.Forms.CheckBox();
            this.chb_profilegeometry = new System.Windows.Forms.CheckBox();
            this.tb_interval = new System.Windows.Forms.TextBox();
            this.label_interval = new System.Windows.Forms.Label();
            this.cb_reporttype = new System.Windows.Forms.ComboBox();
            this.label_reporttype = new System.Windows.Forms.Label();
            this.cb_properties = new System.Windows.Forms.ComboBox();
            this.label_properties = new System.Windows.Forms.Label();
            this.gb_output = new System.Windows.Forms.GroupBox();
            this.rb_outexcel = new System.Windows.Forms.RadioButton();
            this.rb_outacad = new System.Windows.Forms.RadioButton();
            this.gb_stationrange = new System.Windows.Forms.GroupBox();
            this.rb_stationauto = new System.Windows.Forms.RadioButton();
            this.rb_stationmanual = new System.Windows.Forms.RadioButton();
            this.tb_startstation = new System.Windows.Forms.TextBox();
            this.tb_endstation = new System.Windows.Forms.TextBox();
            this.label_endstation = new System.Windows.Forms.Label();
            this.label_startstation = new System.Windows.Forms.Label();
            this.gb_table = new System.Windows.Forms.GroupBox();
            this.button_delete = new System.Windows.Forms.Button();
            this.button_add = new System.Windows.Forms.Button();
            this.dgv_table = new System.Windows.Forms.DataGridView();
            this.gb_profile.SuspendLayout();
            this.gb_properties.SuspendLayout();
            this.gb_profilepoints.SuspendLayout();
            this.gb_output.SuspendLayout();
            this.gb_stationrange.SuspendLayout();
            this.gb_table.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgv_table)).BeginInit();
            this.SuspendLayout();
            // 
            // gb_profile
            // 
            this.gb_profile.Controls.Add(this.button_pickprofile);
            this.gb_profile.Controls.Add(this.tb_profile_end);
            this.gb_profile.Controls.Add(this.cb_profile);
            this.gb_profile.Controls.Add(this.tb_profile_start);
            this.gb_profile.Controls.Add(this.label_profile_start);
            this.gb_profile.Controls.Add(this.cb_alignment);
            this.gb_profile.Controls.Add(this.label_profile_end);
            this.gb_profile.Controls.Add(this.cb_site);
            this.gb_profile.Controls.Add(this.label_profile);
            this.gb_profile.Controls.Add(this.label_alignment);
            this.gb_profile.Controls.Add(this.label_site);
            this.gb_profile.Location = new System.Drawing.Point(3, 3);
            this.gb_profile.Name = "gb_profile";
            this.gb_profile.Size = new System.Drawing.Size(212, 190);
            this.gb_profile.TabIndex = 0;
            this.gb_profile.TabStop = false;
            this.gb_profile.Text = "Профиль";
            // 
            // button_pickprofile
            // 
            this.button_pickprofile.Image = global::QUATALIA.Properties.Resources.pickobject_20;
            this.button_pickprofile.Location = new System.Drawing.Point(183, 120);
            this.button_pickprofile.Name = "button_pickprofile";
            this.button_pickprofile.Size = new System.Drawing.Size(23, 23);
            this.button_pickprofile.TabIndex = 14;
            this.button_pickprofile.UseVisualStyleBackColor = true;
            this.button_pickprofile.Click += new System.EventHandler(this.button_pickprofile_Click);
            // 
            // tb_profile_end
            // 
            this.tb_profile_end.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tb_profile_end.Location = new System.Drawing.Point(109, 164);
            this.tb_profile_end.Margin = new System.Windows.Forms.Padding(3, 10, 3, 3);
            this.tb_profile_end.Name = "tb_profile_end";
            this.tb_profile_end.ReadOnly = true;
            this.tb_profile_end.Size = new System.Drawing.Size(97, 20);
            this.tb_profile_end.TabIndex = 13;
            this.tb_profile_end.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // cb_profile
            // 
            this.cb_profile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_profile.FormattingEnabled = true;
            this.cb_profile.Location = new System.Drawing.Point(6, 121);
            this.cb_profile.Name = "cb_profile";
            this.cb_profile.Size = new System.Drawing.Size(171, 21);
            this.cb_profile.TabIndex = 5;
            this.cb_profile.SelectedIndexChanged += new System.EventHandler(this.cb_profile_SelectedIndexChanged);
            // 
            // tb_profile_start
            // 
            this.tb_profile_start.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tb_profile_start.Location = new System.Drawing.Point(6, 164);
            this.tb_profile_start.Name = "tb_profile_start";
            this.tb_profile_start.ReadOnly = true;
            this.tb_profile_start.Size = new System.Drawing.Size(97, 20);
            this.tb_profile_start.TabIndex = 11;
            this.tb_profile_start.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label_profile_start
            // 
            this.label_profile_start.AutoSize = true;
            this.label_profile_start.Location = new System.Drawing.Point(6, 148);
            this.label_profile_start.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_profile_start.Name = "label_profile_start";
            this.label_profile_start.Size = new System.Drawing.Size(85, 13);
            this.label_profile_start.TabIndex = 10;
            this.label_profile_start.Text = "Начальный ПК:";
            // 
            // cb_alignment
            // 
            this.cb_alignment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_alignment.FormattingEnabled = true;
            this.cb_alignment.Location = new System.Drawing.Point(6, 78);
            this.cb_alignment.Name = "cb_alignment";
            this.cb_alignment.Size = new System.Drawing.Size(200, 21);
            this.cb_alignment.TabIndex = 4;
            this.cb_alignment.SelectedIndexChanged += new System.EventHandler(this.cb_alignment_SelectedIndexChanged);
            // 
            // label_profile_end
            // 
            this.label_profile_end.AutoSize = true;
            this.label_profile_end.Location = new System.Drawing.Point(109, 148);
            this.label_profile_end.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_profile_end.Name = "label_profile_end";
            this.label_profile_end.Size = new System.Drawing.Size(78, 13);
            this.label_profile_end.TabIndex = 12;
            this.label_profile_end.Text = "Конечный ПК:";
            // 
            // cb_site
            // 
            this.cb_site.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_site.FormattingEnabled = true;
            this.cb_site.Location = new System.Drawing.Point(6, 35);
            this.cb_site.Name = "cb_site";
            this.cb_site.Size = new System.Drawing.Size(200, 21);
            this.cb_site.TabIndex = 3;
            this.cb_site.SelectedIndexChanged += new System.EventHandler(this.cb_site_SelectedIndexChanged);
            // 
            // label_profile
            // 
            this.label_profile.AutoSize = true;
            this.label_profile.Location = new System.Drawing.Point(6, 105);
            this.label_profile.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_profile.Name = "label_profile";
            this.label_profile.Size = new System.Drawing.Size(56, 13);
            this.label_profile.TabIndex = 2;
            this.label_profile.Text = "Профиль:";
            // 
            // label_alignment
            // 
            this.label_alignment.AutoSize = true;
            this.label_alignment.Location = new System.Drawing.Point(6, 62);
            this.label_alignment.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_alignment.Name = "label_alignment";
            this.label_alignment.Size = new System.Drawing.Size(47, 13);
            this.label_alignment.TabIndex = 1;
            this.label_alignment.Text = "Трасса:";
            // 
            // label_site
            // 
            this.label_site.AutoSize = true;
            this.label_site.Location = new System.Drawing.Point(6, 19);
            this.label_site.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_site.Name = "label_site";
            this.label_site.Size = new System.Drawing.Size(52, 13);
            this.label_site.TabIndex = 0;
            this.label_site.Text = "Участок:";
            // 
            // gb_properties
            // 
            this.gb_properties.Controls.Add(this.gb_profilepoints);
            this.gb_properties.Controls.Add(this.cb_reporttype);
            this.gb_properties.Controls.Add(this.label_reporttype);
            this.gb_properties.Controls.Add(this.cb_properties);
            this.gb_properties.Controls.Add(this.label_properties);
            this.gb_properties.Location = new System.Drawing.Point(221, 3);
            this.gb_properties.Name = "gb_properties";
            this.gb_properties.Size = new System.Drawing.Size(212, 190);
            this.gb_properties.TabIndex = 9;
            this.gb_properties.TabStop = false;
            this.gb_properties.Text = "Свойство";
            // 
            // gb_profilepoints
            // 
            this.gb_profilepoints.Controls.Add(this.chb_alignmentgeometry);
            this.gb_profilepoints.Controls.Add(this.chb_profilegeometry);
            this.gb_profilepoints.Controls.Add(this.tb_interval);
            this.gb_profilepoints.Controls.Add(this.label_interval);
            this.gb_profilepoints.Enabled = false;
            this.gb_profilepoints.Location = new System.Drawing.Point(6, 105);
            this.gb_profilepoints.Name = "gb_profilepoints";
            this.gb_profilepoints.Size = new System.Drawing.Size(200, 79);
            this.gb_profilepoints.TabIndex = 12;
            this.gb_profilepoints.TabStop = false;
            this.gb_profilepoints.Text = "Точки профиля";
            // 
            // chb_alignmentgeometry
            // 
            this.chb_alignmentgeometry.AutoSize = true;
            this.chb_alignmentgeometry.Checked = true;
            this.chb_alignmentgeometry.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chb_alignmentgeometry.Location = new System.Drawing.Point(7, 58);
            this.chb_alignmentgeometry.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.chb_alignmentgeometry.Name = "chb_alignmentgeometry";
            this.chb_alignmentgeometry.Size = new System.Drawing.Size(120, 17);
            this.chb_alignmentgeometry.TabIndex = 9;
            this.chb_alignmentgeometry.Text = "геометрия трассы";
            this.chb_alignmentgeometry.UseVisualStyleBackColor = true;
            // 
            // chb_profilegeometry
            // 
            this.chb_profilegeometry.AutoSize = true;
            this.chb_profilegeometry.Checked = true;
            this.chb_profilegeometry.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chb_profilegeometry.Location = new System.Drawing.Point(7, 39);
            this.chb_profilegeometry.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.chb_profilegeometry.Name = "chb_profilegeometry";
            this.chb_profilegeometry.Size = new System.Drawing.Size(127, 17);
            this.chb_profilegeometry.TabIndex = 8;
            this.chb_profilegeometry.Text = "геометрия профиля";
            this.chb_profilegeometry.UseVisualStyleBackColor = true;
            // 
            // tb_interval
            // 
            this.tb_interval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tb_interval.Location = new System.Drawing.Point(94, 16);
            this.tb_interval.Name = "tb_interval";
            this.tb_interval.Size = new System.Drawing.Size(100, 20);
            this.tb_interval.TabIndex = 7;
            this.tb_interval.Text = "20";
            this.tb_interval.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label_interval
            // 
            this.label_interval.AutoSize = true;
            this.label_interval.Location = new System.Drawing.Point(13, 18);
            this.label_interval.Margin = new System.Windows.Forms.Padding(10, 3, 3, 0);
            this.label_interval.Name = "label_interval";
            this.label_interval.Size = new System.Drawing.Size(57, 13);
            this.label_interval.TabIndex = 6;
            this.label_interval.Text = "интервал:";
            // 
            // cb_reporttype
            // 
            this.cb_reporttype.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_reporttype.FormattingEnabled = true;
            this.cb_reporttype.Items.AddRange(new object[] {
            "по элементам",
            "по точкам перелома"});
            this.cb_reporttype.Location = new System.Drawing.Point(6, 35);
            this.cb_reporttype.Name = "cb_reporttype";
            this.cb_reporttype.Size = new System.Drawing.Size(200, 21);
            this.cb_reporttype.TabIndex = 1;
            this.cb_reporttype.SelectedIndexChanged += new System.EventHandler(this.cb_reporttype_SelectedIndexChanged);
            // 
            // label_reporttype
            // 
            this.label_reporttype.AutoSize = true;
            this.label_reporttype.Location = new System.Drawing.Point(6, 19);
            this.label_reporttype.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_reporttype.Name = "label_reporttype";
            this.label_reporttype.Size = new System.Drawing.Size(65, 13);
            this.label_reporttype.TabIndex = 0;
            this.label_reporttype.Text = "Тип отчета:";
            // 
            // cb_properties
            // 
            this.cb_properties.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_properties.FormattingEnabled = true;
            this.cb_properties.Location = new System.Drawing.Point(6, 78);
            this.cb_properties.Name = "cb_properties";
            this.cb_properties.Size = new System.Drawing.Size(200, 21);
            this.cb_properties.TabIndex = 4;
            this.cb_properties.SelectedIndexChanged += new System.EventHandler(this.cb_properties_SelectedIndexChanged);
            // 
            // label_properties
            // 
            this.label_properties.AutoSize = true;
            this.label_properties.Location = new System.Drawing.Point(6, 62);
            this.label_properties.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_properties.Name = "label_properties";
            this.label_properties.Size = new System.Drawing.Size(58, 13);
            this.label_properties.TabIndex = 2;
            this.label_properties.Text = "Свойство:";
            // 
            // gb_output
            // 
            this.gb_output.Controls.Add(this.rb_outexcel);
            this.gb_output.Controls.Add(this.rb_outacad);
            this.gb_output.Location = new System.Drawing.Point(439, 116);
            this.gb_output.Name = "gb_output";
            this.gb_output.Size = new System.Drawing.Size(212, 77);
            this.gb_output.TabIndex = 12;
            this.gb_output.TabStop = false;
            this.gb_output.Text = "Экспорт";
            // 
            // rb_outexcel
            // 
            this.rb_outexcel.AutoSize = true;
            this.rb_outexcel.Checked = true;
            this.rb_outexcel.Location = new System.Drawing.Point(6, 19);
            this.rb_outexcel.Name = "rb_outexcel";
            this.rb_outexcel.Size = new System.Drawing.Size(95, 17);
            this.rb_outexcel.TabIndex = 0;
            this.rb_outexcel.TabStop = true;
            this.rb_outexcel.Text = "таблица Excel";
            this.rb_outexcel.UseVisualStyleBackColor = true;
            // 
            // rb_outacad
            // 
            this.rb_outacad.AutoSize = true;
            this.rb_outacad.Location = new System.Drawing.Point(6, 48);
            this.rb_outacad.Name = "rb_outacad";
            this.rb_outacad.Size = new System.Drawing.Size(113, 17);
            this.rb_outacad.TabIndex = 1;
            this.rb_outacad.Text = "таблица AutoCAD";
            this.rb_outacad.UseVisualStyleBackColor = true;
            // 
            // gb_stationrange
            // 
            this.gb_stationrange.Controls.Add(this.rb_stationauto);
            this.gb_stationrange.Controls.Add(this.rb_stationmanual);
            this.gb_stationrange.Controls.Add(this.tb_startstation);
            this.gb_stationrange.Controls.Add(this.tb_endstation);
            this.gb_stationrange.Controls.Add(this.label_endstation);
            this.gb_stationrange.Controls.Add(this.label_startstation);
            this.gb_stationrange.Location = new System.Drawing.Point(439, 3);
            this.gb_stationrange.Name = "gb_stationrange";
            this.gb_stationrange.Size = new System.Drawing.Size(212, 107);
            this.gb_stationrange.TabIndex = 11;
            this.gb_stationrange.TabStop = false;
            this.gb_stationrange.Text = "Диапазон пикетов";
            // 
            // rb_stationauto
            // 
            this.rb_stationauto.AutoSize = true;
            this.rb_stationauto.Checked = true;
            this.rb_stationauto.Location = new System.Drawing.Point(6, 19);
            this.rb_stationauto.Name = "rb_stationauto";
            this.rb_stationauto.Size = new System.Drawing.Size(109, 17);
            this.rb_stationauto.TabIndex = 0;
            this.rb_stationauto.TabStop = true;
            this.rb_stationauto.Text = "Автоматический";
            this.rb_stationauto.UseVisualStyleBackColor = true;
            this.rb_stationauto.CheckedChanged += new System.EventHandler(this.rb_stationauto_CheckedChanged);
            // 
            // rb_stationmanual
            // 
            this.rb_stationmanual.AutoSize = true;
            this.rb_stationmanual.Location = new System.Drawing.Point(6, 42);
            this.rb_stationmanual.Name = "rb_stationmanual";
            this.rb_stationmanual.Size = new System.Drawing.Size(122, 17);
            this.rb_stationmanual.TabIndex = 1;
            this.rb_stationmanual.Text = "Пользовательский";
            this.rb_stationmanual.UseVisualStyleBackColor = true;
            this.rb_stationmanual.CheckedChanged += new System.EventHandler(this.rb_stationmanual_CheckedChanged);
            // 
            // tb_startstation
            // 
            this.tb_startstation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tb_startstation.Enabled = false;
            this.tb_startstation.Location = new System.Drawing.Point(6, 81);
            this.tb_startstation.Name = "tb_startstation";
            this.tb_startstation.Size = new System.Drawing.Size(97, 20);
            this.tb_startstation.TabIndex = 3;
            this.tb_startstation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.tb_startstation.Enter += new System.EventHandler(this.tb_startstation_Enter);
            this.tb_startstation.Leave += new System.EventHandler(this.tb_startstation_Leave);
            // 
            // tb_endstation
            // 
            this.tb_endstation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tb_endstation.Enabled = false;
            this.tb_endstation.Location = new System.Drawing.Point(109, 81);
            this.tb_endstation.Name = "tb_endstation";
            this.tb_endstation.Size = new System.Drawing.Size(97, 20);
            this.tb_endstation.TabIndex = 6;
            this.tb_endstation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.tb_endstation.Enter += new System.EventHandler(this.tb_endstation_Enter);
            this.tb_endstation.Leave += new System.EventHandler(this.tb_endstation_Leave);
            // 
            // label_endstation
            // 
            this.label_endstation.AutoSize = true;
            this.label_endstation.Enabled = false;
            this.label_endstation.Location = new System.Drawing.Point(110, 65);
            this.label_endstation.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_endstation.Name = "label_endstation";
            this.label_endstation.Size = new System.Drawing.Size(40, 13);
            this.label_endstation.TabIndex = 5;
            this.label_endstation.Text = "конец:";
            // 
            // label_startstation
            // 
            this.label_startstation.AutoSize = true;
            this.label_startstation.Enabled = false;
            this.label_startstation.Location = new System.Drawing.Point(6, 65);
            this.label_startstation.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_startstation.Name = "label_startstation";
            this.label_startstation.Size = new System.Drawing.Size(45, 13);
            this.label_startstation.TabIndex = 2;
            this.label_startstation.Text = "начало:";
            // 
            // gb_table
            // 
            this.gb_table.Controls.Add(this.button_delete);
            this.gb_table.Controls.Add(this.button_add);
            this.gb_table.Controls.Add(this.dgv_table);
            this.gb_table.Location = new System.Drawing.Point(3, 199);
            this.gb_table.Name = "gb_table";
            this.gb_table.Size = new System.Drawing.Size(648, 202);
            this.gb_table.TabIndex = 13;
            this.gb_table.TabStop = false;
            this.gb_table.Text = "Таблица";
            // 
            // button_delete
            // 
            this.button_delete.Location = new System.Drawing.Point(87, 19);
            this.button_delete.Name = "button_delete";
            this.button_delete.Size = new System.Drawing.Size(75, 23);
            this.button_delete.TabIndex = 1;
            this.button_delete.Text = "Удалить";
            this.button_delete.UseVisualStyleBackColor = true;
            this.button_delete.Click += new System.EventHandler(this.button_delete_Click);
            // 
            // button_add
            // 
            this.button_add.Location = new System.Drawing.Point(6, 19);
            this.button_add.Name = "button_add";
            this.button_add.Size = new System.Drawing.Size(75, 23);
            this.button_add.TabIndex = 0;
            this.button_add.Text = "Добавить";
            this.button_add.UseVisualStyleBackColor = true;
            this.button_add.Click += new System.EventHandler(this.button_add_Click);
            // 
            // dgv_table
            // 
            this.dgv_table.AllowUserToAddRows = false;
            this.dgv_table.AllowUserToDeleteRows = false;
            this.dgv_table.AllowUserToOrderColumns = true;
            this.dgv_table.AllowUserToResizeRows = false;
            this.dgv_table.ColumnHeadersHeight = 20;
            this.dgv_table.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgv_table.Location = new System.Drawing.Point(6, 48);
            this.dgv_table.MultiSelect = false;
            this.dgv_table.Name = "dgv_table";
            this.dgv_table.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgv_table.RowsDefaultCellStyle = dataGridViewCellStyle1;
            this.dgv_table.RowTemplate.Height = 18;
            this.dgv_table.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal;
            this.dgv_table.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgv_table.Size = new System.Drawing.Size(636, 148);
            this.dgv_table.TabIndex = 2;
            this.dgv_table.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgv_table_CellBeginEdit);
            this.dgv_table.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgv_table_CellEndEdit);
            this.dgv_table.RowsAdded += new System.Windows.Forms.DataGridViewRowsAddedEventHandler(this.dgv_table_RowsAdded);
            this.dgv_table.RowsRemoved += new System.Windows.Forms.DataGridViewRowsRemovedEventHandler(this.dgv_table_RowsRemoved);
            // 
            // ProfileControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gb_table);
            this.Controls.Add(this.gb_output);
            this.Controls.Add(this.gb_stationrange);
            this.Controls.Add(this.gb_properties);
            this.Controls.Add(this.gb_profile);
            this.Name = "ProfileControl";
            this.Size = new System.Drawing.Size(654, 404);
            this.Tag = "urccontrol";
            this.Load += new System.EventHandler(this.ProfileControl_Load);
            this.gb_profile.ResumeLayout(false);
            this.gb_profile.PerformLayout();
            this.gb_properties.ResumeLayout(false);
            this.gb_properties.PerformLayout();
            this.gb_profilepoints.ResumeLayout(false);
            this.gb_profilepoints.PerformLayout();
            this.gb_output.ResumeLayout(false);
            this.gb_output.PerformLayout();
            this.gb_stationrange.ResumeLayout(false);
            this.gb_stationrange.PerformLayout();
            this.gb_table.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgv_table)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion

        private System.Windows.Forms.GroupBox gb_profile;
        private System.Windows.Forms.ComboBox cb_site;
        private System.Windows.Forms.Label label_profile;
        private System.Windows.Forms.Label label_alignment;
        private System.Windows.Forms.Label label_site;
        private System.Windows.Forms.ComboBox cb_profile;
        private System.Windows.Forms.ComboBox cb_alignment;
        private System.Windows.Forms.TextBox tb_profile_end;
        private System.Windows.Forms.TextBox tb_profile_start;
        private System.Windows.Forms.Label label_profile_start;
        private System.Windows.Forms.Label label_profile_end;
        private System.Windows.Forms.GroupBox gb_properties;
        private System.Windows.Forms.GroupBox gb_profilepoints;
        private System.Windows.Forms.CheckBox chb_profilegeometry;
        private System.Windows.Forms.TextBox tb_interval;
        private System.Windows.Forms.Label label_interval;
        internal System.Windows.Forms.ComboBox cb_reporttype;
        private System.Windows.Forms.Label label_reporttype;
        private System.Windows.Forms.ComboBox cb_properties;
        private System.Windows.Forms.Label label_properties;
        private System.Windows.Forms.GroupBox gb_output;
        private System.Windows.Forms.RadioButton rb_outexcel;
        private System.Windows.Forms.RadioButton rb_outacad;
        private System.Windows.Forms.GroupBox gb_stationrange;
        private System.Windows.Forms.RadioButton rb_stationauto;
        private System.Windows.Forms.RadioButton rb_stationmanual;
        private System.Windows.Forms.TextBox tb_startstation;
        private System.Windows.Forms.TextBox tb_endstation;
        private System.Windows.Forms.Label label_endstation;
        private System.Windows.Forms.Label label_startstation;
        private System.Windows.Forms.GroupBox gb_table;
        private System.Windows.Forms.Button button_delete;
        private System.Windows.Forms.Button button_add;
        private System.Windows.Forms.DataGridView dgv_table;
        private System.Windows.Forms.CheckBox chb_alignmentgeometry;
        private System.Windows.Forms.Button button_pickprofile;
    }
}
