/*
 * Defines a WinForms panel for choosing two shapefiles and a station count. InitializeComponent
 * builds the controls from resources and fills the memo text on Load. The browse buttons write the
 * chosen path into read-only text boxes. Setting AlgorithmSettings rebinds the controls to
 * CSOMNProblem properties, so edits flow straight into the problem.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using AI.Core;

namespace ZENRATOR.OptimalMonitoringNetwork
{
    /// <summary>
    /// The encoding panel of Step 2: picks the candidate and the existing station files and sets
    /// the number of new stations, bound to the same-named properties of CSOMNProblem.
    /// </summary>
    public class OMNCustomEncodeUI : AiCustomStepUI
    {
        private Label label1;
        private Label label2;
        private Label label3;
        private TextBox txtCandidate;
        private TextBox txtExisting;
        private Button btnCandidate;
        private Button btnExisting;
        /// <summary>
        /// Upper bound 10000; the lower bound comes from the resources.
        /// </summary>
        private NumericUpDown updNewStations;
        private GroupBox groupBox1;
        private GroupBox groupBox2;
        private RichTextBox txtMemo;

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(OMNCustomEncodeUI));
            this.label1 = new Label();
            this.label2 = new Label();
            this.label3 = new Label();
            this.txtCandidate = new TextBox();
            this.txtExisting = new TextBox();
            this.btnCandidate = new Button();
            this.btnExisting = new Button();
            this.updNewStations = new NumericUpDown();
            this.groupBox1 = new GroupBox();
            this.groupBox2 = new GroupBox();
            this.txtMemo = new RichTextBox();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            ((ISupportInitialize)(this.updNewStations)).BeginInit();
            this.SuspendLayout();
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            resources.ApplyResources(this.txtCandidate, "txtCandidate");
            this.txtCandidate.Name = "txtCandidate";
            this.txtCandidate.ReadOnly = true;
            resources.ApplyResources(this.txtExisting, "txtExisting");
            this.txtExisting.Name = "txtExisting";
            this.txtExisting.ReadOnly = true;
            resources.ApplyResources(this.btnCandidate, "btnCandidate");
            this.btnCandidate.Name = "btnCandidate";
            this.btnCandidate.Click += new EventHandler(this.btnCandidate_Click);
            resources.ApplyResources(this.btnExisting, "btnExisting");
            this.btnExisting.Name = "btnExisting";
            this.btnExisting.Click += new EventHandler(this.btnExisting_Click);
            resources.ApplyResources(this.updNewStations, "updNewStations");
            this.updNewStations.Maximum = 10000;
            this.updNewStations.Name = "updNewStations";
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.txtCandidate);
            this.groupBox1.Controls.Add(this.btnCandidate);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.txtExisting);
            this.groupBox1.Controls.Add(this.btnExisting);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.updNewStations);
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
            this.Name = "OMNCustomEncodeUI";
            this.Load += (sender, e) => this.txtMemo.Text = TextString.EncodeDes;
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            ((ISupportInitialize)(this.updNewStations)).EndInit();
            this.ResumeLayout(false);
        }

        public OMNCustomEncodeUI()
        {
            InitializeComponent();
        }

        private static void SelectFile(TextBox nPath)
        {
            OpenFileDialog dlg = new OpenFileDialog();
            // Only .shp files are offered; cancelling leaves the text unchanged.
            dlg.Filter = "ESRI ShapeFile|*.shp";
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                nPath.Text = dlg.FileName;
            }
            dlg.Dispose();
        }

        private void btnCandidate_Click(object sender, EventArgs e)
        {
            SelectFile(txtCandidate);
        }

        private void btnExisting_Click(object sender, EventArgs e)
        {
            SelectFile(txtExisting);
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
                // Any other problem type gives null, and the controls are left unbound.
                CSOMNProblem problem = SpatialOptimizationProblem as CSOMNProblem;
                // Adding a second binding for the same property throws, so old bindings are
                // cleared before rebinding.
                txtCandidate.DataBindings.Clear();
                txtExisting.DataBindings.Clear();
                updNewStations.DataBindings.Clear();
                if (problem != null)
                {
                    // OnPropertyChanged writes every Text change to the problem; the boxes are
                    // read-only, so only SelectFile changes them.
                    txtCandidate.DataBindings.Add("Text", problem, "CandidateStationFile", false, DataSourceUpdateMode.OnPropertyChanged);
                    txtExisting.DataBindings.Add("Text", problem, "ExistingStationFile", false, DataSourceUpdateMode.OnPropertyChanged);
                    updNewStations.DataBindings.Add("Value", problem, "NewStationCount", false, DataSourceUpdateMode.OnPropertyChanged);
                }
            }
        }
    }
}
