namespace ZENRATOR.Tool
{
    partial class frmClonalSelection
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmClonalSelection));
            this.btnSolving = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnLoadConfig = new System.Windows.Forms.Button();
            this.btnSaveConfig = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panelSteps = new System.Windows.Forms.Panel();
            this.txtDescirption = new System.Windows.Forms.TextBox();
            this.lblCurStepName = new System.Windows.Forms.Label();
            this.btnSolvingByGene = new System.Windows.Forms.Button();
            this.slider1 = new AI.Core.Controls.Slider();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnSolving
            // 
            resources.ApplyResources(this.btnSolving, "btnSolving");
            this.btnSolving.Name = "btnSolving";
            this.btnSolving.UseVisualStyleBackColor = true;
            this.btnSolving.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnLoadConfig
            // 
            resources.ApplyResources(this.btnLoadConfig, "btnLoadConfig");
            this.btnLoadConfig.Name = "btnLoadConfig";
            this.btnLoadConfig.UseVisualStyleBackColor = true;
            this.btnLoadConfig.Click += new System.EventHandler(this.btnLoadConfig_Click);
            // 
            // btnSaveConfig
            // 
            resources.ApplyResources(this.btnSaveConfig, "btnSaveConfig");
            this.btnSaveConfig.Name = "btnSaveConfig";
            this.btnSaveConfig.UseVisualStyleBackColor = true;
            this.btnSaveConfig.Click += new System.EventHandler(this.btnSaveConfig_Click);
            // 
            // panel1
            // 
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.panel1.Controls.Add(this.panelSteps);
            this.panel1.Controls.Add(this.txtDescirption);
            this.panel1.Controls.Add(this.lblCurStepName);
            this.panel1.Name = "panel1";
            // 
            // panelSteps
            // 
            resources.ApplyResources(this.panelSteps, "panelSteps");
            this.panelSteps.BackColor = System.Drawing.Color.White;
            this.panelSteps.Name = "panelSteps";
            // 
            // txtDescirption
            // 
            resources.ApplyResources(this.txtDescirption, "txtDescirption");
            this.txtDescirption.ForeColor = System.Drawing.SystemColors.Info;
            this.txtDescirption.Name = "txtDescirption";
            this.txtDescirption.ReadOnly = true;
            // 
            // lblCurStepName
            // 
            resources.ApplyResources(this.lblCurStepName, "lblCurStepName");
            this.lblCurStepName.Name = "lblCurStepName";
            // 
            // btnSolvingByGene
            // 
            resources.ApplyResources(this.btnSolvingByGene, "btnSolvingByGene");
            this.btnSolvingByGene.Name = "btnSolvingByGene";
            this.btnSolvingByGene.UseVisualStyleBackColor = true;
            this.btnSolvingByGene.Click += new System.EventHandler(this.btnSolvingByGene_Click);
            // 
            // slider1
            // 
            resources.ApplyResources(this.slider1, "slider1");
            this.slider1.BackColor = System.Drawing.SystemColors.Control;
            this.slider1.Name = "slider1";
            this.slider1.Selected = -1;
            this.slider1.TabHeight = 38;
            this.slider1.Tabs = new string[] {
                TextString.SOProblem,
                TextString.EncodeScheme,
                TextString.AffinityFunction,
                TextString.Population,
                TextString.AlgorithmSettings,
                TextString.StoppingCriteria,
                TextString.OutputSettings};
            this.slider1.Tabs2 = new string[] {
                "",
                "",
                "",
                "",
                "",
                "",
                ""};
            this.slider1.SelectedIndexChanged += new AI.Core.Controls.Slider.SelectedIndexChangedEventHandler(this.slider1_SelectedIndexChanged);
            // 
            // frmClonalSelection
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.slider1);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSaveConfig);
            this.Controls.Add(this.btnSolvingByGene);
            this.Controls.Add(this.btnLoadConfig);
            this.Controls.Add(this.btnSolving);
            this.MaximizeBox = false;
            this.Name = "frmClonalSelection";
            this.Load += new System.EventHandler(this.frmClonalSelection_Load);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button btnSolving;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnLoadConfig;
        private System.Windows.Forms.Button btnSaveConfig;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.TextBox txtDescirption;
        private System.Windows.Forms.Label lblCurStepName;
        private System.Windows.Forms.Panel panelSteps;
        private System.Windows.Forms.Button btnSolvingByGene;
        private AI.Core.Controls.Slider slider1;
    }
}
