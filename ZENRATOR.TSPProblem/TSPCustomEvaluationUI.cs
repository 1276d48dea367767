/*
 * Read-only step panel that shows the objectives of the current problem. Each assignment of
 * AlgorithmSettings refills the memo from the base's SpatialOptimizationProblem.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using AI.Core;

namespace ZENRATOR.TSPProblem
{
    /// <summary>
    /// The affinity panel of Step 3: shows the problem's one objective, the route length; there is
    /// nothing to set.
    /// </summary>
    public class TSPCustomEvaluationUI : AiCustomStepUI
    {
        private GroupBox groupBox1;
        private RichTextBox txtMemo;

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(TSPCustomEvaluationUI));
            this.groupBox1 = new GroupBox();
            this.txtMemo = new RichTextBox();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.txtMemo);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            resources.ApplyResources(this.txtMemo, "txtMemo");
            this.txtMemo.BackColor = SystemColors.Info;
            this.txtMemo.Name = "txtMemo";
            this.txtMemo.ReadOnly = true;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.groupBox1);
            this.Name = "TSPCustomEvaluationUI";
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        public TSPCustomEvaluationUI()
        {
            InitializeComponent();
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
                // Emptying the memo first keeps stale lines away when settings without a problem
                // arrive.
                txtMemo.Text = "";
                if (SpatialOptimizationProblem != null)
                {
                    foreach (ObjectiveInfo objective in SpatialOptimizationProblem.Objectives)
                    {
                        // Writes one line per objective, for example "A: B" for caption "A" and
                        // description "B".
                        txtMemo.AppendText(objective.Caption + ": " + objective.Description + "\n");
                    }
                }
            }
        }
    }
}
