/*
 * Defines a dialog for naming a new custom step and three step pages, derived from CSStepBase,
 * that edit a shared AiAlgorithmSettings object. CSStep1 loads IOptimizationProblem
 * implementations from the DLLs in a folder. When one is selected, it stores that instance in the
 * settings' SpatialOptimizationProblem and calls the parent form's RefreshControlsState. CSStep4
 * and CSStep7 read that problem in RefreshControlState and enable themselves only when both the
 * settings and a problem are present. GetProblems must run before CSStep1 can match a stored
 * problem, because the matching walks the lists GetProblems fills.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.IO.Ports;
using System.Drawing.Drawing2D;
using System.Resources;
using Microsoft.Win32;
using System.Reflection;
using DotSpatial.Controls;
using AI.Core;
using ZENRATOR.Lib;
using System.Windows.Forms.DataVisualization.Charting;

namespace ZENRATOR.Tool.Steps
{
    /// <summary>
    /// This dialog asks for a custom step name that must not be blank or match an existing step
    /// caption, plus a description.
    /// </summary>
    public class frmAddStep : Form
    {
        /// <summary>
        /// Existing steps whose Caption values the new name is checked against. The dialog only
        /// reads this list and never changes it.
        /// </summary>
        public List<AiStepInfo> CurSteps;
        private Button btnOK;
        private Button btnCancel;
        private Label label1;
        /// <summary>
        /// Public, so code outside the form can preset or read the entered name around the dialog's
        /// lifetime.
        /// </summary>
        public TextBox txtStepName;
        private Label label2;
        public RichTextBox txtDescription;
        private System.ComponentModel.IContainer components = null;
        public frmAddStep()
        {
            InitializeComponent();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Names that are empty or only whitespace are rejected.
            if (txtStepName.Text.Trim()=="")
            {
                // Returning without setting DialogResult keeps a modal dialog open, so the user
                // can correct the name.
                MessageBox.Show("请输入自定义步骤名称！");
                return;
            }
            // Example: with captions "A" and "B", entering " B " trims to "B", sets find, and
            // shows the duplicate message instead of closing.
            bool find = false;
            for (int i = 0; i < CurSteps.Count; i++)
            {
                // The trimmed name is compared case-sensitively against existing captions.
                // CurSteps must be assigned before OK is pressed.
                if (CurSteps[i].Caption == txtStepName.Text.Trim())
                    find = true;
            }
            // Setting DialogResult to OK closes a modal dialog and makes ShowDialog return OK.
            // That happens only after both checks pass.
            if (find)
            {
                MessageBox.Show("该步骤名已经存在！");
                return;
            }
            else
                DialogResult = DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Closing a modal dialog this way returns Cancel.
            this.Close();
        }
        #region Windows Form Designer generated code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Layout and text come from the form's resources. Only the two buttons get event handlers
        /// here.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmAddStep));
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.txtStepName = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtDescription = new System.Windows.Forms.RichTextBox();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // txtStepName
            // 
            resources.ApplyResources(this.txtStepName, "txtStepName");
            this.txtStepName.Name = "txtStepName";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // txtDescription
            // 
            resources.ApplyResources(this.txtDescription, "txtDescription");
            this.txtDescription.Name = "txtDescription";
            // 
            // frmAddStep
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.txtDescription);
            this.Controls.Add(this.txtStepName);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Name = "frmAddStep";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
    /// <summary>
    /// This page hosts the problem's own output configuration UI. It is disabled until a problem is
    /// chosen.
    /// </summary>
    public class CSStep7 : CSStepBase
    {
        /// <summary>
        /// The group box holds panelOutput, which is the only host for the problem-supplied output
        /// control.
        /// </summary>
        private GroupBox grpOutPut;
        private Panel panelOutput;
        private System.ComponentModel.IContainer components = null;
        public CSStep7()
        {
            InitializeComponent();
        }
        /// <summary>
        /// If GetCustomOutputConfigUI returns null, the panel stays empty but the page is still
        /// enabled, because the enable step depends only on the problem being present.
        /// </summary>
        public override void RefreshControlState()
        {
            base.RefreshControlState();
            // The panel is cleared first so repeated refreshes do not stack several output UIs.
            panelOutput.Controls.Clear();
            if (AlgorithmSettings != null && AlgorithmSettings.SpatialOptimizationProblem != null)
            {
                AiCustomStepUI ctrl = AlgorithmSettings.SpatialOptimizationProblem.GetCustomOutputConfigUI();
                if (ctrl != null)
                {
                    panelOutput.Controls.Add(ctrl);
                    // The custom UI receives the same settings object this page holds.
                    ctrl.AlgorithmSettings = AlgorithmSettings;
                    ctrl.Dock = DockStyle.Fill;
                }
                Enabled = true;
            }
            else
            {
                Enabled =false;
            }
        }
        #region Component Designer generated code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CSStep7));
            this.grpOutPut = new System.Windows.Forms.GroupBox();
            this.panelOutput = new System.Windows.Forms.Panel();
            this.grpOutPut.SuspendLayout();
            this.SuspendLayout();
            resources.ApplyResources(this.grpOutPut, "grpOutPut");
            this.grpOutPut.Controls.Add(this.panelOutput);
            this.grpOutPut.Name = "grpOutPut";
            this.grpOutPut.TabStop = false;
            resources.ApplyResources(this.panelOutput, "panelOutput");
            this.panelOutput.Name = "panelOutput";
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpOutPut);
            this.Name = "CSStep7";
            this.grpOutPut.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
    /// <summary>
    /// This page binds population size and memory ratio to the settings and shows the derived
    /// memory size.
    /// </summary>
    public class CSStep4 : CSStepBase
    {
        private Label label1;
        private Label label2;
        /// <summary>
        /// The designer limits population to 64 through 100000 in steps of 50, with a default of
        /// 100.
        /// </summary>
        private NumericUpDown updPopSize;
        private Label label4;
        /// <summary>
        /// Read-only and bound to nothing. Its value comes only from the two ValueChanged handlers,
        /// so it is never written back to the settings.
        /// </summary>
        private NumericUpDown updMemorySize;
        /// <summary>
        /// Bound to MemoryAbRatio and shown with two decimal places.
        /// </summary>
        private NumericUpDown updMemoryRatio;
        private RichTextBox txtPopMemo;
        private Label label5;
        private System.ComponentModel.IContainer components = null;
        public CSStep4()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Clearing happens before the enable check, so a page left without a problem holds no
        /// binding to an earlier settings object.
        /// </summary>
        public override void RefreshControlState()
        {
            // Bindings are cleared before rebinding, because adding a second binding for the same
            // property throws on repeated refreshes.
            updPopSize.DataBindings.Clear();
            updMemoryRatio.DataBindings.Clear();
            base.RefreshControlState();
            if (AlgorithmSettings != null && AlgorithmSettings.SpatialOptimizationProblem != null)
            {
                Enabled = true;
                if (AlgorithmSettings.SpatialOptimizationProblem != null)
                {
                    Enabled = true;

                    // Binding loads the settings' current value into the control. If that value
                    // differs, ValueChanged fires and the memory size is recomputed.
                    updPopSize.DataBindings.Add("Value", AlgorithmSettings, "PopulationSize");
                    updMemoryRatio.DataBindings.Add("Value", AlgorithmSettings, "MemoryAbRatio");
                }
            }
            else
            {
                Enabled = false;
            }
        }
        #region Component Designer generated code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CSStep4));
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.updPopSize = new System.Windows.Forms.NumericUpDown();
            this.label4 = new System.Windows.Forms.Label();
            this.updMemorySize = new System.Windows.Forms.NumericUpDown();
            this.updMemoryRatio = new System.Windows.Forms.NumericUpDown();
            this.txtPopMemo = new System.Windows.Forms.RichTextBox();
            this.label5 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.updPopSize)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.updMemorySize)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.updMemoryRatio)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // updPopSize
            // 
            resources.ApplyResources(this.updPopSize, "updPopSize");
            this.updPopSize.Increment = new decimal(new int[] {
            50,
            0,
            0,
            0});
            this.updPopSize.Maximum = new decimal(new int[] {
            100000,
            0,
            0,
            0});
            this.updPopSize.Minimum = new decimal(new int[] {
            64,
            0,
            0,
            0});
            this.updPopSize.Name = "updPopSize";
            this.updPopSize.Value = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.updPopSize.ValueChanged += new System.EventHandler(this.updPopSize_ValueChanged);
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.ForeColor = System.Drawing.Color.Blue;
            this.label4.Name = "label4";
            // 
            // updMemorySize
            // 
            resources.ApplyResources(this.updMemorySize, "updMemorySize");
            this.updMemorySize.Maximum = new decimal(new int[] {
            100000,
            0,
            0,
            0});
            this.updMemorySize.Name = "updMemorySize";
            this.updMemorySize.ReadOnly = true;
            this.updMemorySize.Value = new decimal(new int[] {
            15,
            0,
            0,
            0});
            // 
            // updMemoryRatio
            // 
            this.updMemoryRatio.DecimalPlaces = 2;
            this.updMemoryRatio.Increment = new decimal(new int[] {
            5,
            0,
            0,
            131072});
            resources.ApplyResources(this.updMemoryRatio, "updMemoryRatio");
            this.updMemoryRatio.Maximum = new decimal(new int[] {
            5,
            0,
            0,
            65536});
            this.updMemoryRatio.Minimum = new decimal(new int[] {
            5,
            0,
            0,
            131072});
            this.updMemoryRatio.Name = "updMemoryRatio";
            this.updMemoryRatio.Value = new decimal(new int[] {
            15,
            0,
            0,
            131072});
            this.updMemoryRatio.ValueChanged += new System.EventHandler(this.updMemoryRatio_ValueChanged);
            // 
            // txtPopMemo
            // 
            resources.ApplyResources(this.txtPopMemo, "txtPopMemo");
            this.txtPopMemo.BackColor = System.Drawing.SystemColors.Info;
            this.txtPopMemo.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtPopMemo.ForeColor = System.Drawing.SystemColors.InfoText;
            this.txtPopMemo.Name = "txtPopMemo";
            this.txtPopMemo.ReadOnly = true;
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // CSStep4
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.label5);
            this.Controls.Add(this.updMemorySize);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.txtPopMemo);
            this.Controls.Add(this.updMemoryRatio);
            this.Controls.Add(this.updPopSize);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label1);
            this.Name = "CSStep4";
            this.Load += new System.EventHandler(this.CSStep4_Load);
            ((System.ComponentModel.ISupportInitialize)(this.updPopSize)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.updMemorySize)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.updMemoryRatio)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        /// <summary>
        /// Fills the read-only info box with fixed explanatory text when the page loads.
        /// </summary>
        private void CSStep4_Load(object sender, EventArgs e)
        {
            txtPopMemo.Text = TextString.PopulationInitializationDes;
        }

        private void updMemoryRatio_ValueChanged(object sender, EventArgs e)
        {
            // Memory size is ratio times population. With the defaults, 0.15 × 100 = 15.
            updMemorySize.Value = updMemoryRatio.Value * updPopSize.Value;
        }

        /// <summary>
        /// Uses the same product as the ratio handler, so a change to either input keeps the
        /// derived size current. Example: raising population to 150 at ratio 0.15 sets memory size
        /// to 22.5.
        /// </summary>
        private void updPopSize_ValueChanged(object sender, EventArgs e)
        {
            updMemorySize.Value = updMemoryRatio.Value * updPopSize.Value;
        }

        /// <summary>
        /// Overridden so that assigning null disables the page at once, without waiting for a
        /// refresh.
        /// </summary>
        public override AiAlgorithmSettings AlgorithmSettings
        {
            get
            {
                return base.AlgorithmSettings;
            }
            set
            {
                base.AlgorithmSettings = value;
                // Only disabling happens here; re-enabling is left to RefreshControlState.
                if (AlgorithmSettings == null)
                {
                    Enabled = false;
                }
            }
        }
    }
    /// <summary>
    /// This page loads problem models from plugin DLLs and ties the chosen one to the algorithm
    /// settings.
    /// </summary>
    public class CSStep1 : CSStepBase
    {
        /// <summary>
        /// A drop-down list of plugin captions. Item i always stands for m_Problems[i].
        /// </summary>
        private ComboBox cmbProblem;
        private RichTextBox txtProblemDes;
        private GroupBox groupBox1;
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Instances built from plugin types. RefreshControlState may replace an entry with the
        /// instance already held by the settings.
        /// </summary>
        private List<IOptimizationProblem> m_Problems = new List<IOptimizationProblem>();
        public CSStep1()
        {
            InitializeComponent();
        }

        #region Component Designer generated code
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CSStep1));
            this.cmbProblem = new System.Windows.Forms.ComboBox();
            this.txtProblemDes = new System.Windows.Forms.RichTextBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmbProblem
            // 
            resources.ApplyResources(this.cmbProblem, "cmbProblem");
            this.cmbProblem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbProblem.FormattingEnabled = true;
            this.cmbProblem.Name = "cmbProblem";
            this.cmbProblem.SelectedIndexChanged += new System.EventHandler(this.cmbProblem_SelectedIndexChanged);
            // 
            // txtProblemDes
            // 
            resources.ApplyResources(this.txtProblemDes, "txtProblemDes");
            this.txtProblemDes.BackColor = System.Drawing.SystemColors.Info;
            this.txtProblemDes.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtProblemDes.Name = "txtProblemDes";
            this.txtProblemDes.ReadOnly = true;
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.txtProblemDes);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // CSStep1
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.cmbProblem);
            this.Name = "CSStep1";
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
        /// <summary>
        /// 获取指定文件夹下的问题模型集
        /// </summary>
        /// <param name="nProblemsFolderName"></param>
        /// <returns></returns>
        public List<IOptimizationProblem> GetProblems(string nProblemsFolderName)
        {
            // Both lists are cleared first, so a second call replaces the earlier results instead
            // of appending to them.
            m_Problems.Clear();
            cmbProblem.Items.Clear();
            // Sorting stays off so that combo item i always names m_Problems[i]. Both lists are
            // filled together, and lookups by SelectedIndex rely on that.
            cmbProblem.Sorted = false;
            // A missing or unreadable folder yields an empty list rather than an exception.
            try
            {
                DirectoryInfo thedir = new DirectoryInfo(nProblemsFolderName);
                // Only DLLs directly in the folder are scanned, because GetFiles without a
                // SearchOption does not search subfolders.
                FileInfo[] dlls = thedir.GetFiles("*.dll");
                for (int i = 0; i < dlls.Length; i++)
                {
                    // A DLL that cannot be loaded is skipped so the remaining files are still
                    // scanned.
                    try
                    {
                        Assembly assem = Assembly.LoadFrom(dlls[i].FullName);
                        // GetTypes throws if any type in the library fails to load, and then the
                        // whole DLL is skipped by the catch below.
                        Type[] t = assem.GetTypes();
                        foreach (Type type in t)
                        {
                            try
                            {
                                // The interface is matched by simple name only. Types whose cast
                                // or parameterless construction fails are skipped by the inner
                                // catch.
                                Type inter = type.GetInterface("IOptimizationProblem");
                                if (inter != null)
                                {
                                    // CreateInstance needs a parameterless constructor. A type
                                    // without one throws, and the inner catch skips it.
                                    IOptimizationProblem cur = (IOptimizationProblem)Activator.CreateInstance(type);
                                    m_Problems.Add(cur);
                                    // Captions are not checked for duplicates. Two plugins with
                                    // the same caption appear twice and differ only by position.
                                    this.cmbProblem.Items.Add(cur.Caption);
                                }
                            }
                            catch { }
                        }
                    }
                    catch { }
                }
            }
            catch (Exception)
            {
            }
            // The returned list is the page's own field, so callers see later replacements made by
            // RefreshControlState.
            return m_Problems;
        }
        /// <summary>
        /// A stored problem is matched to a plugin entry by LibraryName and ClassName, not by
        /// reference. If nothing matches, the current selection and description are left as they
        /// were.
        /// </summary>
        public override void RefreshControlState()
        {
            base.RefreshControlState();
            if (AlgorithmSettings != null && AlgorithmSettings.SpatialOptimizationProblem != null)
            {
                //先看看列表中是否有
                for (int i = 0; i < cmbProblem.Items.Count; i++)
                {
                    // This indexes m_Problems by the combo's item count, which is safe only while
                    // both lists are filled in lockstep by GetProblems.
                    IOptimizationProblem op = m_Problems[i];
                    if (AlgorithmSettings.SpatialOptimizationProblem.LibraryName == op.LibraryName
                        && AlgorithmSettings.SpatialOptimizationProblem.ClassName == op.ClassName)
                    {
                        // Swapping in the settings' own instance makes the SelectedIndex change
                        // below reference-equal. The handler then keeps the configured problem
                        // instead of replacing it with a fresh one.
                        m_Problems[i] = AlgorithmSettings.SpatialOptimizationProblem;
                        txtProblemDes.Text = AlgorithmSettings.SpatialOptimizationProblem.Description;
                        // Assigning SelectedIndex raises the selection handler only when the index
                        // actually changes. Re-selecting the same index therefore skips the parent
                        // refresh.
                        cmbProblem.SelectedIndex = i;
                        break;
                    }
                }
            }
            else
            {
                // Setting -1 raises the selection handler, which also clears the settings'
                // problem.
                txtProblemDes.Text = "";
                cmbProblem.SelectedIndex = -1;
            }
        }

        /// <summary>
        /// Handles every selection change, including those set in code by RefreshControlState. Each
        /// call that gets this far ends by asking the parent form to refresh every page.
        /// </summary>
        private void cmbProblem_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // An index of -1 means nothing is selected. The settings then lose their problem,
                // and pages that check for a problem disable themselves on the next refresh.
                if (cmbProblem.SelectedIndex == -1)
                {
                    AlgorithmSettings.SpatialOptimizationProblem = null;
                    txtProblemDes.Text = "";
                }
                else
                {
                    // This is a reference comparison. Reselecting the instance already held leaves
                    // the settings and description untouched.
                    if (AlgorithmSettings.SpatialOptimizationProblem !=
                        m_Problems[cmbProblem.SelectedIndex])
                    {
                        // The settings take the very instance held in m_Problems, so the pages and
                        // the plugin list share one object.
                        AlgorithmSettings.SpatialOptimizationProblem = m_Problems[cmbProblem.SelectedIndex];
                        txtProblemDes.Text = m_Problems[cmbProblem.SelectedIndex].Description;
                    }
                }
                // Any exception here, including a null AlgorithmSettings, is swallowed, so the
                // selection change can fail silently.
                m_ParentForm.RefreshControlsState();
            }
            catch
            { }
        }
    }
}
