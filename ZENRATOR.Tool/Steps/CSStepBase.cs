using AI.Core;

namespace ZENRATOR.Tool.Steps
{
    /// <summary>
    /// The base of every wizard page: a custom step panel that also knows its wizard, and that the
    /// wizard refreshes and clears.
    /// </summary>
    public class CSStepBase : AiCustomStepUI
    {
        protected frmClonalSelection m_ParentForm = null;

        public new frmClonalSelection ParentForm
        {
            get { return m_ParentForm; }
            set { m_ParentForm = value; }
        }

        public virtual void RefreshControlState()
        {
        }

        public virtual void ClearSet()
        {
        }
    }
}
