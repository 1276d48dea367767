/*
 * Hosts a three-step panel for choosing a multi-objective processor, one of its functions, and
 * that function's parameters for the current spatial optimization problem. Processors are found by
 * scanning DLLs in an Operators folder beside the assembly. Each one is initialised against the
 * problem and listed in the class tree, with its instance held in the node's Tag and in
 * m_MOOperators. Selecting a class node assigns that instance to the problem and fills the
 * function tree. Selecting a function node shows its parameters in the grid and stores the
 * function name on the processor. RefreshControlState reloads the list and reselects the processor
 * the problem already holds, or clears and disables the panel when there is no problem.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using ZENRATOR.Lib;
using ZENRATOR.Tool.Steps;
using AI.Core;
using AI.Core.AiParameterProperty;

namespace ZENRATOR.Tool.Steps
{
    /// <summary>
    /// Summary description for CSStepMO.
    /// </summary>
    public class CSStepMO : CSStepBase
    {
        private PropertyGrid gridParameters;
        private GroupBox groupBox1;
        private GroupBox groupBox2;
        private GroupBox groupBox3;
        private RichTextBox txtClassDes;
        private TreeView twClass;
        private RichTextBox txtFunctionDes;
        private TreeView twFunction;
        private ImageList imageList1;
        /// <summary>
        /// Maps "Library.Name" keys to the processor instance carried by the matching class node;
        /// RefreshControlState swaps in the problem's own instance here and in the Tag, so both
        /// point to the same object.
        /// </summary>
        Hashtable m_MOOperators = new Hashtable();
        String m_ToolDir = Application.StartupPath;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Operators are loaded once here and again on every RefreshControlState. The tool
        /// directory set below replaces the startup-path default.
        /// </summary>
        public CSStepMO()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // Location is the assembly's full file path, so only its directory is kept on the
            // following line.
            m_ToolDir = System.Reflection.Assembly.GetExecutingAssembly().Location;
            // Plug-ins are read from an Operators folder beside the executing assembly, not from
            // the working directory.
            m_ToolDir = Path.GetDirectoryName(m_ToolDir) + "\\" + "Operators" + "\\";
            LoadOperators();
        }

        private void LoadOperators()
        {
            try
            {
                // Every list, tree, grid and text is reset first, so a reload does not duplicate
                // nodes or leave the grid showing a processor from an earlier scan.
                m_MOOperators.Clear();
                this.twClass.Nodes.Clear();
                this.twFunction.Nodes.Clear();
                this.gridParameters.SelectedObject = null;
                this.txtClassDes.Text = "";
                this.txtFunctionDes.Text = "";
                // GetFiles throws when the folder is missing, and the catch then leaves both trees
                // empty.
                DirectoryInfo dir = new DirectoryInfo(m_ToolDir);
                FileInfo[] files = dir.GetFiles("*.dll");
                AiPluginHelper helper = new AiPluginHelper();
                for (int i = 0; i < files.Length; i++)
                {
                    Hashtable ops = helper.FindClasses(files[i].FullName, "AiMOProcessor");
                    // A DLL with no matching classes, or one for which the helper returns null,
                    // adds nothing.
                    if (ops == null || ops.Count <= 0) continue;
                    foreach (DictionaryEntry de in ops)
                    {
                        AiMOProcessor op = (AiMOProcessor)de.Value;
                        // A processor that fails to initialise is left out; the scan goes on.
                        try
                        {
                            // If AlgorithmSettings is null, this access throws inside the inner
                            // try, so every processor is skipped until a later reload.
                            op.InitialParameters(AlgorithmSettings.SpatialOptimizationProblem);
                        }
                        catch
                        {
                            continue;
                        }
                        // Keys are Library.Name; a duplicate takes the first one's place.
                        m_MOOperators[op.Library + "." + op.Name] = op;
                        // Text shows the caption, while Tag carries the instance that a class
                        // selection hands to the problem.
                        TreeNode tn = new TreeNode();
                        tn.Name = op.Name;
                        tn.Text = op.Caption;
                        tn.Tag = op;
                        this.twClass.Nodes.Add(tn);
                        // Image 0 in imageList1 is the class icon; function nodes use image 1.
                        tn.ImageIndex = 0;
                        tn.SelectedImageIndex = 0;
                        tn.StateImageIndex = 0;
                    }
                }
            }
            catch
            {
            }
        }

        public override void RefreshControlState()
        {
            base.RefreshControlState();
            // Both must be present, because loading initialises each processor against the problem
            // and selection writes back into it.
            if (AlgorithmSettings != null && AlgorithmSettings.SpatialOptimizationProblem != null)
            {
                // Reloading on each refresh builds fresh processor instances, each initialised
                // against the current problem.
                AiMOProcessor processor = AlgorithmSettings.SpatialOptimizationProblem.MultiObjectiveProcessor;
                // The reload empties twClass, so any earlier selection is lost and is restored
                // only by the matching loop below.
                LoadOperators();
                this.Enabled = true;
                // A processor the problem already holds (a loaded set-up) is shown as chosen, with
                // the problem's own instance, so its weights stay.
                foreach (TreeNode tn in this.twClass.Nodes)
                {
                    AiMOProcessor op = (AiMOProcessor)tn.Tag;
                    // The match uses the same Library and Name pair that forms the table key;
                    // break keeps only the first matching node.
                    if (processor != null && op.Library == processor.Library && op.Name == processor.Name)
                    {
                        // The Tag is replaced before SelectedNode is set because setting it fires
                        // twClass_AfterSelect, which reads the Tag and assigns it to the problem.
                        tn.Tag = processor;
                        m_MOOperators[op.Library + "." + op.Name] = processor;
                        this.twClass.SelectedNode = tn;
                        break;
                    }
                }
            }
            else
            {
                // With no problem to configure, the panel is emptied and disabled so no selection
                // handler can write into missing settings.
                m_MOOperators.Clear();
                this.twClass.Nodes.Clear();
                this.twFunction.Nodes.Clear();
                this.gridParameters.SelectedObject = null;
                this.txtClassDes.Text = "";
                this.txtFunctionDes.Text = "";
                this.Enabled = false;
            }
        }

        private void groupBox1_Enter(object sender, System.EventArgs e)
        {
        }

        private void twClass_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // The function tree, grid and both descriptions belong to the previous processor, so
            // they are cleared before the new one fills them.
            this.twFunction.Nodes.Clear();
            this.gridParameters.SelectedObject = null;
            this.txtFunctionDes.Text = "";
            this.txtClassDes.Text = "";
            // Cleared first so that a failed cast or a null Tag leaves the problem with no
            // processor rather than the previous one.
            AlgorithmSettings.SpatialOptimizationProblem.MultiObjectiveProcessor = null;
            try
            {
                if (this.twClass.SelectedNode != null)
                {
                    AiMOProcessor op = (AiMOProcessor)this.twClass.SelectedNode.Tag;
                    // The node's own instance is assigned, the same object held in m_MOOperators;
                    // no copy is made.
                    AlgorithmSettings.SpatialOptimizationProblem.MultiObjectiveProcessor = (AiMOProcessor)op;
                    this.txtClassDes.Text = op.Description;
                    // Nodes are added in the Hashtable's enumeration order, so "first" below means
                    // first in that order, not first declared.
                    foreach (DictionaryEntry de in op.FunctionNames)
                    {
                        AiFuntionInfo finfo = (AiFuntionInfo)de.Value;
                        TreeNode tn = new TreeNode();
                        tn.Name = finfo.Name;
                        tn.Text = finfo.Caption;
                        tn.Tag = finfo;
                        this.twFunction.Nodes.Add(tn);
                        tn.SelectedImageIndex = 1;
                        tn.ImageIndex = 1;
                        tn.StateImageIndex = 1;
                    }
                    // The processor's own function (one loaded with a set-up) is shown as chosen,
                    // else the first one.
                    this.twFunction.SelectedNode = this.twFunction.Nodes[op.MethodName];
                    if (this.twFunction.Nodes.Count > 0 && this.twFunction.SelectedNode == null)
                    {
                        this.twFunction.SelectedNode = this.twFunction.Nodes[0];
                    }
                }
            }
            catch
            {
            }
        }

        private void twFunction_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Cleared first so that a failing cast or lookup leaves an empty grid rather than the
            // previous function's parameters.
            this.gridParameters.SelectedObject = null;
            this.txtFunctionDes.Text = "";
            try
            {
                if (this.twFunction.SelectedNode != null)
                {
                    // The grid edits AiParameter objects taken from this function's Parameters
                    // table, through the property wrappers built below.
                    AiFuntionInfo finfo = (AiFuntionInfo)this.twFunction.SelectedNode.Tag;
                    // Type 0 files these parameters under the operator-parameters category.
                    this.gridParameters.SelectedObject = GenerateParametersProperty(finfo.Parameters, 0);
                    this.txtFunctionDes.Text = finfo.Description;
                    // Relies on twClass_AfterSelect having set the processor. With none set this
                    // throws, and the catch leaves the grid filled but the method name unset.
                    AlgorithmSettings.SpatialOptimizationProblem.MultiObjectiveProcessor.MethodName = finfo.Name;
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Wraps every AiParameter in nParameters as one grid property. nParaType 1 selects the
        /// function-parameters category and any other value the operator one. An empty table yields
        /// an empty collection.
        /// </summary>
        private AiOperatorParameters GenerateParametersProperty(Hashtable nParameters, int nParaType)
        {

            // Any nParaType other than 1 falls to the operator category, so the 0 passed by
            // twFunction_AfterSelect lands here.
            String strCategory = TextString.OperatorParameters;
            if (nParaType == 1)
                strCategory = TextString.FunctionParameters;
            AiOperatorParameters parameters = new AiOperatorParameters();
            foreach (DictionaryEntry de in nParameters)
            {
                AiParameter parameter = (AiParameter)de.Value;
                AiParameterProperty property = new AiParameterProperty(parameter, strCategory);
                parameters.Add(property);
            }
            return parameters;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components owns imageList1, so disposing it releases the tree icons; base disposal
            // then handles the child controls.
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CSStepMO));
            this.gridParameters = new System.Windows.Forms.PropertyGrid();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.txtClassDes = new System.Windows.Forms.RichTextBox();
            this.twClass = new System.Windows.Forms.TreeView();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.txtFunctionDes = new System.Windows.Forms.RichTextBox();
            this.twFunction = new System.Windows.Forms.TreeView();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.SuspendLayout();
            // 
            // gridParameters
            // 
            this.gridParameters.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridParameters.Location = new System.Drawing.Point(3, 17);
            this.gridParameters.Name = "gridParameters";
            this.gridParameters.Size = new System.Drawing.Size(224, 339);
            this.gridParameters.TabIndex = 1;
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.groupBox1.Controls.Add(this.txtClassDes);
            this.groupBox1.Controls.Add(this.twClass);
            this.groupBox1.Location = new System.Drawing.Point(6, 7);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(212, 160);
            this.groupBox1.TabIndex = 6;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "1:Select a processor";
            this.groupBox1.Enter += new System.EventHandler(this.groupBox1_Enter);
            // 
            // txtClassDes
            // 
            this.txtClassDes.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtClassDes.BackColor = System.Drawing.SystemColors.Control;
            this.txtClassDes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtClassDes.Location = new System.Drawing.Point(6, 89);
            this.txtClassDes.Name = "txtClassDes";
            this.txtClassDes.Size = new System.Drawing.Size(200, 65);
            this.txtClassDes.TabIndex = 1;
            this.txtClassDes.Text = "";
            // 
            // twClass
            // 
            this.twClass.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.twClass.ImageIndex = 0;
            this.twClass.ImageList = this.imageList1;
            this.twClass.Indent = 5;
            this.twClass.Location = new System.Drawing.Point(6, 17);
            this.twClass.Name = "twClass";
            this.twClass.SelectedImageIndex = 0;
            this.twClass.Size = new System.Drawing.Size(199, 66);
            this.twClass.TabIndex = 0;
            this.twClass.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.twClass_AfterSelect);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "class.png");
            this.imageList1.Images.SetKeyName(1, "function.png");
            // 
            // groupBox2
            // 
            this.groupBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.groupBox2.Controls.Add(this.txtFunctionDes);
            this.groupBox2.Controls.Add(this.twFunction);
            this.groupBox2.Location = new System.Drawing.Point(6, 173);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(212, 195);
            this.groupBox2.TabIndex = 7;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "2:Select a function";
            // 
            // txtFunctionDes
            // 
            this.txtFunctionDes.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFunctionDes.BackColor = System.Drawing.SystemColors.Control;
            this.txtFunctionDes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtFunctionDes.Location = new System.Drawing.Point(6, 123);
            this.txtFunctionDes.Name = "txtFunctionDes";
            this.txtFunctionDes.Size = new System.Drawing.Size(200, 66);
            this.txtFunctionDes.TabIndex = 1;
            this.txtFunctionDes.Text = "";
            // 
            // twFunction
            // 
            this.twFunction.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.twFunction.ImageIndex = 1;
            this.twFunction.ImageList = this.imageList1;
            this.twFunction.Indent = 5;
            this.twFunction.Location = new System.Drawing.Point(6, 20);
            this.twFunction.Name = "twFunction";
            this.twFunction.SelectedImageIndex = 1;
            this.twFunction.Size = new System.Drawing.Size(200, 96);
            this.twFunction.TabIndex = 0;
            this.twFunction.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.twFunction_AfterSelect);
            // 
            // groupBox3
            // 
            this.groupBox3.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox3.Controls.Add(this.gridParameters);
            this.groupBox3.Location = new System.Drawing.Point(224, 7);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(230, 359);
            this.groupBox3.TabIndex = 8;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "3:Set the parameters";
            //
            // CSStepMO
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Name = "CSStepMO";
            this.Size = new System.Drawing.Size(460, 375);
            this.groupBox1.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.groupBox3.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
