/*
 * A wizard step control that presents the encoding setup of the current spatial optimization
 * problem. RefreshControlState rebuilds the Parameters tab by hosting the problem's own encode UI
 * and enables the step only when both settings and a problem exist. It then renders the problem's
 * encode parameters as formatted XML in the Source tab, and entering that tab renders them again
 * so the text follows the problem's current state.
 */
using System;
using System.Windows.Forms;
using AI.Core;
using ZENRATOR.Lib;
using System.Xml;

namespace ZENRATOR.Tool.Steps
{
    public class CSStep2 : CSStepBase
    {
        private System.Windows.Forms.RichTextBox txtEncode;
        private System.Windows.Forms.Button btnValidateEncode;
        private System.Windows.Forms.TabControl tabMain;
        private System.Windows.Forms.TabPage tabParameters;
        private System.Windows.Forms.TabPage tabSource;
        private System.ComponentModel.IContainer components = null;

        public CSStep2()
        {
            InitializeComponent();
        }

        private void btnEncode_Click(object sender, EventArgs e)
        {
            try
            {
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        private void btnValidateEncode_Click(object sender, EventArgs e)
        {
            try
            {
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        private void ShowEncodeInfo()
        {
            // Cleared first so the box stays empty when there are no settings or no problem.
            this.txtEncode.Text = "";
            if (this.AlgorithmSettings != null && this.AlgorithmSettings.SpatialOptimizationProblem != null)
            {
                XmlDocument xmlDoc = new XmlDocument();

                xmlDoc.CreateXmlDeclaration("1.0", "utf-8", "yes");
                XmlElement encodeElement = xmlDoc.CreateElement("Encode");
                xmlDoc.AppendChild(encodeElement);

                string encodeString = "";
                // The problem writes its parameters as children of the Encode root; encodeString
                // is passed by ref but not read afterwards here.
                this.AlgorithmSettings.SpatialOptimizationProblem.WriteEncodeParameters(encodeElement, ref encodeString);                
                // Only the Encode element is formatted, not the whole document.
                string encodeInfo = AiAgorithmsHelper.FormatXml(encodeElement);                
                this.txtEncode.Text = encodeInfo;
            }
        }

        public override void RefreshControlState()
        {
            base.RefreshControlState();
            // Clearing first keeps a previously hosted UI from lingering when the problem changes
            // or supplies none.
            this.tabParameters.Controls.Clear();
            this.txtEncode.Text = "";

            if (this.AlgorithmSettings != null && this.AlgorithmSettings.SpatialOptimizationProblem != null)
            {
                AiCustomStepUI setupUI = this.AlgorithmSettings.SpatialOptimizationProblem.GetCustomEncodeUI();
                if (setupUI != null)
                {
                    // The hosted UI receives this step's settings object before it is shown.
                    setupUI.AlgorithmSettings = this.AlgorithmSettings;
                    this.tabParameters.Controls.Add(setupUI);
                    setupUI.Dock = DockStyle.Fill;
                }
                this.Enabled = true;
            }
            else
            {
                this.Enabled = false;
            }

            // Runs in both branches; without a problem it only leaves the text empty.
            ShowEncodeInfo();
        }

        private void tabSource_Enter(object sender, EventArgs e)
        {
            ShowEncodeInfo();
        }

        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit Dispose, not from a finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CSStep2));
            this.txtEncode = new System.Windows.Forms.RichTextBox();
            this.btnValidateEncode = new System.Windows.Forms.Button();
            this.tabMain = new System.Windows.Forms.TabControl();
            this.tabParameters = new System.Windows.Forms.TabPage();
            this.tabSource = new System.Windows.Forms.TabPage();
            this.tabMain.SuspendLayout();
            this.tabSource.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtEncode
            // 
            resources.ApplyResources(this.txtEncode, "txtEncode");
            this.txtEncode.Name = "txtEncode";
            // 
            // btnValidateEncode
            // 
            resources.ApplyResources(this.btnValidateEncode, "btnValidateEncode");
            this.btnValidateEncode.Name = "btnValidateEncode";
            this.btnValidateEncode.UseVisualStyleBackColor = true;
            this.btnValidateEncode.Click += new System.EventHandler(this.btnValidateEncode_Click);
            // 
            // tabMain
            // 
            resources.ApplyResources(this.tabMain, "tabMain");
            this.tabMain.Controls.Add(this.tabParameters);
            this.tabMain.Controls.Add(this.tabSource);
            this.tabMain.Name = "tabMain";
            this.tabMain.SelectedIndex = 0;
            // 
            // tabParameters
            // 
            resources.ApplyResources(this.tabParameters, "tabParameters");
            this.tabParameters.Name = "tabParameters";
            this.tabParameters.UseVisualStyleBackColor = true;
            // 
            // tabSource
            // 
            resources.ApplyResources(this.tabSource, "tabSource");
            this.tabSource.Controls.Add(this.txtEncode);
            this.tabSource.Name = "tabSource";
            this.tabSource.UseVisualStyleBackColor = true;
            this.tabSource.Enter += new System.EventHandler(this.tabSource_Enter);
            // 
            // CSStep2
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnValidateEncode);
            this.Controls.Add(this.tabMain);
            this.Name = "CSStep2";
            this.tabMain.ResumeLayout(false);
            this.tabSource.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
