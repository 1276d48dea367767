/*
 * Runs a dialog that configures a clonal selection run as a series of step pages, one per slider
 * tab, each page being a step control bound to the settings object supplied through Settings. On
 * Load the pages are registered and given those settings, Step1 fills its problem list from the
 * Problems folder beside the executing assembly, and RefreshControlsState then picks a seven-tab
 * or eight-tab layout (the eighth being a multi-objective page) and enables the later pages and
 * action buttons only once a problem is chosen. The slider handler maps the selected tab to its
 * page and docks it in the step panel. Solve, Save and Solve-by-generation all pass through
 * ValidateConfigure first; a successful solve closes the form with DialogResult.OK, with
 * ExecutedByGeneration telling which button started it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using AI.Core;
using ZENRATOR.Lib;
using ZENRATOR.Tool.Steps;

namespace ZENRATOR.Tool
{
    /// <summary>
    /// Provide an user interface for the clonal selection algorithm
    /// </summary>
    public partial class frmClonalSelection : Form
    {
        #region properties

        /// <summary>
        /// Must be assigned through Settings before the form loads: LoadStepControls hands it to
        /// every page, and RefreshControlsState, ValidateConfigure and the save, load and solve
        /// handlers all read it directly.
        /// </summary>
        private CSAlgorithmSettings m_Settings;
        /// <summary>
        /// The pages are created with the form rather than on Load, so they already exist when
        /// ModifyParametersMode sets their Enabled flags.
        /// </summary>
        private CSStep1 m_Step1 = new CSStep1();
        private CSStep2 m_Step2 = new CSStep2();
        private CSStep3 m_Step3 = new CSStep3();
        private CSStep4 m_Step4 = new CSStep4();
        private CSStep5 m_Step5 = new CSStep5();
        private CSStep6 m_Step6 = new CSStep6();
        private CSStep7 m_Step7 = new CSStep7();
        private CSStepMO m_StepMO = new CSStepMO();

        /// <summary>
        /// Filled by LoadStepControls in the order Step1 to Step7 and then StepMO, so StepMO sits
        /// at index 7 while the multi-objective tab is index 3 of the eight-tab layout; this is why
        /// the slider handler picks pages with a switch instead of indexing this list.
        /// </summary>
        private List<CSStepBase> m_StepControls = new List<CSStepBase>();
        /// <summary>
        /// Cached copy of the settings' problem, updated only by RefreshControlsState;
        /// ValidateConfigure checks this cache, so a newly chosen problem counts there only after a
        /// refresh has run.
        /// </summary>
        private IOptimizationProblem m_CurProblem = null;
        private AiHost m_Host = null;
        /// <summary>
        /// Raised only by btnSolvingByGene_Click and exposed read-only through
        /// ExecutedByGeneration.
        /// </summary>
        private bool m_ExecutedByGeneration = false;
        public AiHost Host { get { return m_Host; } set { m_Host = value; } }

        public CSAlgorithmSettings Settings { get { return m_Settings; } set { m_Settings = value; } }
        public bool ExecutedByGeneration { get { return m_ExecutedByGeneration; } }

        private bool m_ModifyParametersMode = false;
        /// <summary>
        /// Setting it to true disables the problem, encoding, affinity and output pages (Step1,
        /// Step2, Step3, Step7), hides saving, loading and by-generation solving, and relabels
        /// Solve as Continue; the population, algorithm, stopping and multi-objective pages are
        /// left as they are. Setting it to false only stores the flag and restores none of these.
        /// </summary>
        public bool ModifyParametersMode 
        {
            get { return m_ModifyParametersMode; }
            set
            {
                m_ModifyParametersMode = value;
                if (m_ModifyParametersMode)
                {
                    m_Step1.Enabled = false;
                    m_Step2.Enabled = false;
                    m_Step3.Enabled = false;
                    m_Step7.Enabled = false;

                    btnSaveConfig.Visible = false;
                    btnLoadConfig.Visible = false;
                    btnSolvingByGene.Visible = false;
                    btnSolving.Text = TextString.Continue;
                }
            }
        }

        /// <summary>
        /// Registers the pages in their fixed order and gives each this form and the current
        /// settings; it appends without clearing the list, and the Load handler calls it once
        /// before any page is shown.
        /// </summary>
        private void LoadStepControls()
        {
            try
            {
                m_StepControls.Add(m_Step1);
                m_StepControls.Add(m_Step2);
                m_StepControls.Add(m_Step3);
                m_StepControls.Add(m_Step4);
                m_StepControls.Add(m_Step5);
                m_StepControls.Add(m_Step6);
                m_StepControls.Add(m_Step7);
                m_StepControls.Add(m_StepMO);

                for (int i = 0; i < m_StepControls.Count; i++)
                {
                    m_StepControls[i].ParentForm = this;
                    // Each page receives the settings held at this moment, so a later assignment
                    // to Settings does not reach the pages.
                    m_StepControls[i].AlgorithmSettings = m_Settings;
                }
            }
            catch (Exception error)
            {
                MessageBox.Show(error.Message);
            }
        }

        /// <summary>
        /// Re-reads the problem from the settings and rebuilds the dependent UI. With no problem it
        /// forces the seven-tab layout, disables and clears every page after Step1, and disables
        /// Save and both Solve buttons; with a problem it shows the multi-objective tab only for
        /// more than one objective and enables those buttons. Either way each page after Step1 then
        /// refreshes itself, and any exception, such as from a null Settings, appears in a message
        /// box.
        /// </summary>
        public void RefreshControlsState()
        {
            try
            {
                m_CurProblem = m_Settings.SpatialOptimizationProblem;

                if (m_CurProblem == null)
                {
                    // The tab arrays are replaced only when the layout actually changes; a slider
                    // already showing seven tabs is left alone.
                    if (slider1.Tabs.Contains(TextString.MultiObjectives))
                    {
                        slider1.Tabs = new string[7] { TextString.SOProblem, 
                                                       TextString.EncodeScheme, 
                                                       TextString.AffinityFunction, 
                                                       TextString.Population, 
                                                       TextString.AlgorithmSettings, 
                                                       TextString.StoppingCriteria, 
                                                       TextString.OutputSettings };
                        slider1.Tabs2 = new string[7] { "", "", "", "", "", "", "" };

                        slider1.Refresh();
                    }
                  
                    // Starts at 1 so Step1, where the problem is chosen, stays usable; the loop
                    // also reaches StepMO at index 7.
                    for (int i = 1; i < m_StepControls.Count; i++)
                    {
                        m_StepControls[i].Enabled = false;
                       
                        CSStepBase pStepControl = m_StepControls[i];
                        pStepControl.ClearSet();
                    }
                    
                    btnSaveConfig.Enabled = false;
                    btnSolving.Enabled = false;
                    btnSolvingByGene.Enabled = false;
                }
                else
                {
                    // Example: a problem with 2 objectives while seven tabs show gets the
                    // eight-tab layout with MultiObjectives at index 3; a later problem with 1
                    // objective takes the else-if branch and restores seven tabs. Zero objectives
                    // counts as single-objective here.
                    if (m_CurProblem.Objectives.Count > 1 && !slider1.Tabs.Contains(TextString.MultiObjectives))
                    {
                        slider1.Tabs = new string[8] { TextString.SOProblem, 
                                                       TextString.EncodeScheme, 
                                                       TextString.AffinityFunction, 
                                                       TextString.MultiObjectives, 
                                                       TextString.Population, 
                                                       TextString.AlgorithmSettings, 
                                                       TextString.StoppingCriteria, 
                                                       TextString.OutputSettings };
                        slider1.Tabs2 = new string[8] { "", "", "", "", "", "", "", "" };
                        slider1.Refresh();
                    }
                    else if (m_CurProblem.Objectives.Count <= 1 && slider1.Tabs.Contains(TextString.MultiObjectives))
                    {
                        slider1.Tabs = new string[7] { TextString.SOProblem, 
                                                       TextString.EncodeScheme, 
                                                       TextString.AffinityFunction, 
                                                       TextString.Population, 
                                                       TextString.AlgorithmSettings, 
                                                       TextString.StoppingCriteria, 
                                                       TextString.OutputSettings };
                        slider1.Tabs2 = new string[7] { "", "", "", "", "", "", "" };
                        slider1.Refresh();
                    }
                    btnSaveConfig.Enabled = true;
                    btnSolving.Enabled = true;
                    btnSolvingByGene.Enabled = true;
                }

                // Index 0 is skipped here too; btnLoadConfig_Click and the form's Load refresh
                // Step1 on their own before calling this method.
                for (int i = 1; i < m_StepControls.Count; i++)
                {
                    m_StepControls[i].RefreshControlState();
                    m_StepControls[i].Update();
                }
            }
            catch (Exception error)
            {
                MessageBox.Show(error.Message);
            }
        }

        /// <summary>
        /// Checks in order that a problem is chosen and passes its own validation, that the
        /// population is at least 10, that at least six operator steps exist and each has an
        /// operator with non-empty library and name, and that a problem with more than one
        /// objective has a multi-objective processor. The first failure writes its message into
        /// nErrorStr and returns false; an exception is shown in a message box and also yields
        /// false.
        /// </summary>
        public bool ValidateConfigure(ref string nErrorStr)
        {
            try
            {
                if (m_CurProblem == null)
                {
                    nErrorStr = TextString.ErrorNoSelectSOProblem;
                    return false;
                }

                // The problem's own check may set nErrorStr itself, and that message is passed on
                // unchanged.
                bool bSuccess = m_CurProblem.ValidateConfigure(ref nErrorStr);
                if (!bSuccess)
                    return false;

                // Example: a population of 9 fails here and 10 passes.
                if (m_Settings.PopulationSize < 10)
                {
                    nErrorStr = TextString.ErrorToSmallPop;
                    return false;
                }

                // Fewer than six configured steps fail; more than six pass, and each of them is
                // checked by the loop below.
                if (m_Settings.OperateSteps.Count < 6)
                {
                    nErrorStr = TextString.ErrorNotSetAlgorithmSteps;
                    return false;
                }

                for (int i = 0; i < m_Settings.OperateSteps.Count; i++)
                {
                    AiStepInfo pSettingStep = m_Settings.OperateSteps[i];
                    if (pSettingStep.OperatorInfo == null)
                    {
                        // The step's caption is appended so the message names the step lacking an
                        // operator.
                        nErrorStr = TextString.ErrorNotSetOperators + pSettingStep.Caption;
                        return false;
                    }

                    IOperator pOperator = pSettingStep.OperatorInfo;
                    // An operator whose library or name is empty counts as unset and gets the same
                    // message as a missing one.
                    if (pOperator.Library == "" || pOperator.Name == "")
                    {
                        nErrorStr = TextString.ErrorNotSetOperators + pSettingStep.Caption;
                        return false;
                    }
                }

                if (m_CurProblem.Objectives.Count > 1)
                {
                    if (m_CurProblem.MultiObjectiveProcessor == null)
                    {
                        nErrorStr = "Please select a Multi-Objective Processor for this problem!";
                        return false;
                    }
                }

                return true;
            }
            catch (Exception error)
            {
                MessageBox.Show(error.Message);
                return false;
            }
        }
        #endregion

        #region consturctor

        /// <summary>
        /// Create a new instance of this user interface
        /// </summary>
        public frmClonalSelection()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Closes only after a Yes; this handler sets no DialogResult itself.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult pRes = MessageBox.Show(TextString.AskQuit, TextString.Question, MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
            if (pRes == System.Windows.Forms.DialogResult.Yes)
            {
                this.Close();
            }
        }

        /// <summary>
        /// Handler of the Solve button, also called by btnSolvingByGene_Click. After validation it
        /// builds the command configuration string purely as a test and discards it; success sets
        /// DialogResult to OK and closes the form, leaving the settings for the caller.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            string strErr = "";
            bool bValidate = this.ValidateConfigure(ref strErr);
            if (!bValidate)
            {
                MessageBox.Show(strErr, TextString.Error);
                return;
            }

            string testCmdStr = "";

            // On failure the form stays open and shows TextString.executefaild followed by the
            // error GenerateCmdConfigureStr reported.
            bool bSuc = m_Settings.GenerateCmdConfigureStr(ref testCmdStr, ref strErr);
            if (bSuc)
            {
                this.DialogResult = System.Windows.Forms.DialogResult.OK;

                this.Close();
            }
            else
            {
                MessageBox.Show(TextString.executefaild + strErr, TextString.Error);
            }
        }

        /// <summary>
        /// Saves only a configuration that passes ValidateConfigure, to a .cfg file the user picks.
        /// </summary>
        private void btnSaveConfig_Click(object sender, EventArgs e)
        {
            string strErr = "";
            bool bValidate = this.ValidateConfigure(ref strErr);
            if (!bValidate)
            {
                MessageBox.Show(strErr, TextString.Error);
                return;
            }

            SaveFileDialog pSaveFileDlg = new SaveFileDialog();
            pSaveFileDlg.Filter = TextString.ConfigureFile + "(*.cfg)|*.cfg";
            pSaveFileDlg.OverwritePrompt = true;
            DialogResult pRes = pSaveFileDlg.ShowDialog();
            if (pRes == System.Windows.Forms.DialogResult.OK && pSaveFileDlg.FileName != "")
            {
                // An existing file must be writable; it is replaced only once the new set-up is
                // made. If it is not, nothing is saved and the user is told the file exists.
                if (System.IO.File.Exists(pSaveFileDlg.FileName))
                {
                    try
                    {
                        // The handle is disposed at once so Save can open the file itself;
                        // FileMode.Open leaves the existing contents as they are.
                        System.IO.File.Open(pSaveFileDlg.FileName, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite).Dispose();
                    }
                    catch
                    {
                        MessageBox.Show(TextString.ErrorFileExist);
                        return;
                    }
                }

                string strErrMsg = "";

                // Save reports failure through its return value and strErrMsg, shown under the
                // CfgSaveFaild caption.
                bool bRes = m_Settings.Save(pSaveFileDlg.FileName, ref strErrMsg);

                if (!bRes)
                {
                    MessageBox.Show(strErrMsg, TextString.CfgSaveFaild);
                }
                else
                {
                    MessageBox.Show(TextString.CfgSaveSuccess, TextString.success, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
        }

        /// <summary>
        /// Loads a .cfg file into the existing settings without running ValidateConfigure, then
        /// refreshes Step1, the later pages and the buttons, and returns the slider to the first
        /// tab.
        /// </summary>
        private void btnLoadConfig_Click(object sender, EventArgs e)
        {
            OpenFileDialog pOpenFileDlg = new OpenFileDialog();
            pOpenFileDlg.Filter = TextString.ConfigureFile + "(*.cfg)|*.cfg";
            DialogResult pRes = pOpenFileDlg.ShowDialog();
            if (pRes == System.Windows.Forms.DialogResult.OK && pOpenFileDlg.FileName != "")
            {
                string strErrMsg = "";

                // The "AIS.ZENRATOR" identifier is passed to Load unchanged.
                bool bRes = m_Settings.Load(pOpenFileDlg.FileName, "AIS.ZENRATOR", ref strErrMsg);
                if (!bRes)
                {
                    MessageBox.Show(strErrMsg, TextString.CfgLoadFaild);
                }
                else
                {
                    m_Step1.RefreshControlState();
                    m_Step1.Update();
                    RefreshControlsState();
                    // Tab 0 shows Step1 in both layouts, so this choice stays valid whichever
                    // layout the loaded problem produced.
                    slider1.Selected = 0;
                    MessageBox.Show(TextString.CfgLoadSuccess, TextString.success, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
        }

        /// <summary>
        /// Shows the page for the selected tab, read from slider1.Selected rather than eIndex: the
        /// label takes the tab text, the panel is emptied, and the page and its description are
        /// picked by index for the current layout. With seven tabs, tabs 0 to 6 map to Step1 to
        /// Step7; with eight, tab 3 is StepMO and tabs 4 to 7 map to Step4 to Step7. Any exception,
        /// such as a Selected of -1 failing the Tabs lookup, is swallowed without a message.
        /// </summary>
        private void slider1_SelectedIndexChanged(int eIndex)
        {
            try
            {
                lblCurStepName.Text = slider1.Tabs[slider1.Selected];
                panelSteps.Controls.Clear();

                CSStepBase pStep = null;

                // Seven tabs means no MultiObjectives tab; any other length is handled as the
                // eight-tab layout.
                if (slider1.Tabs.Length == 7)
                {
                    switch (slider1.Selected)
                    {
                        case 0:
                            {
                                this.txtDescirption.Text = TextString.Step1Des;
                                pStep = m_Step1;
                                break;
                            }
                        case 1:
                            {
                                this.txtDescirption.Text = TextString.Step2Des;
                                pStep = m_Step2;
                                break;
                            }
                        case 2:
                            {
                                this.txtDescirption.Text = TextString.Step3Des;
                                pStep = m_Step3;
                                break;
                            }
                        case 3:
                            {
                                this.txtDescirption.Text = TextString.Step4Des;
                                pStep = m_Step4;
                                break;
                            }
                        case 4:
                            {
                                this.txtDescirption.Text = TextString.Step5Des;
                                pStep = m_Step5;
                                break;
                            }
                        case 5:
                            {
                                this.txtDescirption.Text = TextString.Step6Des;
                                pStep = m_Step6;
                                break;
                            }
                        case 6:
                            {
                                this.txtDescirption.Text = TextString.Step7Des;
                                pStep = m_Step7;
                                break;
                            }
                    }
                }
                else
                {
                    switch (slider1.Selected)
                    {
                        case 0:
                            {
                                this.txtDescirption.Text = TextString.Step1Des;
                                pStep = m_Step1;
                                break;
                            }
                        case 1:
                            {
                                this.txtDescirption.Text = TextString.Step2Des;
                                pStep = m_Step2;
                                break;
                            }
                        case 2:
                            {
                                this.txtDescirption.Text = TextString.Step3Des;
                                pStep = m_Step3;
                                break;
                            }
                        case 3:
                            {
                                this.txtDescirption.Text = TextString.StepMODes;
                                pStep = m_StepMO;
                                break;
                            }
                        case 4:
                            {
                                this.txtDescirption.Text = TextString.Step4Des;
                                pStep = m_Step4;
                                break;
                            }
                        case 5:
                            {
                                this.txtDescirption.Text = TextString.Step5Des;
                                pStep = m_Step5;
                                break;
                            }
                        case 6:
                            {
                                this.txtDescirption.Text = TextString.Step6Des;
                                pStep = m_Step6;
                                break;
                            }
                        case 7:
                            {
                                this.txtDescirption.Text = TextString.Step7Des;
                                pStep = m_Step7;
                                break;
                            }
                    }
                }


                // If no case matched, pStep is still null and the Dock assignment throws into the
                // silent catch, so no page is docked.
                panelSteps.Controls.Add(pStep);
                pStep.Dock = DockStyle.Fill;
            }
            catch
            {
            }
        }

        /// <summary>
        /// The pages are registered and bound to the settings first, then Step1 is docked as the
        /// first page, then Step1 loads the problem list from the Problems folder beside the
        /// running assembly, and finally the rest of the form is refreshed to match. The
        /// problem-list part lies outside the try, so an exception there is not caught here.
        /// </summary>
        private void frmClonalSelection_Load(object sender, EventArgs e)
        {
            try
            {
                LoadStepControls();
                slider1.Selected = 0;

                // Docks the first page directly instead of going through the slider handler; index
                // 0 is Step1 in this list and in both tab layouts.
                panelSteps.Controls.Add(m_StepControls[slider1.Selected]);
                m_StepControls[slider1.Selected].Dock = DockStyle.Fill;
            }
            catch (Exception error)
            {
                MessageBox.Show(error.Message);
            }
            string dllPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            m_Step1.GetProblems(dllPath + "\\Problems");
            m_Step1.RefreshControlState();
            RefreshControlsState();
        }

        /// <summary>
        /// Raises the flag before running the normal Solve path, so it is already true when
        /// btnOK_Click closes the form.
        /// </summary>
        private void btnSolvingByGene_Click(object sender, EventArgs e)
        {
            m_ExecutedByGeneration = true;
            btnOK_Click(sender, e);
            // A refused start leaves the flag clear for a later plain Solve.
            m_ExecutedByGeneration = DialogResult == DialogResult.OK;
        }
        #endregion
    }
}
