/*
 * Edits the ordered operator steps of the base class's algorithm settings. For each step it picks
 * an operator class, one of that class's functions and, when the operator allows it, a custom
 * antibody function. Operators come from two places: plugin DLLs in an Operators folder beside the
 * executing assembly, sorted at construction into one table per type, and the current problem's
 * assembly, read on each RefreshControlState. Selecting a tree node fills the class combo, a class
 * fills the function combo, and a function or antibody function fills a property grid; each
 * handler writes its choice into the selected AiStepInfo.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Collections;
using System.IO;
using System.Reflection;
using AI.Core;

namespace ZENRATOR.Tool.Steps
{
    public partial class CSStep5 : CSStepBase
    {
        #region For Plugins

        /// <summary>
        /// One table per operator type, filled by LoadOperators from plugin DLLs and keyed
        /// "Library.Name", with an IOperator as each value. The class combo's item positions follow
        /// each table's Hashtable enumeration order, so a table must not change between filling the
        /// combo and reading its index back.
        /// </summary>
        Hashtable m_ReSelectOperators = new Hashtable();
        Hashtable m_EvaluationOperators = new Hashtable();
        Hashtable m_MutationOperators = new Hashtable();
        Hashtable m_SelectionOperators = new Hashtable();
        Hashtable m_CloneOperators = new Hashtable();
        Hashtable m_PopulationRegenerationOperators = new Hashtable();
        Hashtable m_CustomOperators = new Hashtable();
        /// <summary>
        /// All IOperator classes found in the assembly of the current spatial optimization problem,
        /// of every type and with no AlgorithmIdentifier check; replaced on each
        /// RefreshControlState.
        /// </summary>
        Hashtable m_ProblemOperators = new Hashtable();
        /// <summary>
        /// The entries of m_ProblemOperators whose type matches the selected step, rebuilt on each
        /// tree selection. In the class combo they follow the plugin entries of that type, so their
        /// combo positions are offset by the plugin table's count.
        /// </summary>
        Hashtable m_CurLoadedProblemOperators = new Hashtable();
        /// <summary>
        /// Overwritten in the constructor with the Operators folder path, which ends in a
        /// backslash.
        /// </summary>
        string m_ToolDir = Application.StartupPath ?? "";

        #endregion
          
        #region UI

        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Button btnDown;
        private System.Windows.Forms.Button btnUp;
        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.PropertyGrid gridParameters;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.ComboBox cmbFunctionName;
        private System.Windows.Forms.ComboBox cmbClassName;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.RichTextBox txtStepDes;
        private System.Windows.Forms.TreeView lstSteps;
        private System.Windows.Forms.TextBox txtMethodCaption;
        private System.Windows.Forms.ComboBox cmbAntibodyFunctionName;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TabControl tabMain;
        private System.Windows.Forms.TabPage tabOperatorParas;
        private System.Windows.Forms.TabPage tabAntibodyParas;
        private System.Windows.Forms.PropertyGrid gridAntibodyParas;

        #endregion

        public CSStep5()
        {
            InitializeComponent();
            
            // Location is the full path of the assembly file, so its directory, not the file
            // itself, is the base of the plugin folder.
            m_ToolDir = System.Reflection.Assembly.GetExecutingAssembly().Location;
            m_ToolDir = Path.GetDirectoryName(m_ToolDir) + @"\Operators\";
            
            // Runs once per control; later refreshes reload only the problem operators, not the
            // plugin tables.
            LoadOperators();
        }     

        #region Plugins
        /// <summary>
        /// Scans every DLL in the plugin folder for IOperator classes and files those tagged
        /// "AIS.ZENRATOR" by operator type. Any exception, including the one for a missing folder,
        /// ends the scan silently, so the tables keep whatever was added before it. With a missing
        /// folder all tables stay empty and the default steps get no operator.
        /// </summary>
        private void LoadOperators()
        {            
            try
            {
                // m_ProblemOperators and m_CurLoadedProblemOperators are left alone here;
                // RefreshControlState and the tree selection own them.
                m_ReSelectOperators.Clear();
                m_EvaluationOperators.Clear();
                m_MutationOperators.Clear();
                m_SelectionOperators.Clear();
                m_CloneOperators.Clear();
                m_PopulationRegenerationOperators.Clear();
                m_CustomOperators.Clear();
               
                DirectoryInfo Operator_Path = new DirectoryInfo(m_ToolDir);
                FileInfo[] Files;
                Files = Operator_Path.GetFiles("*.dll");
                AiPluginHelper tmHelper = new AiPluginHelper();
                for (int i = 0; i < Files.Length; i++)
                {                   
                    // The helper returns a table of IOperator instances for the classes it finds
                    // in that file; a null or empty result skips the file.
                    Hashtable tmOperators = tmHelper.FindClasses(Files[i].FullName, "IOperator");
                    if (tmOperators != null && tmOperators.Count > 0)
                    {
                        foreach (DictionaryEntry DE in tmOperators)
                        {
                            IOperator rtnOperator = (IOperator)DE.Value;                           
                            // Operators written for other algorithm identifiers are ignored, and a
                            // type not named in the switch below is dropped.
                            if (rtnOperator.AlgorithmIdentifier == "AIS.ZENRATOR")
                            {
                                switch (rtnOperator.OperatorType)
                                {
                                    case OperatorType.Selection:
                                        // Operators are keyed by "Library.Name"; a second operator
                                        // with the same key takes the first one's place.
                                        m_SelectionOperators[rtnOperator.Library + "." + rtnOperator.Name] = rtnOperator;
                                        break;
                                    case OperatorType.Cloning:
                                        m_CloneOperators[rtnOperator.Library + "." + rtnOperator.Name] = rtnOperator;
                                        break;
                                    case OperatorType.Mutation:
                                        m_MutationOperators[rtnOperator.Library + "." + rtnOperator.Name] = rtnOperator;
                                        break;
                                    case OperatorType.Evaluation:
                                        m_EvaluationOperators[rtnOperator.Library + "." + rtnOperator.Name] = rtnOperator;
                                        break;
                                    case OperatorType.ReSelection:
                                        m_ReSelectOperators[rtnOperator.Library + "." + rtnOperator.Name] = rtnOperator;
                                        break;
                                    case OperatorType.PopulationRegeneration:
                                        m_PopulationRegenerationOperators[rtnOperator.Library + "." + rtnOperator.Name] = rtnOperator;
                                        break;
                                    case OperatorType.Custom:
                                        m_CustomOperators[rtnOperator.Library + "." + rtnOperator.Name] = rtnOperator;
                                        break;
                                }
                            }
                        }
                    }
                }
            }
            catch
            { }
        }

        #endregion

        /// <summary>
        /// Refresh UI state
        /// </summary>
        public override void RefreshControlState()
        {
            // Both problem tables are emptied before the base refresh, so when no problem is set,
            // no operators from an earlier problem remain.
            m_ProblemOperators.Clear();
            m_CurLoadedProblemOperators.Clear();
            this.cmbAntibodyFunctionName.Items.Clear(); //取消选中状态
            // "<Null>" is re-added as the first antibody item on every refresh; choosing it clears
            // an operator's custom antibody function in
            // cmbAntibodyFunctionName_SelectedIndexChanged.
            this.cmbAntibodyFunctionName.Items.Add("<Null>");
            base.RefreshControlState();
            if (this.AlgorithmSettings != null && AlgorithmSettings.SpatialOptimizationProblem != null)
            {
                // The problem's operators are looked up in the assembly file that defines the
                // problem's runtime type.
                string m_SpatialOptimizeProblemFilePath = System.Reflection.Assembly.GetAssembly(AlgorithmSettings.SpatialOptimizationProblem.GetType()).Location;
                AiPluginHelper tmHelper = new AiPluginHelper();
                m_ProblemOperators = tmHelper.FindClasses(m_SpatialOptimizeProblemFilePath, "IOperator");
                // The tree is rebuilt only after m_ProblemOperators is filled, because selecting a
                // node filters that table by the step's type.
                ShowStepToList();
                if (AlgorithmSettings.SpatialOptimizationProblem.CustomOperators != null)
                {
                    foreach (DictionaryEntry DE in AlgorithmSettings.SpatialOptimizationProblem.CustomOperators)
                    {
                        AiFuntionInfo fRegInfo = (AiFuntionInfo)DE.Value;
                        // Antibody captions are appended in the enumeration order of the problem's
                        // CustomOperators. The antibody handler matches them back by caption, so
                        // with duplicate captions the first match wins.
                        this.cmbAntibodyFunctionName.Items.Add(fRegInfo.Caption);
                    }
                }
                this.Enabled = true;
            }
            else
            {
                // With no settings or no problem the whole control is disabled; the tree is not
                // rebuilt and keeps its last nodes.
                this.Enabled = false;
            }
        }

        #region Steps
        /// <summary>
        /// Rebuilds the tree with one node per step in list order, so node position i matches
        /// OperateSteps[i]; the up and down buttons rely on this.
        /// </summary>
        private void ShowStepToList()
        {
            this.lstSteps.Nodes.Clear();

            // An empty step list is replaced with the six default steps before any node is built.
            if (AlgorithmSettings.OperateSteps.Count == 0)
            { LoadDefaultSteps(); }

            for (int i = 0; i < AlgorithmSettings.OperateSteps.Count; i++)
            {
                AiStepInfo stepInfo = AlgorithmSettings.OperateSteps[i];

                TreeNode tmNode = new TreeNode();
                tmNode.Text = stepInfo.Caption;
                // The node carries the step object itself, so every handler that edits the Tag's
                // step edits the same entry in AlgorithmSettings.OperateSteps.
                tmNode.Tag = stepInfo;
                this.lstSteps.Nodes.Add(tmNode);
                // Index 0 is the image keyed "setting.png" in imageList1.
                tmNode.ImageIndex = 0;
            }
        }

        /// <summary>
        /// Builds six fixed steps with Order 1 to 6: Selection, Cloning, Mutation, Evaluation,
        /// ReSelection and PopulationRegeneration. It then replaces OperateSteps with them. Name
        /// and Caption come from the same text resource.
        /// </summary>
        private void LoadDefaultSteps()
        {
            List<AiStepInfo> newOperate = new List<AiStepInfo>();

            AiStepInfo Step1 = new AiStepInfo();
            AiStepInfo Step2 = new AiStepInfo();
            AiStepInfo Step3 = new AiStepInfo();
            AiStepInfo Step4 = new AiStepInfo();
            AiStepInfo Step5 = new AiStepInfo();
            AiStepInfo Step6 = new AiStepInfo();
            //Name for index
            Step1.Name = TextString.OperateStep1;
            Step2.Name = TextString.OperateStep2;
            Step3.Name = TextString.OperateStep3;
            Step4.Name = TextString.OperateStep4;
            Step5.Name = TextString.OperateStep5;
            Step6.Name = TextString.OperateStep6;

            //Caption
            Step1.Caption = TextString.OperateStep1;
            Step2.Caption = TextString.OperateStep2;
            Step3.Caption = TextString.OperateStep3;
            Step4.Caption = TextString.OperateStep4;
            Step5.Caption = TextString.OperateStep5;
            Step6.Caption = TextString.OperateStep6;

            //Description
            Step1.Description = TextString.OperateStepDes1;
            Step2.Description = TextString.OperateStepDes2;
            Step3.Description = TextString.OperateStepDes3;
            Step4.Description = TextString.OperateStepDes4;
            Step5.Description = TextString.OperateStepDes5;
            Step6.Description = TextString.OperateStepDes6;

            //Operator type
            Step1.OperatorType = OperatorType.Selection;
            Step2.OperatorType = OperatorType.Cloning;
            Step3.OperatorType = OperatorType.Mutation;
            Step4.OperatorType = OperatorType.Evaluation;
            Step5.OperatorType = OperatorType.ReSelection;
            Step6.OperatorType = OperatorType.PopulationRegeneration;

            Step1.Order = 1;
            // The default operator is the first entry in Hashtable enumeration order, which need
            // not match DLL or load order. A type with no plugin leaves the step's OperatorInfo
            // unassigned.
            if (m_SelectionOperators.Count > 0)
            {
                Step1.OperatorInfo = Get_Operator(m_SelectionOperators, 0);
            }
            Step2.Order = 2;
            if (m_CloneOperators.Count > 0)
            {
                Step2.OperatorInfo = Get_Operator(m_CloneOperators, 0);
            }
            Step3.Order = 3;
            if (m_MutationOperators.Count > 0)
            {
                Step3.OperatorInfo = Get_Operator(m_MutationOperators, 0);
            }
            Step4.Order = 4;
            if (m_EvaluationOperators.Count > 0)
            {
                Step4.OperatorInfo = Get_Operator(m_EvaluationOperators, 0);
            }
            Step5.Order = 5;
            if (m_ReSelectOperators.Count > 0)
            {
                Step5.OperatorInfo = Get_Operator(m_ReSelectOperators, 0);
            }
            Step6.Order = 6;
            if (m_PopulationRegenerationOperators.Count > 0)
            {
                Step6.OperatorInfo = Get_Operator(m_PopulationRegenerationOperators, 0);
            }
            newOperate.Add(Step1);
            newOperate.Add(Step2);
            newOperate.Add(Step3);
            newOperate.Add(Step4);
            newOperate.Add(Step5);
            newOperate.Add(Step6);
            AlgorithmSettings.OperateSteps = newOperate;
        }

        /// <summary>
        /// Rewrites OperateSteps as a new list in tree order and renumbers Order from 1; for
        /// example, nodes A, B, C give A=1, B=2, C=3. Because the tree is the source, it must
        /// already show the wanted order. If an exception occurs, such as a node Tag that is not an
        /// AiStepInfo, the old list stays assigned.
        /// </summary>
        private void ResetOperatorOrders()
        {
            try
            {
                List<AiStepInfo> newOperate = new List<AiStepInfo>();
                for (int i = 0; i < this.lstSteps.Nodes.Count; i++)
                {
                    AiStepInfo tmI = (AiStepInfo)this.lstSteps.Nodes[i].Tag;
                    tmI.Order = i + 1;
                    newOperate.Add(tmI);
                }
                this.AlgorithmSettings.OperateSteps = newOperate;
            }
            catch
            { }
        }

        /// <summary>
        /// Returns a new table holding only the operators of the given type, keyed "Library.Name"
        /// like the plugin tables.
        /// </summary>
        private Hashtable Find_Operators(Hashtable nOperators, OperatorType nOperateOperator)
        {
            Hashtable rtnOperators = new Hashtable();
            foreach (DictionaryEntry de in nOperators)
            {
                IOperator method = (IOperator)de.Value;
                if (method.OperatorType == nOperateOperator)
                {
                    // Hashtable.Add throws ArgumentException on a repeated key. There is no catch
                    // here, so the exception reaches the caller's try block.
                    rtnOperators.Add(method.Library + "." + method.Name, de.Value);
                }
            }
            return rtnOperators;
        }

        /// <summary>
        /// Returns the value at position nIndex in the table's enumeration order, or null when
        /// nIndex is negative or not less than Count. For example, with three entries, index 2
        /// gives the third entry and index 3 gives null. Positions match combo items only because
        /// both come from enumerating the same unchanged table.
        /// </summary>
        private IOperator Get_Operator(Hashtable nOperators, int nIndex)
        {
            IOperator method = null;
            try
            {
                int tmidx = 0;
                foreach (DictionaryEntry de in nOperators)
                {
                    if (nIndex == tmidx)
                    {
                        method = (IOperator)de.Value;
                        break;
                    }
                    tmidx++;
                }
            }
            catch
            { }
            return method;
        }

        /// <summary>
        /// Returns the enumeration position of the key "nLibarary.nClass", or -1 if absent. Null
        /// parts concatenate as empty strings, so a step without an operator searches for ".".
        /// </summary>
        private int Find_OperatorIndex(Hashtable nOperators, string nLibarary, string nClass)
        {
            int rtnV = -1;
            try
            {
                int tmidx = 0;
                string tmstr = nLibarary + "." + nClass;
                foreach (DictionaryEntry de in nOperators)
                {
                    if (de.Key.ToString() == tmstr)
                    {
                        rtnV = tmidx;
                        break;
                    }
                    tmidx++;
                }
            }
            catch
            { }
            return rtnV;
        }

        /// <summary>
        /// Resets the editor and reloads it for the newly selected step. The class combo gets the
        /// plugin operators of the step's type, then the matching problem operators, and the step's
        /// saved operator is selected. Setting SelectedIndex raises
        /// cmbClassName_SelectedIndexChanged, which fills the function combo and the grids. All
        /// exceptions are swallowed, so a failure partway can leave the editor half filled.
        /// </summary>
        private void lstSteps_AfterSelect(object sender, TreeViewEventArgs e)
        {
            try
            {
                this.cmbClassName.Items.Clear();
                this.m_CurLoadedProblemOperators.Clear();
                this.txtMethodCaption.Text = "";
                this.txtMethodCaption.Tag = null;
                this.cmbFunctionName.Tag = null;
                this.cmbFunctionName.Items.Clear();
                // "<Default>" is item 0 of the function combo; the function handler treats index 0
                // as the default function with an empty name.
                this.cmbFunctionName.Items.Add("<Default>");
                this.cmbAntibodyFunctionName.SelectedIndex = -1; //取消选中状态
                // The antibody tab stays hidden and its combo disabled until the class handler
                // meets an operator that allows a custom antibody function.
                this.tabMain.TabPages.Remove(tabAntibodyParas);
                this.gridAntibodyParas.SelectedObject = null;
                this.cmbAntibodyFunctionName.Enabled = false;

                if (this.lstSteps.SelectedNode != null)
                {
                    AiStepInfo step = (AiStepInfo)this.lstSteps.SelectedNode.Tag;
                    this.txtStepDes.Text = step.Description;

                    // Reordering and deletion are offered only for Custom steps; the buttons stay
                    // disabled for built-in steps.
                    this.btnDelete.Enabled = false;
                    this.btnDown.Enabled = false;
                    this.btnUp.Enabled = false;
                    // This must be filled before the class combo is selected, since the class
                    // handler maps combo items past the plugin entries into this table.
                    m_CurLoadedProblemOperators = Find_Operators(m_ProblemOperators, step.OperatorType);

                    if (step.OperatorType == OperatorType.Custom)
                    {
                        this.btnUp.Enabled = true;
                        this.btnDown.Enabled = true;
                        this.btnDelete.Enabled = true;
                    }

                    Hashtable operators = new Hashtable();
                    switch (step.OperatorType)
                    {
                        case OperatorType.Selection:
                            operators = m_SelectionOperators;
                            break;
                        case OperatorType.Cloning:
                            operators = m_CloneOperators;
                            break;
                        case OperatorType.Mutation:
                            operators = m_MutationOperators;
                            break;
                        case OperatorType.Evaluation:
                            operators = m_EvaluationOperators;
                            break;
                        case OperatorType.ReSelection:
                            operators = m_ReSelectOperators;
                            break;
                        case OperatorType.PopulationRegeneration:
                            operators = m_PopulationRegenerationOperators;
                            break;
                        case OperatorType.Custom:
                            operators = m_CustomOperators;
                            break;
                    }

                    // Plugin captions come first and problem captions after them; this order is
                    // what the index offset relies on when the combo is read back.
                    foreach (DictionaryEntry DE in operators)
                    {
                        IOperator fRegInfo = (IOperator)DE.Value;
                        this.cmbClassName.Items.Add(fRegInfo.Caption);
                    }

                    foreach (DictionaryEntry DE in m_CurLoadedProblemOperators)
                    {
                        IOperator fRegInfo = (IOperator)DE.Value;
                        this.cmbClassName.Items.Add(fRegInfo.Caption);
                    }

                    #region FindOperator
                    // A step just added has no operator yet and falls back below.
                    int operatorIndex = Find_OperatorIndex(operators, step.OperatorInfo?.Library, step.OperatorInfo?.Name);
                    if (operatorIndex > -1)
                    {
                        this.cmbClassName.SelectedIndex = operatorIndex;
                    }
                    else
                    {
                        operatorIndex = Find_OperatorIndex(m_CurLoadedProblemOperators, step.OperatorInfo?.Library, step.OperatorInfo?.Name);
                        if (operatorIndex > -1)
                        {
                            // Problem entries sit after the plugin entries; for example, with 3
                            // plugin operators, a problem operator at position 1 is combo item 4.
                            this.cmbClassName.SelectedIndex = operators.Count + operatorIndex;
                        }
                        else
                        {
                            // When the saved operator is in neither list, the step falls back to
                            // the first plugin operator of its type, shown as chosen. That is null
                            // if no plugin of the type was loaded.
                            step.OperatorInfo = Get_Operator(operators, 0);
                            if (step.OperatorInfo != null)
                            {
                                this.cmbClassName.SelectedIndex = 0;
                            }
                        }
                    }
                    #endregion

                    // Runs after the class handler has enabled the antibody combo. Setting Text on
                    // a drop-down list selects the item with that caption, which raises the
                    // antibody handler.
                    if (step.OperatorInfo != null && step.OperatorInfo.UseCustomAntibodyOperator)
                    {
                        this.cmbAntibodyFunctionName.Text = step.OperatorInfo.CustomAntibodyOperator.Caption;
                    }
                }
                else
                {
                    // With nothing selected, all four buttons are disabled, Add included.
                    this.txtStepDes.Text = "";
                    this.btnAdd.Enabled = false;
                    this.btnDelete.Enabled = false;
                    this.btnDown.Enabled = false;
                    this.btnUp.Enabled = false;
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Only Custom steps are removed, from both the settings list and the tree; for other steps
        /// the click only renumbers the list.
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            AiStepInfo step = (AiStepInfo)this.lstSteps.SelectedNode.Tag;
            //delete method
            if (step.OperatorType == OperatorType.Custom)
            {
                // Removes the same object the node carries, because the Tag and the list entry are
                // one instance.
                this.AlgorithmSettings.OperateSteps.Remove(step);
                this.lstSteps.Nodes.Remove(this.lstSteps.SelectedNode);
            }
            ResetOperatorOrders();
        }

        /// <summary>
        /// Moves a Custom step one place up by swapping the steps held by two nodes rather than
        /// moving the nodes, then mirrors the swap in OperateSteps at the same indexes.
        /// </summary>
        private void btnUp_Click(object sender, EventArgs e)
        {
            AiStepInfo step = (AiStepInfo)this.lstSteps.SelectedNode.Tag;
            int index = this.lstSteps.SelectedNode.Index;
            if (step.OperatorType == OperatorType.Custom)
            {
                System.Windows.Forms.TreeNode upNode = this.lstSteps.SelectedNode.PrevNode;
                System.Windows.Forms.TreeNode currentNode = this.lstSteps.SelectedNode;
                if (upNode != null)
                {
                    AiStepInfo upStep = (AiStepInfo)upNode.Tag;
                    // A Custom step cannot move above a Selection step, so with the default list
                    // it stays below the first step.
                    if (upStep.OperatorType != OperatorType.Selection)
                    {
                        upNode.Tag = step;
                        currentNode.Tag = upStep;
                        upNode.Text = step.Caption;
                        currentNode.Text = upStep.Caption;
                        // Selecting the other node raises lstSteps_AfterSelect, so the editor
                        // follows the moved step.
                        this.lstSteps.SelectedNode = upNode;
                        // Tree index and list index are taken to be equal, as ShowStepToList
                        // builds them; ResetOperatorOrders then rebuilds the list from the tree in
                        // any case.
                        this.AlgorithmSettings.OperateSteps[index] = upStep;
                        this.AlgorithmSettings.OperateSteps[index - 1] = step;
                    }
                }
                ResetOperatorOrders();
            }
        }

        /// <summary>
        /// Moves a Custom step one place down with the same Tag and Text swap. Unlike btnUp_Click,
        /// the neighbour's type is not checked, and on the last node nothing moves.
        /// </summary>
        private void btnDown_Click(object sender, EventArgs e)
        {
            AiStepInfo step = (AiStepInfo)this.lstSteps.SelectedNode.Tag;
            int index = this.lstSteps.SelectedNode.Index;
            if (step.OperatorType == OperatorType.Custom)
            {
                System.Windows.Forms.TreeNode downNode = this.lstSteps.SelectedNode.NextNode;
                System.Windows.Forms.TreeNode currentNode = this.lstSteps.SelectedNode;
                if (downNode != null)
                {
                    AiStepInfo upStep = (AiStepInfo)downNode.Tag;
                    downNode.Tag = step;
                    currentNode.Tag = upStep;
                    downNode.Text = step.Caption;
                    currentNode.Text = upStep.Caption;
                    this.lstSteps.SelectedNode = downNode;
                    this.AlgorithmSettings.OperateSteps[index] = upStep;
                    this.AlgorithmSettings.OperateSteps[index + 1] = step;
                }
            }
            ResetOperatorOrders();
        }

        /// <summary>
        /// Asks frmAddStep for a name and description, then inserts a new Custom step at index 1,
        /// right after the first step. It renumbers every Order before rebuilding the tree. The new
        /// step has no operator, so selecting it later falls back to the first custom plugin
        /// operator.
        /// </summary>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            frmAddStep newStep = new frmAddStep();
            newStep.CurSteps = this.AlgorithmSettings.OperateSteps;
            DialogResult result = newStep.ShowDialog();
            if (result == System.Windows.Forms.DialogResult.OK)
            {
                AiStepInfo step = new AiStepInfo();
                step.Name = newStep.txtStepName.Text.Trim();
                step.Caption = newStep.txtStepName.Text.Trim();
                step.Description = newStep.txtDescription.Text;
                // Order 2 matches the insert position, and the loop below renumbers all steps
                // anyway; for example, the old steps 2 to 6 become 3 to 7.
                step.Order = 2;
                step.OperatorType = OperatorType.Custom;
                this.AlgorithmSettings.OperateSteps.Insert(1, step);

                for (int i = 0; i < this.AlgorithmSettings.OperateSteps.Count; i++)
                {
                    this.AlgorithmSettings.OperateSteps[i].Order = i + 1;
                }
                // The tree is rebuilt from the new list so node positions match OperateSteps
                // again.
                ShowStepToList();
            }
            // Also runs after Cancel; it rewrites the list from the unchanged tree, so the order
            // stays the same.
            ResetOperatorOrders();
        }

        /// <summary>
        /// Selects the first step once the control loads, which raises lstSteps_AfterSelect. If
        /// RefreshControlState has not yet built the tree, no node exists and nothing is selected.
        /// </summary>
        private void CSStep5_Load(object sender, EventArgs e)
        {
            if (this.lstSteps.Nodes.Count > 0)
            {
                this.lstSteps.SelectedNode = this.lstSteps.Nodes[0];
            }
        }

        #endregion

        #region event
        /// <summary>
        /// Wraps each AiParameter of the table as a property-grid entry under one category. Type 1
        /// gives the function-parameter category and any other value gives the operator-parameter
        /// category. Entries follow the table's enumeration order.
        /// </summary>
        private AI.Core.AiParameterProperty.AiOperatorParameters GenerateParametersProperty(Hashtable nParameters, int nParaType)
        {
            string category = TextString.OperatorParameters;
            if (nParaType == 1)
            {
                category = TextString.FunctionParameters;
            }
            AI.Core.AiParameterProperty.AiOperatorParameters parameters = new AI.Core.AiParameterProperty.AiOperatorParameters();
            foreach (DictionaryEntry DE in nParameters)
            {
                AiParameter parameter = (AiParameter)DE.Value;
                AI.Core.AiParameterProperty.AiParameterProperty property = new AI.Core.AiParameterProperty.AiParameterProperty(parameter, category);
                parameters.Add(property);
            }
            return parameters;
        }

        /// <summary>
        /// Resolves the chosen combo item to an operator and stores it on the selected step when it
        /// differs by library or name. It then rebuilds the function combo and the antibody tab for
        /// that operator.
        /// </summary>
        private void cmbClassName_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                this.gridParameters.SelectedObject = null;
                this.txtMethodCaption.Text = "";
                this.txtMethodCaption.Tag = null;
                this.cmbFunctionName.Tag = null;
                this.cmbFunctionName.Items.Clear();
                this.cmbFunctionName.Items.Add("<Default>");

                if (this.tabMain.TabPages.Contains(tabAntibodyParas))
                {
                    this.tabMain.TabPages.Remove(tabAntibodyParas);
                }
                if (cmbClassName.Text != "")
                {
                    IOperator rtnOperator = null;
                    string tmstrname = cmbClassName.Text.Trim();

                    if (this.lstSteps.SelectedNode != null)
                    {
                        AiStepInfo step = (AiStepInfo)this.lstSteps.SelectedNode.Tag;

                        switch (step.OperatorType)
                        {
                            case OperatorType.Selection:
                                // Items before the plugin table's count are plugin operators.
                                // Later items index m_CurLoadedProblemOperators after subtracting
                                // that count; for example, with 2 plugin operators, item 3 is
                                // problem entry 1. Every case below uses the same rule.
                                if (cmbClassName.SelectedIndex >= m_SelectionOperators.Count)
                                {
                                    rtnOperator = Get_Operator(m_CurLoadedProblemOperators, cmbClassName.SelectedIndex - m_SelectionOperators.Count);
                                }
                                else
                                {
                                    rtnOperator = Get_Operator(m_SelectionOperators, cmbClassName.SelectedIndex);
                                }
                                break;
                            case OperatorType.Cloning:
                                if (cmbClassName.SelectedIndex >= m_CloneOperators.Count)
                                {
                                    rtnOperator = Get_Operator(m_CurLoadedProblemOperators, cmbClassName.SelectedIndex - m_CloneOperators.Count);
                                }
                                else
                                {
                                    rtnOperator = Get_Operator(m_CloneOperators, cmbClassName.SelectedIndex);
                                }
                                break;
                            case OperatorType.Mutation:
                                if (cmbClassName.SelectedIndex >= m_MutationOperators.Count)
                                {
                                    rtnOperator = Get_Operator(m_CurLoadedProblemOperators, cmbClassName.SelectedIndex - m_MutationOperators.Count);
                                }
                                else
                                {
                                    rtnOperator = Get_Operator(m_MutationOperators, cmbClassName.SelectedIndex);
                                }
                                break;
                            case OperatorType.Evaluation:
                                if (cmbClassName.SelectedIndex >= m_EvaluationOperators.Count)
                                {
                                    rtnOperator = Get_Operator(m_CurLoadedProblemOperators, cmbClassName.SelectedIndex - m_EvaluationOperators.Count);
                                }
                                else
                                {
                                    rtnOperator = Get_Operator(m_EvaluationOperators, cmbClassName.SelectedIndex);
                                }
                                break;
                            case OperatorType.ReSelection:
                                if (cmbClassName.SelectedIndex >= m_ReSelectOperators.Count)
                                {
                                    rtnOperator = Get_Operator(m_CurLoadedProblemOperators, cmbClassName.SelectedIndex - m_ReSelectOperators.Count);
                                }
                                else
                                {
                                    rtnOperator = Get_Operator(m_ReSelectOperators, cmbClassName.SelectedIndex);
                                }
                                break;
                            case OperatorType.PopulationRegeneration:
                                if (cmbClassName.SelectedIndex >= m_PopulationRegenerationOperators.Count)
                                {
                                    rtnOperator = Get_Operator(m_CurLoadedProblemOperators, cmbClassName.SelectedIndex - m_PopulationRegenerationOperators.Count);
                                }
                                else
                                {
                                    rtnOperator = Get_Operator(m_PopulationRegenerationOperators, cmbClassName.SelectedIndex);
                                }
                                break;
                            case OperatorType.Custom:
                                if (cmbClassName.SelectedIndex >= m_CustomOperators.Count)
                                {
                                    rtnOperator = Get_Operator(m_CurLoadedProblemOperators, cmbClassName.SelectedIndex - m_CustomOperators.Count);
                                }
                                else
                                {
                                    rtnOperator = Get_Operator(m_CustomOperators, cmbClassName.SelectedIndex);
                                }
                                break;
                        }
                        // When library and name match, the step keeps its current OperatorInfo
                        // object, so settings already made on it, such as its custom antibody
                        // function, survive. Otherwise the step takes the table's instance.
                        if (step.OperatorInfo == null || step.OperatorInfo.Library != rtnOperator.Library || step.OperatorInfo.Name != rtnOperator.Name)
                        {
                            step.OperatorInfo = rtnOperator;

                        }
                        
                        // The method caption shows the "Library.Name" key and keeps the operator's
                        // description in its Tag.
                        this.txtMethodCaption.Text = rtnOperator.Library + "." + rtnOperator.Name;
                        this.txtMethodCaption.Tag = rtnOperator.Description;
                        foreach (DictionaryEntry DE in rtnOperator.FunctionNames)
                        {
                            AiFuntionInfo fRegInfo = (AiFuntionInfo)DE.Value;
                            this.cmbFunctionName.Items.Add(fRegInfo.Caption);

                            // FunctionNames is keyed by function name, and the saved
                            // CurOperateFunctionName is compared with the key. Setting Text
                            // selects that caption and raises
                            // cmbFunctionName_SelectedIndexChanged.
                            if (step.CurOperateFunctionName == DE.Key.ToString())
                            {
                                this.cmbFunctionName.Text = fRegInfo.Caption;
                            }
                        }
                        this.cmbFunctionName.Tag = rtnOperator.FunctionNames;

                        // With no saved function or no match, "<Default>" is selected instead,
                        // which also raises the function handler.
                        if (cmbFunctionName.Text == "" || step.CurOperateFunctionName == "")
                        {
                            this.cmbFunctionName.SelectedIndex = 0;
                        }

                        // The antibody combo and tab appear only for operators that allow a custom
                        // antibody function. The tab was removed above, so it is never added
                        // twice.
                        this.cmbAntibodyFunctionName.Enabled = rtnOperator.UseCustomAntibodyOperator;
                        if (rtnOperator.UseCustomAntibodyOperator)
                        {
                            this.tabMain.TabPages.Add(tabAntibodyParas);
                        }

                        if (rtnOperator.CustomAntibodyOperator != null)
                        {
                            cmbAntibodyFunctionName.Text = rtnOperator.CustomAntibodyOperator.Caption;
                        }
                    }
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Loads the parameters of the chosen function into the operator grid and records that
        /// function's name on the step. Item 0 means the default function, passed to Get_Parameters
        /// as an empty name.
        /// </summary>
        private void cmbFunctionName_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                this.gridParameters.SelectedObject = null;

                if (cmbClassName.Text != "")
                {
                    AiStepInfo step = (AiStepInfo)this.lstSteps.SelectedNode.Tag;
                    IOperator tmDO = step.OperatorInfo;
                    Hashtable tmDH = new Hashtable();

                    if (cmbFunctionName.SelectedIndex == 0)
                    {
                        tmDH = tmDO.Get_Parameters("");
                        step.CurOperateFunctionName = "";
                    }
                    else
                    {
                        foreach (DictionaryEntry DE in tmDO.FunctionNames)
                        {
                            AiFuntionInfo fRegInfo = (AiFuntionInfo)DE.Value;

                            // Functions are found by caption. If none matches, the grid shows an
                            // empty parameter set and the step's function name is left unchanged.
                            if (fRegInfo.Caption == cmbFunctionName.Text)
                            {
                                step.CurOperateFunctionName = fRegInfo.Name;
                                tmDH = tmDO.Get_Parameters(fRegInfo.Name);
                                break;
                            }
                        }
                    }

                    AI.Core.AiParameterProperty.AiOperatorParameters parameters = GenerateParametersProperty(tmDH, 0);
                    this.gridParameters.SelectedObject = parameters;
                    // Brings the operator tab forward so the new parameters are visible.
                    this.tabMain.SelectedTab = tabOperatorParas;
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Applies the chosen antibody function to the step's operator and shows its parameters,
        /// but only when the operator allows a custom antibody function.
        /// </summary>
        private void cmbAntibodyFunctionName_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.gridAntibodyParas.SelectedObject = null;
            if (lstSteps.SelectedNode != null)
            {
                AiStepInfo step = (AiStepInfo)this.lstSteps.SelectedNode.Tag;
                IOperator tmIOperator = step.OperatorInfo;
                if (tmIOperator != null && tmIOperator.UseCustomAntibodyOperator)
                {
                    AiFuntionInfo tmAiFuntionInfo = null;
                    // Any text other than "<Null>" is looked up by caption in the problem's
                    // CustomOperators. When no caption matches, for example an empty text after
                    // the selection is cleared, the operator keeps its current antibody function.
                    if (cmbAntibodyFunctionName.Text.Trim() != "<Null>")
                    {
                        foreach (DictionaryEntry DE in AlgorithmSettings.SpatialOptimizationProblem.CustomOperators)
                        {
                            AiFuntionInfo fRegInfo = (AiFuntionInfo)DE.Value;

                            if (fRegInfo.Caption == cmbAntibodyFunctionName.Text)
                            {
                                tmAiFuntionInfo = fRegInfo;
                                break;
                            }
                        }
                        if (tmAiFuntionInfo != null)
                        {
                            // The choice is stored on the operator object, not on the step, so
                            // every step holding that same object sees it.
                            tmIOperator.CustomAntibodyOperator = tmAiFuntionInfo;
                            AI.Core.AiParameterProperty.AiOperatorParameters parameters = GenerateParametersProperty(tmAiFuntionInfo.Parameters, 1);
                            this.gridAntibodyParas.SelectedObject = parameters;
                            this.tabMain.SelectedTab = tabAntibodyParas;
                        }
                    }
                    else
                    {
                        // "<Null>" clears the operator's custom antibody function, and the
                        // antibody grid stays empty.
                        tmIOperator.CustomAntibodyOperator = null;
                    }
                }
            }
        }

        #endregion
    }
}
