/*
 * A Windows Forms step panel where the user picks the file the TSP route is saved to, with a
 * read-only description box beside it. Assigning AlgorithmSettings casts the settings' problem to
 * CSTSPProblem and binds the read-only path box to its TSPPathFile property. A path chosen in the
 * save dialog goes into that box. The memo text is set when the control loads, and ProblemInfo
 * hands out the problem kept from the last settings.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

using ZENRATOR.Lib;
using AI.Core;

namespace ZENRATOR.TSPProblem
{
    public class TSPOutputConfigUI : AiCustomStepUI
    {
        private Label label1;
        private TextBox txtPath;
        private Button btnSelectCityFile;
        private GroupBox groupBox1;
        private GroupBox groupBox2;
        private RichTextBox txtMemo;
        /// <summary>
        /// Null until settings with a non-null problem are assigned, and reset to null when null
        /// settings are assigned.
        /// </summary>
        private CSTSPProblem m_Problem;
        private IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Layout is suspended on the group boxes and the panel while resources and children are
        /// applied, then resumed at the end so the layout is done once.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(TSPOutputConfigUI));
            this.label1 = new Label();
            this.txtPath = new TextBox();
            this.btnSelectCityFile = new Button();
            this.groupBox1 = new GroupBox();
            this.groupBox2 = new GroupBox();
            this.txtMemo = new RichTextBox();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.ImageKey = TextString.EncodeDes;
            this.label1.Name = "label1";
            // 
            // txtPath
            // 
            resources.ApplyResources(this.txtPath, "txtPath");
            this.txtPath.Name = "txtPath";
            this.txtPath.ReadOnly = true;
            this.txtPath.TextChanged += new EventHandler(this.txtPath_TextChanged);
            // 
            // btnSelectCityFile
            // 
            resources.ApplyResources(this.btnSelectCityFile, "btnSelectCityFile");
            this.btnSelectCityFile.ImageKey = TextString.EncodeDes;
            this.btnSelectCityFile.Name = "btnSelectCityFile";
            this.btnSelectCityFile.UseVisualStyleBackColor = true;
            this.btnSelectCityFile.Click += new EventHandler(this.btnSelectCityFile_Click);
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.btnSelectCityFile);
            this.groupBox1.Controls.Add(this.txtPath);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // groupBox2
            // 
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Controls.Add(this.txtMemo);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // txtMemo
            // 
            resources.ApplyResources(this.txtMemo, "txtMemo");
            this.txtMemo.BackColor = SystemColors.Info;
            this.txtMemo.ForeColor = SystemColors.WindowText;
            this.txtMemo.Name = "txtMemo";
            this.txtMemo.ReadOnly = true;
            // 
            // TSPOutputConfigUI
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Name = "TSPOutputConfigUI";
            this.Load += new EventHandler(this.TSPOutputConfigUI_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        public TSPOutputConfigUI()
        {
            InitializeComponent();
        }
        private void ReadFields()
        {
            if (txtPath.Text.Trim() == "")
                return;
            if (File.Exists(txtPath.Text.Trim()) == false)
                return;
        }
        private void txtPath_TextChanged(object sender, EventArgs e)
        {
            try
            {

            }
            catch 
            {
            }
        }
        private void btnSelectCityFile_Click(object sender, EventArgs e)
        {
            SaveFileDialog dlg = new SaveFileDialog();
            // Only .shp files are offered because the route is written as a shapefile.
            dlg.Filter = "ESRI ShapeFile|*.shp";
            dlg.Title = "Save";
            DialogResult ret = dlg.ShowDialog();
            if (ret == DialogResult.OK)
            {
                // The path box is read-only, so this dialog is the only way the user sets the
                // output path; cancelling leaves the old path.
                txtPath.Text = dlg.FileName;
                txtPath.Focus();
            }
            // Disposed after both OK and cancel, since this runs outside the if.
            dlg.Dispose();
        }
        public override AiAlgorithmSettings AlgorithmSettings
        {
            get
            {
                return base.AlgorithmSettings;
            }
            set
            {
                // Assigning the base first means the getter below reads the new value; a null
                // settings object clears the path and drops the problem.
                base.AlgorithmSettings = value;
                if (AlgorithmSettings == null)
                {
                    m_Problem = null;
                    txtPath.Text = "";
                }
                else
                {
                    // The cast throws if the problem is not a CSTSPProblem; a null problem leaves
                    // the old bindings on the text box.
                    m_Problem = (CSTSPProblem)AlgorithmSettings.SpatialOptimizationProblem;
                    if (m_Problem != null)
                    {
                        // Clearing first avoids adding a second binding on "Text" each time
                        // settings are assigned, which Windows Forms rejects.
                        txtPath.DataBindings.Clear();
                        txtPath.DataBindings.Add("Text", m_Problem, "TSPPathFile");
                    }
                }
            }
        }
        private void TSPOutputConfigUI_Load(object sender, EventArgs e)
        {
            // Filled on Load, so the text is in place before the panel is first shown.
            this.txtMemo.Text = TextString.OutputDes;
        }
        /// <summary>
        /// Null before any settings are assigned or after null settings, so callers must check it.
        /// </summary>
        public CSTSPProblem ProblemInfo
        {
            get
            {
                return m_Problem;
            }
        }
    }
}
