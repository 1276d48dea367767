/*
 * Step panel where the user picks the shapefile the results are saved to. The path box is
 * read-only, so it changes only through the Save dialog behind the button. Assigning
 * AlgorithmSettings binds the box's Text to the problem's OptimalLocationsFile, so each new path
 * reaches the problem at once.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using AI.Core;

namespace ZENRATOR.OptimalMonitoringNetwork
{
    /// <summary>
    /// The output panel of Step 7: picks the point shapefile the optimal locations are written to,
    /// bound to CSOMNProblem.OptimalLocationsFile.
    /// </summary>
    public class OMNOutputConfigUI : AiCustomStepUI
    {
        private Label label1;
        private TextBox txtPath;
        private Button btnSelectFile;
        private GroupBox groupBox1;
        private GroupBox groupBox2;
        private RichTextBox txtMemo;

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(OMNOutputConfigUI));
            this.label1 = new Label();
            this.txtPath = new TextBox();
            this.btnSelectFile = new Button();
            this.groupBox1 = new GroupBox();
            this.groupBox2 = new GroupBox();
            this.txtMemo = new RichTextBox();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            resources.ApplyResources(this.txtPath, "txtPath");
            this.txtPath.Name = "txtPath";
            this.txtPath.ReadOnly = true;
            resources.ApplyResources(this.btnSelectFile, "btnSelectFile");
            this.btnSelectFile.Name = "btnSelectFile";
            this.btnSelectFile.UseVisualStyleBackColor = true;
            this.btnSelectFile.Click += new EventHandler(this.btnSelectFile_Click);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.btnSelectFile);
            this.groupBox1.Controls.Add(this.txtPath);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Controls.Add(this.txtMemo);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            resources.ApplyResources(this.txtMemo, "txtMemo");
            this.txtMemo.BackColor = SystemColors.Info;
            this.txtMemo.Name = "txtMemo";
            this.txtMemo.ReadOnly = true;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Name = "OMNOutputConfigUI";
            this.Load += (sender, e) => this.txtMemo.Text = TextString.OutputDes;
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        public OMNOutputConfigUI()
        {
            InitializeComponent();
        }

        private void btnSelectFile_Click(object sender, EventArgs e)
        {
            SaveFileDialog dlg = new SaveFileDialog();
            dlg.Filter = "ESRI ShapeFile|*.shp";
            // Cancelling leaves the old path in place. The dialog is disposed in either case.
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                txtPath.Text = dlg.FileName;
            }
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
                base.AlgorithmSettings = value;
                CSOMNProblem problem = SpatialOptimizationProblem as CSOMNProblem;
                // Bindings are cleared on each assignment, so the box never stays bound to an
                // earlier problem. Settings whose problem is not a CSOMNProblem leave the box
                // unbound.
                txtPath.DataBindings.Clear();
                if (problem != null)
                {
                    txtPath.DataBindings.Add("Text", problem, "OptimalLocationsFile", false, DataSourceUpdateMode.OnPropertyChanged);
                }
            }
        }
    }
}
