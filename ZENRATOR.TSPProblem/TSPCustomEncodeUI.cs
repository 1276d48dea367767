/*
 * Step panel for choosing the existing point shapefile of cities. The Open dialog behind the
 * button fills the read-only path box. Assigning AlgorithmSettings binds that box to the problem's
 * CityFile, so a chosen path is copied into the problem as soon as Text changes.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using AI.Core;

namespace ZENRATOR.TSPProblem
{
    /// <summary>
    /// The encoding panel of Step 2: picks the point shapefile of the cities, bound to
    /// CSTSPProblem.CityFile.
    /// </summary>
    public class TSPCustomEncodeUI : AiCustomStepUI
    {
        private Label label1;
        private TextBox txtPath;
        private Button btnSelectCityFile;
        private GroupBox groupBox1;
        private GroupBox groupBox2;
        private RichTextBox txtMemo;
        /// <summary>
        /// Holds the problem the path box is bound to. It is null when the settings are null or
        /// carry another kind of problem.
        /// </summary>
        private CSTSPProblem m_Problem;

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(TSPCustomEncodeUI));
            this.label1 = new Label();
            this.txtPath = new TextBox();
            this.btnSelectCityFile = new Button();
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
            resources.ApplyResources(this.btnSelectCityFile, "btnSelectCityFile");
            this.btnSelectCityFile.Name = "btnSelectCityFile";
            this.btnSelectCityFile.UseVisualStyleBackColor = true;
            this.btnSelectCityFile.Click += new EventHandler(this.btnSelectCityFile_Click);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.btnSelectCityFile);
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
            this.Name = "TSPCustomEncodeUI";
            this.Load += (sender, e) => this.txtMemo.Text = TextString.EncodeDes;
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        public TSPCustomEncodeUI()
        {
            InitializeComponent();
        }

        private void btnSelectCityFile_Click(object sender, EventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = "ESRI ShapeFile|*.shp";
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                // With the binding in place, this assignment is what writes the path into
                // CityFile.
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
                // Null settings give null here instead of throwing. A problem that is not a
                // CSTSPProblem also gives null, so the binding below is skipped.
                m_Problem = value == null ? null : value.SpatialOptimizationProblem as CSTSPProblem;
                // Clearing keeps one binding at most and drops any binding to a previous problem.
                txtPath.DataBindings.Clear();
                if (m_Problem != null)
                {
                    txtPath.DataBindings.Add("Text", m_Problem, "CityFile", false, DataSourceUpdateMode.OnPropertyChanged);
                }
            }
        }
    }
}
