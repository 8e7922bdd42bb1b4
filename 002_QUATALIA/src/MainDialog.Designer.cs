using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;

namespace QUATALIA
{
    partial class MainDialog
    {
        private IContainer components = null;
        private TableLayoutPanel tlp_dialog;
        private Panel panel_ctrlbuttons;
        private Button btn_ok;
        private Button btn_cancel;
        private TableLayoutPanel tlp_menu;
        private PictureBox pb_corridor;
        private PictureBox pb_profile;
        private PictureBox pb_alignment;
        private LinkLabel linklabel_corridor;
        private LinkLabel linklabel_profile;
        private LinkLabel linklabel_alignment;
        private TableLayoutPanel tlp_reportname;
        private Label label_reportname;
        private TextBox tb_reportname;
        private StatusStrip ss_main;
        private ToolStripStatusLabel ss_label;
        private ToolStripProgressBar ss_pb;
        private Panel panel1;
        private Button button_save;
        private Button button_open;
        private LinkLabel linkLabel_formulas;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.tlp_dialog = new System.Windows.Forms.TableLayoutPanel();
            this.panel_ctrlbuttons = new System.Windows.Forms.Panel();
            this.btn_ok = new System.Windows.Forms.Button();
            this.btn_cancel = new System.Windows.Forms.Button();
            this.tlp_menu = new System.Windows.Forms.TableLayoutPanel();
            this.pb_corridor = new System.Windows.Forms.PictureBox();
            this.pb_profile = new System.Windows.Forms.PictureBox();
            this.pb_alignment = new System.Windows.Forms.PictureBox();
            this.linklabel_corridor = new System.Windows.Forms.LinkLabel();
            this.linklabel_profile = new System.Windows.Forms.LinkLabel();
            this.linklabel_alignment = new System.Windows.Forms.LinkLabel();
            this.linkLabel_formulas = new System.Windows.Forms.LinkLabel();
            this.tlp_reportname = new System.Windows.Forms.TableLayoutPanel();
            this.label_reportname = new System.Windows.Forms.Label();
            this.tb_reportname = new System.Windows.Forms.TextBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.button_open = new System.Windows.Forms.Button();
            this.button_save = new System.Windows.Forms.Button();
            this.ss_main = new System.Windows.Forms.StatusStrip();
            this.ss_label = new System.Windows.Forms.ToolStripStatusLabel();
            this.ss_pb = new System.Windows.Forms.ToolStripProgressBar();
            this.tlp_dialog.SuspendLayout();
            this.panel_ctrlbuttons.SuspendLayout();
            this.tlp_menu.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pb_corridor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pb_profile)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pb_alignment)).BeginInit();
            this.tlp_reportname.SuspendLayout();
            this.panel1.SuspendLayout();
            this.ss_main.SuspendLayout();
            this.SuspendLayout();
            // 
            // tlp_dialog
            // 
            this.tlp_dialog.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tlp_dialog.ColumnCount = 2;
            this.tlp_dialog.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlp_dialog.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 660F));
            this.tlp_dialog.Controls.Add(this.panel_ctrlbuttons, 0, 2);
            this.tlp_dialog.Controls.Add(this.tlp_menu, 0, 0);
            this.tlp_dialog.Controls.Add(this.tlp_reportname, 1, 0);
            this.tlp_dialog.Location = new System.Drawing.Point(0, 0);
            this.tlp_dialog.Margin = new System.Windows.Forms.Padding(1);
            this.tlp_dialog.Name = "tlp_dialog";
            this.tlp_dialog.RowCount = 3;
            this.tlp_dialog.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlp_dialog.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 442F));
            this.tlp_dialog.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tlp_dialog.Size = new System.Drawing.Size(844, 526);
            this.tlp_dialog.TabIndex = 0;
            // 
            // panel_ctrlbuttons
            // 
            this.tlp_dialog.SetColumnSpan(this.panel_ctrlbuttons, 2);
            this.panel_ctrlbuttons.Controls.Add(this.btn_ok);
            this.panel_ctrlbuttons.Controls.Add(this.btn_cancel);
            this.panel_ctrlbuttons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel_ctrlbuttons.Location = new System.Drawing.Point(3, 494);
            this.panel_ctrlbuttons.Name = "panel_ctrlbuttons";
            this.panel_ctrlbuttons.Size = new System.Drawing.Size(838, 29);
            this.panel_ctrlbuttons.TabIndex = 0;
            // 
            // btn_ok
            // 
            this.btn_ok.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_ok.Location = new System.Drawing.Point(673, 3);
            this.btn_ok.Name = "btn_ok";
            this.btn_ok.Size = new System.Drawing.Size(75, 23);
            this.btn_ok.TabIndex = 0;
            this.btn_ok.Text = "OK";
            this.btn_ok.UseVisualStyleBackColor = true;
            this.btn_ok.Click += new System.EventHandler(this.btn_ok_Click);
            // 
            // btn_cancel
            // 
            this.btn_cancel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btn_cancel.Location = new System.Drawing.Point(754, 3);
            this.btn_cancel.Name = "btn_cancel";
            this.btn_cancel.Size = new System.Drawing.Size(75, 23);
            this.btn_cancel.TabIndex = 1;
            this.btn_cancel.Text = "Отмена";
            this.btn_cancel.UseVisualStyleBackColor = true;
            this.btn_cancel.Click += new System.EventHandler(this.btn_cancel_Click);
            // 
            // tlp_menu
            // 
            this.tlp_menu.ColumnCount = 2;
            this.tlp_menu.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 14F));
            this.tlp_menu.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlp_menu.Controls.Add(this.pb_corridor, 0, 2);
            this.tlp_menu.Controls.Add(this.pb_profile, 0, 1);
            this.tlp_menu.Controls.Add(this.pb_alignment, 0, 0);
            this.tlp_menu.Controls.Add(this.linklabel_corridor, 1, 2);
            this.tlp_menu.Controls.Add(this.linklabel_profile, 1, 1);
            this.tlp_menu.Controls.Add(this.linklabel_alignment, 1, 0);
            this.tlp_menu.Controls.Add(this.linkLabel_formulas, 1, 4);
            this.tlp_menu.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlp_menu.Location = new System.Drawing.Point(3, 3);
            this.tlp_menu.Name = "tlp_menu";
            this.tlp_menu.RowCount = 5;
            this.tlp_dialog.SetRowSpan(this.tlp_menu, 2);
            this.tlp_menu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36F));
            this.tlp_menu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36F));
            this.tlp_menu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36F));
            this.tlp_menu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 340F));
            this.tlp_menu.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlp_menu.Size = new System.Drawing.Size(178, 485);
            this.tlp_menu.TabIndex = 3;
            // 
            // pb_corridor
            // 
            this.pb_corridor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pb_corridor.Location = new System.Drawing.Point(3, 75);
            this.pb_corridor.Name = "pb_corridor";
            this.pb_corridor.Size = new System.Drawing.Size(8, 30);
            this.pb_corridor.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pb_corridor.TabIndex = 4;
            this.pb_corridor.TabStop = false;
            // 
            // pb_profile
            // 
            this.pb_profile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pb_profile.Location = new System.Drawing.Point(3, 39);
            this.pb_profile.Name = "pb_profile";
            this.pb_profile.Size = new System.Drawing.Size(8, 30);
            this.pb_profile.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pb_profile.TabIndex = 3;
            this.pb_profile.TabStop = false;
            // 
            // pb_alignment
            // 
            this.pb_alignment.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pb_alignment.Image = global::QUATALIA.Properties.Resources.arr;
            this.pb_alignment.Location = new System.Drawing.Point(3, 3);
            this.pb_alignment.Name = "pb_alignment";
            this.pb_alignment.Size = new System.Drawing.Size(8, 30);
            this.pb_alignment.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pb_alignment.TabIndex = 0;
            this.pb_alignment.TabStop = false;
            // 
            // linklabel_corridor
            // 
            this.linklabel_corridor.AutoSize = true;
            this.linklabel_corridor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.linklabel_corridor.Location = new System.Drawing.Point(17, 72);
            this.linklabel_corridor.Name = "linklabel_corridor";
            this.linklabel_corridor.Size = new System.Drawing.Size(158, 36);
            this.linklabel_corridor.TabIndex = 2;
            this.linklabel_corridor.TabStop = true;
            this.linklabel_corridor.Text = "Коридор";
            this.linklabel_corridor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linklabel_corridor.VisitedLinkColor = System.Drawing.Color.Blue;
            this.linklabel_corridor.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linklabel_corridor_LinkClicked);
            // 
            // linklabel_profile
            // 
            this.linklabel_profile.AutoSize = true;
            this.linklabel_profile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.linklabel_profile.Location = new System.Drawing.Point(17, 36);
            this.linklabel_profile.Name = "linklabel_profile";
            this.linklabel_profile.Size = new System.Drawing.Size(158, 36);
            this.linklabel_profile.TabIndex = 1;
            this.linklabel_profile.TabStop = true;
            this.linklabel_profile.Text = "Профиль";
            this.linklabel_profile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linklabel_profile.VisitedLinkColor = System.Drawing.Color.Blue;
            this.linklabel_profile.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linklabel_profile_LinkClicked);
            // 
            // linklabel_alignment
            // 
            this.linklabel_alignment.AutoSize = true;
            this.linklabel_alignment.Dock = System.Windows.Forms.DockStyle.Fill;
            this.linklabel_alignment.Location = new System.Drawing.Point(17, 0);
            this.linklabel_alignment.Name = "linklabel_alignment";
            this.linklabel_alignment.Size = new System.Drawing.Size(158, 36);
            this.linklabel_alignment.TabIndex = 0;
            this.linklabel_alignment.TabStop = true;
            this.linklabel_alignment.Text = "Трасса";
            this.linklabel_alignment.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linklabel_alignment.VisitedLinkColor = System.Drawing.Color.Blue;
            this.linklabel_alignment.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linklabel_alignment_LinkClicked);
            // 
            // linkLabel_formulas
            // 
            this.linkLabel_formulas.AutoSize = true;
            this.linkLabel_formulas.Dock = System.Windows.Forms.DockStyle.Fill;
            this.linkLabel_formulas.Location = new System.Drawing.Point(17, 448);
            this.linkLabel_formulas.Name = "linkLabel_formulas";
            this.linkLabel_formulas.Size = new System.Drawing.Size(158, 37);
            this.linkLabel_formulas.TabIndex = 5;
            this.linkLabel_formulas.TabStop = true;
            this.linkLabel_formulas.Text = "Пользовательские\r\nвыражения";
            this.linkLabel_formulas.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linkLabel_formulas.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabel_formulas_LinkClicked);
            // 
            // tlp_reportname
            // 
            this.tlp_reportname.ColumnCount = 2;
            this.tlp_reportname.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlp_reportname.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 366F));
            this.tlp_reportname.Controls.Add(this.label_reportname, 0, 0);
            this.tlp_reportname.Controls.Add(this.tb_reportname, 0, 1);
            this.tlp_reportname.Controls.Add(this.panel1, 1, 1);
            this.tlp_reportname.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlp_reportname.Location = new System.Drawing.Point(187, 3);
            this.tlp_reportname.Name = "tlp_reportname";
            this.tlp_reportname.RowCount = 2;
            this.tlp_reportname.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tlp_reportname.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tlp_reportname.Size = new System.Drawing.Size(654, 43);
            this.tlp_reportname.TabIndex = 4;
            // 
            // label_reportname
            // 
            this.label_reportname.AutoSize = true;
            this.label_reportname.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label_reportname.Location = new System.Drawing.Point(3, 0);
            this.label_reportname.Name = "label_reportname";
            this.label_reportname.Size = new System.Drawing.Size(282, 16);
            this.label_reportname.TabIndex = 0;
            this.label_reportname.Text = "Название отчета:";
            this.label_reportname.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // tb_reportname
            // 
            this.tb_reportname.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tb_reportname.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tb_reportname.Location = new System.Drawing.Point(3, 19);
            this.tb_reportname.Name = "tb_reportname";
            this.tb_reportname.Size = new System.Drawing.Size(282, 20);
            this.tb_reportname.TabIndex = 1;
            this.tb_reportname.Text = "Новый отчет";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.button_open);
            this.panel1.Controls.Add(this.button_save);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(288, 16);
            this.panel1.Margin = new System.Windows.Forms.Padding(0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(366, 27);
            this.panel1.TabIndex = 2;
            // 
            // button_open
            // 
            this.button_open.Location = new System.Drawing.Point(207, 2);
            this.button_open.Name = "button_open";
            this.button_open.Size = new System.Drawing.Size(75, 23);
            this.button_open.TabIndex = 1;
            this.button_open.Text = "Открыть";
            this.button_open.UseVisualStyleBackColor = true;
            this.button_open.Click += new System.EventHandler(this.button_open_Click);
            // 
            // button_save
            // 
            this.button_save.Location = new System.Drawing.Point(288, 2);
            this.button_save.Name = "button_save";
            this.button_save.Size = new System.Drawing.Size(75, 23);
            this.button_save.TabIndex = 0;
            this.button_save.Text = "Сохранить";
            this.button_save.UseVisualStyleBackColor = true;
            this.button_save.Click += new System.EventHandler(this.button_save_Click);
            // 
            // ss_main
            // 
            this.ss_main.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ss_label,
            this.ss_pb});
            this.ss_main.Location = new System.Drawing.Point(0, 527);
            this.ss_main.Name = "ss_main";
            this.ss_main.Size = new System.Drawing.Size(844, 22);
            this.ss_main.TabIndex = 1;
            this.ss_main.Text = "statusStrip1";
            // 
            // ss_label
            // 
            this.ss_label.AutoSize = false;
            this.ss_label.Name = "ss_label";
            this.ss_label.Size = new System.Drawing.Size(140, 17);
            this.ss_label.Text = "ss_label";
            this.ss_label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.ss_label.Visible = false;
            // 
            // ss_pb
            // 
            this.ss_pb.Name = "ss_pb";
            this.ss_pb.Size = new System.Drawing.Size(200, 16);
            this.ss_pb.Step = 1;
            this.ss_pb.Visible = false;
            // 
            // MainDialog
            // 
            this.AcceptButton = this.btn_ok;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btn_cancel;
            this.ClientSize = new System.Drawing.Size(844, 549);
            this.Controls.Add(this.ss_main);
            this.Controls.Add(this.tlp_dialog);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MainDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Конструктор Отчетов";
            this.Load += new System.EventHandler(this.MainDialog_Load);
            this.tlp_dialog.ResumeLayout(false);
            this.panel_ctrlbuttons.ResumeLayout(false);
            this.tlp_menu.ResumeLayout(false);
            this.tlp_menu.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pb_corridor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pb_profile)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pb_alignment)).EndInit();
            this.tlp_reportname.ResumeLayout(false);
            this.tlp_reportname.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.ss_main.ResumeLayout(false);
            this.ss_main.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
