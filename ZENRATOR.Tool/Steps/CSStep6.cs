/*
 * A wizard step page that edits the stopping rules held in AlgorithmSettings.TerminateCondition.
 * RefreshControlState drops any earlier bindings, then binds each check box and numeric box to a
 * property of that CSTerminateCondition. If there are no settings or no spatial problem, it
 * disables the whole page instead. The CheckedChanged handlers keep each numeric box enabled only
 * while its check box is ticked. Load fills the read-only memo with the stopping-criteria
 * description.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZENRATOR.Lib;

namespace ZENRATOR.Tool.Steps
{
    /// <summary>
    /// Summary description for CSStep6.
    /// </summary>
    public class CSStep6 : CSStepBase
    {
        private RichTextBox txtTermenateMemo;
        private CheckBox chkMaxGeneration;
        private CheckBox chkMaxTime;
        private CheckBox chkMaxAff;
        private CheckBox chkStagnation;
        private NumericUpDown updMaxAff;
        private NumericUpDown updStagnation;
        private Label label1;
        private NumericUpDown updStagnationDeltaAff;
        private NumericUpDown updMaxGeneration;
        private Label label2;
        private Label label3;
        private NumericUpDown updMaxTime;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public CSStep6()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }

        /// <summary>
        /// Call this whenever AlgorithmSettings changes. Clearing first lets it run repeatedly,
        /// because adding a second binding to the same control property throws.
        /// </summary>
        public override void RefreshControlState()
        {
            base.RefreshControlState();
            this.chkMaxAff.DataBindings.Clear();
            this.chkMaxTime.DataBindings.Clear();
            this.chkStagnation.DataBindings.Clear();
            this.updStagnation.DataBindings.Clear();
            this.updStagnationDeltaAff.DataBindings.Clear();
            this.updMaxAff.DataBindings.Clear();
            this.updMaxGeneration.DataBindings.Clear();
            this.updMaxTime.DataBindings.Clear();
            // Both the settings and their spatial problem must exist. Otherwise the page stays
            // disabled with its bindings left cleared.
            if (AlgorithmSettings != null && AlgorithmSettings.SpatialOptimizationProblem != null)
            {
                this.Enabled = true;
                // The cast throws InvalidCastException if TerminateCondition is any other type.
                CSTerminateCondition tc = (CSTerminateCondition)AlgorithmSettings.TerminateCondition;
                this.updMaxGeneration.DataBindings.Add("Value", tc, "MaxGeneration");
                this.chkMaxTime.DataBindings.Add("Checked", tc, "UseTimelimit");
                this.updMaxTime.DataBindings.Add("Value", tc, "MaxExecuteTime");
                this.chkMaxAff.DataBindings.Add("Checked", tc, "UseAffinityLimit");
                this.updMaxAff.DataBindings.Add("Value", tc, "MaxAffinity");
                // A single check box turns on stall detection, which uses both the stall count and
                // the affinity tolerance bound below.
                this.chkStagnation.DataBindings.Add("Checked", tc, "UseStallGeneration");
                this.updStagnation.DataBindings.Add("Value", tc, "StallGeneration");
                this.updStagnationDeltaAff.DataBindings.Add("Value", tc, "AffinityTolerance");
            }
            else
            {
                this.Enabled = false;
            }
        }

        private void CSStep6_Load(object sender, System.EventArgs e)
        {
            this.txtTermenateMemo.Text = TextString.StoppingCriteriaDes;
        }

        /// <summary>
        /// This runs on a user click and also when a binding changes Checked, so the box's enabled
        /// state follows the bound flag.
        /// </summary>
        private void chkMaxTime_CheckedChanged(object sender, System.EventArgs e)
        {
            this.updMaxTime.Enabled = this.chkMaxTime.Checked;
        }

        private void chkMaxAff_CheckedChanged(object sender, System.EventArgs e)
        {
            this.updMaxAff.Enabled = this.chkMaxAff.Checked;
        }

        private void chkStagnation_CheckedChanged(object sender, System.EventArgs e)
        {
            // The stall count and the tolerance are enabled together because a single flag governs
            // both.
            this.updStagnation.Enabled = this.chkStagnation.Checked;
            this.updStagnationDeltaAff.Enabled = this.chkStagnation.Checked;
        }

        private void label1_Click(object sender, System.EventArgs e)
        {

        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The components container is only present when designer components needed one, hence
            // the null check.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CSStep6));
            this.txtTermenateMemo = new System.Windows.Forms.RichTextBox();
            this.chkMaxGeneration = new System.Windows.Forms.CheckBox();
            this.chkMaxTime = new System.Windows.Forms.CheckBox();
            this.chkMaxAff = new System.Windows.Forms.CheckBox();
            this.chkStagnation = new System.Windows.Forms.CheckBox();
            this.updMaxAff = new System.Windows.Forms.NumericUpDown();
            this.updStagnation = new System.Windows.Forms.NumericUpDown();
            this.label1 = new System.Windows.Forms.Label();
            this.updStagnationDeltaAff = new System.Windows.Forms.NumericUpDown();
            this.updMaxGeneration = new System.Windows.Forms.NumericUpDown();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.updMaxTime = new System.Windows.Forms.NumericUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.updMaxAff)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.updStagnation)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.updStagnationDeltaAff)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.updMaxGeneration)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.updMaxTime)).BeginInit();
            this.SuspendLayout();
            // 
            // txtTermenateMemo
            // 
            resources.ApplyResources(this.txtTermenateMemo, "txtTermenateMemo");
            this.txtTermenateMemo.BackColor = System.Drawing.SystemColors.Info;
            this.txtTermenateMemo.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtTermenateMemo.ForeColor = System.Drawing.SystemColors.InfoText;
            this.txtTermenateMemo.Name = "txtTermenateMemo";
            this.txtTermenateMemo.ReadOnly = true;
            // 
            // chkMaxGeneration
            // 
            resources.ApplyResources(this.chkMaxGeneration, "chkMaxGeneration");
            this.chkMaxGeneration.Checked = true;
            this.chkMaxGeneration.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkMaxGeneration.Name = "chkMaxGeneration";
            this.chkMaxGeneration.UseVisualStyleBackColor = true;
            // 
            // chkMaxTime
            // 
            resources.ApplyResources(this.chkMaxTime, "chkMaxTime");
            this.chkMaxTime.Name = "chkMaxTime";
            this.chkMaxTime.UseVisualStyleBackColor = true;
            this.chkMaxTime.CheckedChanged += new System.EventHandler(this.chkMaxTime_CheckedChanged);
            // 
            // chkMaxAff
            // 
            resources.ApplyResources(this.chkMaxAff, "chkMaxAff");
            this.chkMaxAff.Name = "chkMaxAff";
            this.chkMaxAff.UseVisualStyleBackColor = true;
            this.chkMaxAff.CheckedChanged += new System.EventHandler(this.chkMaxAff_CheckedChanged);
            // 
            // chkStagnation
            // 
            resources.ApplyResources(this.chkStagnation, "chkStagnation");
            this.chkStagnation.Name = "chkStagnation";
            this.chkStagnation.UseVisualStyleBackColor = true;
            this.chkStagnation.CheckedChanged += new System.EventHandler(this.chkStagnation_CheckedChanged);
            // 
            // updMaxAff
            // 
            this.updMaxAff.DecimalPlaces = 3;
            resources.ApplyResources(this.updMaxAff, "updMaxAff");
            this.updMaxAff.Maximum = new decimal(new int[] {
            1410065408,
            2,
            0,
            0});
            this.updMaxAff.Name = "updMaxAff";
            // 
            // updStagnation
            // 
            resources.ApplyResources(this.updStagnation, "updStagnation");
            this.updStagnation.Minimum = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this.updStagnation.Name = "updStagnation";
            this.updStagnation.Value = new decimal(new int[] {
            10,
            0,
            0,
            0});
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            this.label1.Click += new System.EventHandler(this.label1_Click);
            // 
            // updStagnationDeltaAff
            // 
            this.updStagnationDeltaAff.DecimalPlaces = 3;
            resources.ApplyResources(this.updStagnationDeltaAff, "updStagnationDeltaAff");
            this.updStagnationDeltaAff.Maximum = new decimal(new int[] {
            10000,
            0,
            0,
            0});
            this.updStagnationDeltaAff.Name = "updStagnationDeltaAff";
            // 
            // updMaxGeneration
            // 
            resources.ApplyResources(this.updMaxGeneration, "updMaxGeneration");
            this.updMaxGeneration.Maximum = new decimal(new int[] {
            1000000,
            0,
            0,
            0});
            this.updMaxGeneration.Minimum = new decimal(new int[] {
            20,
            0,
            0,
            0});
            this.updMaxGeneration.Name = "updMaxGeneration";
            this.updMaxGeneration.Value = new decimal(new int[] {
            50,
            0,
            0,
            0});
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // updMaxTime
            // 
            resources.ApplyResources(this.updMaxTime, "updMaxTime");
            this.updMaxTime.Maximum = new decimal(new int[] {
            6000,
            0,
            0,
            0});
            this.updMaxTime.Minimum = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this.updMaxTime.Name = "updMaxTime";
            this.updMaxTime.Value = new decimal(new int[] {
            60,
            0,
            0,
            0});
            // 
            // CSStep6
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.updStagnationDeltaAff);
            this.Controls.Add(this.updStagnation);
            this.Controls.Add(this.updMaxTime);
            this.Controls.Add(this.updMaxGeneration);
            this.Controls.Add(this.updMaxAff);
            this.Controls.Add(this.chkStagnation);
            this.Controls.Add(this.chkMaxAff);
            this.Controls.Add(this.chkMaxTime);
            this.Controls.Add(this.chkMaxGeneration);
            this.Controls.Add(this.txtTermenateMemo);
            this.Name = "CSStep6";
            this.Load += new System.EventHandler(this.CSStep6_Load);
            ((System.ComponentModel.ISupportInitialize)(this.updMaxAff)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.updStagnation)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.updStagnationDeltaAff)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.updMaxGeneration)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.updMaxTime)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
