/*
 * Shows the objective function settings of the current spatial optimization problem in a two-tab
 * wizard step. RefreshControlState clears both tabs and hosts the problem's custom panel on the
 * parameters tab. It then fills the XML tab, or disables the whole step when there are no settings
 * or no problem. ShowEvaluationParametersInfo has the problem write its evaluation parameters
 * under an Evaluation root and shows the formatted XML. It runs both on refresh and each time the
 * XML tab is entered.
 */
using System;
using System.Windows.Forms;
using AI.Core;
using System.Xml;
using ZENRATOR.Lib;

namespace ZENRATOR.Tool.Steps
{
    /// <summary>
    /// Wizard step for the objective function settings: the problem's own panel on the first tab,
    /// its evaluation parameters as XML on the second.
    /// </summary>
    public class CSStep3 : CSStepBase
    {
        private System.Windows.Forms.Button btnValidateObjectFuc;
        private System.Windows.Forms.RichTextBox txtEncode;
        private System.Windows.Forms.TabControl tabMain;
        private System.Windows.Forms.TabPage tabParameters;
        private System.Windows.Forms.TabPage tabSource;
        private System.ComponentModel.IContainer components = null;

        public CSStep3()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Reads AlgorithmSettings when called, so it has to run again after the settings or their
        /// problem change for the tabs to follow.
        /// </summary>
        public override void RefreshControlState()
        {
            base.RefreshControlState();
            // Cleared first, so repeated refreshes never stack a panel from an earlier problem
            // next to the new one.
            this.tabParameters.Controls.Clear();
            this.txtEncode.Text = "";
            if (this.AlgorithmSettings != null && this.AlgorithmSettings.SpatialOptimizationProblem != null)
            {
                // Null for a problem without a custom panel; the parameters tab then stays empty,
                // but the XML tab is still filled.
                AiCustomStepUI setupUI = this.AlgorithmSettings.SpatialOptimizationProblem.GetCustomObjectFuntionUI();
                if (setupUI != null)
                {
                    // Given the settings the XML view reads from.
                    setupUI.AlgorithmSettings = this.AlgorithmSettings;
                    this.tabParameters.Controls.Add(setupUI);
                    setupUI.Dock = DockStyle.Fill;
                }

                // Also run on refresh, so the XML tab is filled before it is first entered.
                ShowEvaluationParametersInfo();
                this.Enabled = true;
            }
            else
            {
                // Disabling the step also disables its child controls, so the empty tabs cannot be
                // used.
                this.Enabled = false;
            }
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

        private void ShowEvaluationParametersInfo()
        {
            // Cleared first, so a step with no problem shows no XML left from an earlier one.
            this.txtEncode.Text = "";
            if (this.AlgorithmSettings != null && this.AlgorithmSettings.SpatialOptimizationProblem != null)
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.CreateXmlDeclaration("1.0", "utf-8", "yes");
                // Root element that the problem writes its evaluation parameters into.
                XmlElement evaluationElement = xmlDoc.CreateElement("Evaluation");
                xmlDoc.AppendChild(evaluationElement);

                string encodeString = "";
                this.AlgorithmSettings.SpatialOptimizationProblem.WriteEvaluationParameters(evaluationElement, ref encodeString);
                string encodeInfo = AiAgorithmsHelper.FormatXml(evaluationElement);
                this.txtEncode.Text = encodeInfo;
            }
        }

        /// <summary>
        /// Rebuilt on every entry, so changes made on the parameters tab show in the XML.
        /// </summary>
        private void tabSource_Enter(object sender, EventArgs e)
        {
            ShowEvaluationParametersInfo();
        }

        protected override void Dispose(bool disposing)
        {
            // components holds only designer-added container components; the child controls are
            // disposed by the base Dispose.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sizes, positions and captions come from the resource file through ApplyResources; the
        /// only event hooked here is the XML tab's Enter.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CSStep3));
            this.btnValidateObjectFuc = new System.Windows.Forms.Button();
            this.txtEncode = new System.Windows.Forms.RichTextBox();
            this.tabMain = new System.Windows.Forms.TabControl();
            this.tabParameters = new System.Windows.Forms.TabPage();
            this.tabSource = new System.Windows.Forms.TabPage();
            this.tabMain.SuspendLayout();
            this.tabSource.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnValidateObjectFuc
            // 
            resources.ApplyResources(this.btnValidateObjectFuc, "btnValidateObjectFuc");
            this.btnValidateObjectFuc.Name = "btnValidateObjectFuc";
            this.btnValidateObjectFuc.UseVisualStyleBackColor = true;
            // 
            // txtEncode
            // 
            resources.ApplyResources(this.txtEncode, "txtEncode");
            this.txtEncode.Name = "txtEncode";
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
            // CSStep3
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnValidateObjectFuc);
            this.Controls.Add(this.tabMain);
            this.Name = "CSStep3";
            this.tabMain.ResumeLayout(false);
            this.tabSource.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
