namespace QUATALIA.CorridorData
{
    partial class CorridorControl
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.gb_output = new System.Windows.Forms.GroupBox();
            this.rb_outexcel = new System.Windows.Forms.RadioButton();
            this.rb_outacad = new System.Windows.Forms.RadioButton();
            this.gb_stationrange = new System.Windows.Forms.GroupBox();
            this.cb_endstation = new System.Windows.Forms.ComboBox();
            this.cb_startstation = new System.Windows.Forms.ComboBox();
            this.rb_stationauto = new System.Windows.Forms.RadioButton();
            this.rb_stationmanual = new System.Windows.Forms.RadioButton();
            this.label_endstation = new System.Windows.Forms.Label();
            this.label_startstation = new System.Windows.Forms.Label();
            this.gb_table = new System.Windows.Forms.GroupBox();
            this.button_delete = new System.Windows.Forms.Button();
            this.button_add = new System.Windows.Forms.Button();
            this.dgv_table = new System.Windows.Forms.DataGridView();
            this.gb_property = new System.Windows.Forms.GroupBox();
            this.cb_assembly = new System.Windows.Forms.ComboBox();
            this.cb_code = new System.Windows.Forms.ComboBox();
            this.label_assembly = new System.Windows.Forms.Label();
            this.cb_subassembly = new System.Windows.Forms.ComboBox();
            this.cb_property = new System.Windows.Forms.ComboBox();
            this.label_subassembly = new System.Windows.Forms.Label();
            this.label_code = new System.Windows.Forms.Label();
            this.label_property = new System.Windows.Forms.Label();
            this.gb_corridor = new System.Windows.Forms.GroupBox();
            this.chlb_regions = new System.Windows.Forms.CheckedListBox();
            this.cb_baselines = new System.Windows.Forms.ComboBox();
            this.cb_corridors = new System.Windows.Forms.ComboBox();
            this.label_corridor = new System.Windows.Forms.Label();
            this.label_baselines = new System.Windows.Forms.Label();
            this.label_regions = new System.Windows.Forms.Label();
            this.button_pickcorridor = new System.Windows.Forms.Button();
            this.gb_output.SuspendLayout();
            this.gb_stationrange.SuspendLayout();
            this.gb_table.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgv_table)).BeginInit();
            this.gb_property.SuspendLayout();
            this.gb_corridor.SuspendLayout();
            this.SuspendLayout();
            // 
            // gb_output
            // 
            this.gb_output.Controls.Add(this.rb_outexcel);
            this.gb_output.Controls.Add(this.rb_outacad);
            this.gb_output.Location = new System.Drawing.Point(439, 116);
            this.gb_output.Name = "gb_output";
            this.gb_output.Size = new System.Drawing.Size(212, 78);
            this.gb_output.TabIndex = 61;
            this.gb_output.TabStop = false;
            this.gb_output.Text = "Экспорт";
            // 
            // rb_outexcel
            // 
            this.rb_outexcel.AutoSize = true;
            this.rb_outexcel.Checked = true;
            this.rb_outexcel.Location = new System.Drawing.Point(8, 21);
            this.rb_outexcel.Name = "rb_outexcel";
            this.rb_outexcel.Size = new System.Drawing.Size(95, 17);
            this.rb_outexcel.TabIndex = 23;
            this.rb_outexcel.TabStop = true;
            this.rb_outexcel.Text = "таблица Excel";
            this.rb_outexcel.UseVisualStyleBackColor = true;
            // 
            // rb_outacad
            // 
            this.rb_outacad.AutoSize = true;
            this.rb_outacad.Location = new System.Drawing.Point(8, 48);
            this.rb_outacad.Name = "rb_outacad";
            this.rb_outacad.Size = new System.Drawing.Size(113, 17);
            this.rb_outacad.TabIndex = 24;
            this.rb_outacad.Text = "таблица AutoCAD";
            this.rb_outacad.UseVisualStyleBackColor = true;
            // 
            // gb_stationrange
            // 
            this.gb_stationrange.Controls.Add(this.cb_endstation);
            this.gb_stationrange.Controls.Add(this.cb_startstation);
            this.gb_stationrange.Controls.Add(this.rb_stationauto);
            this.gb_stationrange.Controls.Add(this.rb_stationmanual);
            this.gb_stationrange.Controls.Add(this.label_endstation);
            this.gb_stationrange.Controls.Add(this.label_startstation);
            this.gb_stationrange.Location = new System.Drawing.Point(439, 3);
            this.gb_stationrange.Name = "gb_stationrange";
            this.gb_stationrange.Size = new System.Drawing.Size(212, 107);
            this.gb_stationrange.TabIndex = 60;
            this.gb_stationrange.TabStop = false;
            this.gb_stationrange.Text = "Диапазон пикетов";
            // 
            // cb_endstation
            // 
            this.cb_endstation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_endstation.Enabled = false;
            this.cb_endstation.FormattingEnabled = true;
            this.cb_endstation.Location = new System.Drawing.Point(109, 80);
            this.cb_endstation.Name = "cb_endstation";
            this.cb_endstation.Size = new System.Drawing.Size(97, 21);
            this.cb_endstation.TabIndex = 24;
            this.cb_endstation.DropDown += new System.EventHandler(this.cb_endstation_DropDown);
            // 
            // cb_startstation
            // 
            this.cb_startstation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_startstation.Enabled = false;
            this.cb_startstation.FormattingEnabled = true;
            this.cb_startstation.Location = new System.Drawing.Point(6, 80);
            this.cb_startstation.Name = "cb_startstation";
            this.cb_startstation.Size = new System.Drawing.Size(97, 21);
            this.cb_startstation.TabIndex = 23;
            this.cb_startstation.DropDown += new System.EventHandler(this.cb_startstation_DropDown);
            // 
            // rb_stationauto
            // 
            this.rb_stationauto.AutoSize = true;
            this.rb_stationauto.Checked = true;
            this.rb_stationauto.Location = new System.Drawing.Point(6, 19);
            this.rb_stationauto.Name = "rb_stationauto";
            this.rb_stationauto.Size = new System.Drawing.Size(109, 17);
            this.rb_stationauto.TabIndex = 21;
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
            this.rb_stationmanual.TabIndex = 22;
            this.rb_stationmanual.Text = "Пользовательский";
            this.rb_stationmanual.UseVisualStyleBackColor = true;
            this.rb_stationmanual.CheckedChanged += new System.EventHandler(this.rb_stationmanual_CheckedChanged);
            // 
            // label_endstation
            // 
            this.label_endstation.AutoSize = true;
            this.label_endstation.Enabled = false;
            this.label_endstation.Location = new System.Drawing.Point(106, 64);
            this.label_endstation.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_endstation.Name = "label_endstation";
            this.label_endstation.Size = new System.Drawing.Size(40, 13);
            this.label_endstation.TabIndex = 15;
            this.label_endstation.Text = "конец:";
            // 
            // label_startstation
            // 
            this.label_startstation.AutoSize = true;
            this.label_startstation.Enabled = false;
            this.label_startstation.Location = new System.Drawing.Point(6, 64);
            this.label_startstation.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_startstation.Name = "label_startstation";
            this.label_startstation.Size = new System.Drawing.Size(45, 13);
            this.label_startstation.TabIndex = 14;
            this.label_startstation.Text = "начало:";
            // 
            // gb_table
            // 
            this.gb_table.Controls.Add(this.button_delete);
            this.gb_table.Controls.Add(this.button_add);
            this.gb_table.Controls.Add(this.dgv_table);
            this.gb_table.Location = new System.Drawing.Point(3, 200);
            this.gb_table.Name = "gb_table";
            this.gb_table.Size = new System.Drawing.Size(648, 235);
            this.gb_table.TabIndex = 59;
            this.gb_table.TabStop = false;
            this.gb_table.Text = "Таблица";
            // 
            // button_delete
            // 
            this.button_delete.Location = new System.Drawing.Point(87, 19);
            this.button_delete.Name = "button_delete";
            this.button_delete.Size = new System.Drawing.Size(75, 23);
            this.button_delete.TabIndex = 2;
            this.button_delete.Text = "Удалить";
            this.button_delete.UseVisualStyleBackColor = true;
            this.button_delete.Click += new System.EventHandler(this.button_delete_Click);
            // 
            // button_add
            // 
            this.button_add.Location = new System.Drawing.Point(6, 19);
            this.button_add.Name = "button_add";
            this.button_add.Size = new System.Drawing.Size(75, 23);
            this.button_add.TabIndex = 1;
            this.button_add.Text = "Добавить";
            this.button_add.UseVisualStyleBackColor = true;
            this.button_add.Click += new System.EventHandler(this.button_add_Click);
            // 
            // dgv_table
            // 
            this.dgv_table.AllowUserToAddRows = false;
            this.dgv_table.AllowUserToDeleteRows = false;
            this.dgv_table.AllowUserToOrderColumns = true;
            this.dgv_table.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.dgv_table.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgv_table.Location = new System.Drawing.Point(6, 48);
            this.dgv_table.Name = "dgv_table";
            this.dgv_table.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
            this.dgv_table.Size = new System.Drawing.Size(636, 181);
            this.dgv_table.TabIndex = 0;
            this.dgv_table.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgv_table_CellBeginEdit);
            this.dgv_table.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgv_table_CellEndEdit);
            this.dgv_table.RowsAdded += new System.Windows.Forms.DataGridViewRowsAddedEventHandler(this.dgv_table_RowsAdded);
            this.dgv_table.RowsRemoved += new System.Windows.Forms.DataGridViewRowsRemovedEventHandler(this.dgv_table_RowsRemoved);
            // 
            // gb_property
            // 
            this.gb_property.Controls.Add(this.cb_assembly);
            this.gb_property.Controls.Add(this.cb_code);
            this.gb_property.Controls.Add(this.label_assembly);
            this.gb_property.Controls.Add(this.cb_subassembly);
            this.gb_property.Controls.Add(this.cb_property);
            this.gb_property.Controls.Add(this.label_subassembly);
            this.gb_property.Controls.Add(this.label_code);
            this.gb_property.Controls.Add(this.label_property);
            this.gb_property.Location = new System.Drawing.Point(221, 3);
            this.gb_property.Name = "gb_property";
            this.gb_property.Size = new System.Drawing.Size(212, 191);
            this.gb_property.TabIndex = 58;
            this.gb_property.TabStop = false;
            this.gb_property.Text = "Свойство";
            // 
            // cb_assembly
            // 
            this.cb_assembly.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_assembly.FormattingEnabled = true;
            this.cb_assembly.Location = new System.Drawing.Point(6, 35);
            this.cb_assembly.Name = "cb_assembly";
            this.cb_assembly.Size = new System.Drawing.Size(200, 21);
            this.cb_assembly.TabIndex = 52;
            this.cb_assembly.DropDown += new System.EventHandler(this.cb_assembly_DropDown);
            this.cb_assembly.SelectedIndexChanged += new System.EventHandler(this.cb_assembly_SelectedIndexChanged);
            // 
            // cb_code
            // 
            this.cb_code.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_code.FormattingEnabled = true;
            this.cb_code.Location = new System.Drawing.Point(6, 164);
            this.cb_code.Name = "cb_code";
            this.cb_code.Size = new System.Drawing.Size(200, 21);
            this.cb_code.TabIndex = 50;
            this.cb_code.DropDown += new System.EventHandler(this.cb_code_DropDown);
            this.cb_code.SelectedIndexChanged += new System.EventHandler(this.cb_code_SelectedIndexChanged);
            // 
            // label_assembly
            // 
            this.label_assembly.AutoSize = true;
            this.label_assembly.Location = new System.Drawing.Point(6, 19);
            this.label_assembly.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_assembly.Name = "label_assembly";
            this.label_assembly.Size = new System.Drawing.Size(75, 13);
            this.label_assembly.TabIndex = 51;
            this.label_assembly.Text = "Конструкция:";
            // 
            // cb_subassembly
            // 
            this.cb_subassembly.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_subassembly.FormattingEnabled = true;
            this.cb_subassembly.Location = new System.Drawing.Point(6, 78);
            this.cb_subassembly.Name = "cb_subassembly";
            this.cb_subassembly.Size = new System.Drawing.Size(200, 21);
            this.cb_subassembly.TabIndex = 46;
            this.cb_subassembly.DropDown += new System.EventHandler(this.cb_subassembly_DropDown);
            this.cb_subassembly.SelectedIndexChanged += new System.EventHandler(this.cb_subassembly_SelectedIndexChanged);
            // 
            // cb_property
            // 
            this.cb_property.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_property.FormattingEnabled = true;
            this.cb_property.Location = new System.Drawing.Point(6, 121);
            this.cb_property.Name = "cb_property";
            this.cb_property.Size = new System.Drawing.Size(200, 21);
            this.cb_property.TabIndex = 48;
            this.cb_property.DropDown += new System.EventHandler(this.cb_property_DropDown);
            this.cb_property.SelectedIndexChanged += new System.EventHandler(this.cb_property_SelectedIndexChanged);
            // 
            // label_subassembly
            // 
            this.label_subassembly.AutoSize = true;
            this.label_subassembly.Location = new System.Drawing.Point(6, 62);
            this.label_subassembly.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_subassembly.Name = "label_subassembly";
            this.label_subassembly.Size = new System.Drawing.Size(121, 13);
            this.label_subassembly.TabIndex = 45;
            this.label_subassembly.Text = "Элемент конструкции:";
            // 
            // label_code
            // 
            this.label_code.AutoSize = true;
            this.label_code.Location = new System.Drawing.Point(6, 148);
            this.label_code.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_code.Name = "label_code";
            this.label_code.Size = new System.Drawing.Size(65, 13);
            this.label_code.TabIndex = 49;
            this.label_code.Text = "Кодировка:";
            // 
            // label_property
            // 
            this.label_property.AutoSize = true;
            this.label_property.Location = new System.Drawing.Point(6, 105);
            this.label_property.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_property.Name = "label_property";
            this.label_property.Size = new System.Drawing.Size(58, 13);
            this.label_property.TabIndex = 47;
            this.label_property.Text = "Свойство:";
            // 
            // gb_corridor
            // 
            this.gb_corridor.Controls.Add(this.button_pickcorridor);
            this.gb_corridor.Controls.Add(this.chlb_regions);
            this.gb_corridor.Controls.Add(this.cb_baselines);
            this.gb_corridor.Controls.Add(this.cb_corridors);
            this.gb_corridor.Controls.Add(this.label_corridor);
            this.gb_corridor.Controls.Add(this.label_baselines);
            this.gb_corridor.Controls.Add(this.label_regions);
            this.gb_corridor.Location = new System.Drawing.Point(3, 3);
            this.gb_corridor.Name = "gb_corridor";
            this.gb_corridor.Size = new System.Drawing.Size(212, 191);
            this.gb_corridor.TabIndex = 57;
            this.gb_corridor.TabStop = false;
            this.gb_corridor.Text = "Коридор";
            // 
            // chlb_regions
            // 
            this.chlb_regions.CheckOnClick = true;
            this.chlb_regions.FormattingEnabled = true;
            this.chlb_regions.HorizontalScrollbar = true;
            this.chlb_regions.Location = new System.Drawing.Point(6, 119);
            this.chlb_regions.Name = "chlb_regions";
            this.chlb_regions.Size = new System.Drawing.Size(200, 64);
            this.chlb_regions.TabIndex = 44;
            this.chlb_regions.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.chlb_regions_ItemCheck);
            // 
            // cb_baselines
            // 
            this.cb_baselines.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_baselines.FormattingEnabled = true;
            this.cb_baselines.Location = new System.Drawing.Point(6, 78);
            this.cb_baselines.Name = "cb_baselines";
            this.cb_baselines.Size = new System.Drawing.Size(200, 21);
            this.cb_baselines.TabIndex = 42;
            this.cb_baselines.DropDown += new System.EventHandler(this.cb_baselines_DropDown);
            this.cb_baselines.SelectedIndexChanged += new System.EventHandler(this.cb_baselines_SelectedIndexChanged);
            // 
            // cb_corridors
            // 
            this.cb_corridors.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_corridors.FormattingEnabled = true;
            this.cb_corridors.Location = new System.Drawing.Point(6, 35);
            this.cb_corridors.Name = "cb_corridors";
            this.cb_corridors.Size = new System.Drawing.Size(171, 21);
            this.cb_corridors.TabIndex = 40;
            this.cb_corridors.DropDown += new System.EventHandler(this.cb_corridors_DropDown);
            this.cb_corridors.SelectedIndexChanged += new System.EventHandler(this.cb_corridors_SelectedIndexChanged);
            // 
            // label_corridor
            // 
            this.label_corridor.AutoSize = true;
            this.label_corridor.Location = new System.Drawing.Point(6, 19);
            this.label_corridor.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_corridor.Name = "label_corridor";
            this.label_corridor.Size = new System.Drawing.Size(53, 13);
            this.label_corridor.TabIndex = 39;
            this.label_corridor.Text = "Коридор:";
            // 
            // label_baselines
            // 
            this.label_baselines.AutoSize = true;
            this.label_baselines.Location = new System.Drawing.Point(6, 62);
            this.label_baselines.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_baselines.Name = "label_baselines";
            this.label_baselines.Size = new System.Drawing.Size(86, 13);
            this.label_baselines.TabIndex = 41;
            this.label_baselines.Text = "Бпзовая линия:";
            // 
            // label_regions
            // 
            this.label_regions.AutoSize = true;
            this.label_regions.Location = new System.Drawing.Point(6, 103);
            this.label_regions.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.label_regions.Name = "label_regions";
            this.label_regions.Size = new System.Drawing.Size(53, 13);
            this.label_regions.TabIndex = 43;
            this.label_regions.Text = "Области:";
            // 
            // button_pickcorridor
            // 
            this.button_pickcorridor.Image = global::QUATALIA.Properties.Resources.pickobject_20;
            this.button_pickcorridor.Location = new System.Drawing.Point(183, 34);
            this.button_pickcorridor.Name = "button_pickcorridor";
            this.button_pickcorridor.Size = new System.Drawing.Size(23, 23);
            this.button_pickcorridor.TabIndex = 45;
            this.button_pickcorridor.UseVisualStyleBackColor = true;
            this.button_pickcorridor.Click += new System.EventHandler(this.button_pickcorridor_Click);
            // 
            // CorridorControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gb_output);
            this.Controls.Add(this.gb_stationrange);
            this.Controls.Add(this.gb_table);
            this.Controls.Add(this.gb_property);
            this.Controls.Add(this.gb_corridor);
            this.Name = "CorridorControl";
            this.Size = new System.Drawing.Size(654, 438);
            this.Tag = "urccontrol";
            this.Load += new System.EventHandler(this.CorridorControl_Load);
            this.gb_output.ResumeLayout(false);
            this.gb_output.PerformLayout();
            this.gb_stationrange.ResumeLayout(false);
            this.gb_stationrange.PerformLayout();
            this.gb_table.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgv_table)).EndInit();
            this.gb_property.ResumeLayout(false);
            this.gb_property.PerformLayout();
            this.gb_corridor.ResumeLayout(false);
            this.gb_corridor.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox gb_output;
        private System.Windows.Forms.RadioButton rb_outexcel;
        private System.Windows.Forms.RadioButton rb_outacad;
        private System.Windows.Forms.GroupBox gb_stationrange;
        private System.Windows.Forms.ComboBox cb_endstation;
        private System.Windows.Forms.ComboBox cb_startstation;
        private System.Windows.Forms.RadioButton rb_stationauto;
        private System.Windows.Forms.RadioButton rb_stationmanual;
        private System.Windows.Forms.Label label_endstation;
        private System.Windows.Forms.Label label_startstation;
        private System.Windows.Forms.GroupBox gb_table;
        private System.Windows.Forms.Button button_delete;
        private System.Windows.Forms.Button button_add;
        internal System.Windows.Forms.DataGridView dgv_table;
        private System.Windows.Forms.GroupBox gb_property;
        private System.Windows.Forms.ComboBox cb_assembly;
        private System.Windows.Forms.ComboBox cb_code;
        private System.Windows.Forms.Label label_assembly;
        private System.Windows.Forms.ComboBox cb_subassembly;
        private System.Windows.Forms.ComboBox cb_property;
        private System.Windows.Forms.Label label_subassembly;
        private System.Windows.Forms.Label label_code;
        private System.Windows.Forms.Label label_property;
        private System.Windows.Forms.GroupBox gb_corridor;
        private System.Windows.Forms.CheckedListBox chlb_regions;
        private System.Windows.Forms.ComboBox cb_baselines;
        private System.Windows.Forms.ComboBox cb_corridors;
        private System.Windows.Forms.Label label_corridor;
        private System.Windows.Forms.Label label_baselines;
        private System.Windows.Forms.Label label_regions;
        private System.Windows.Forms.Button button_pickcorridor;
    }
}
