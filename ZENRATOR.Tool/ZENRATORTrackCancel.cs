/*
 * Tracks the status of a running task and relays each change to listeners, the host view and an
 * optional progress bar. Assigning TaskStatus raises TaskStatusChaned, refreshes the host, then
 * shows or hides the progressor on its UI thread. Cancel, Continue, ModifiyParameter and NextStep
 * set a new status and then signal the shared AutoResetEvent, so a worker blocked on that event
 * wakes up and can read the new status. Pause only changes the status, and Reset restores Browse
 * without raising any notification.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using AI.Core;
using System.Windows.Forms;
using System.Threading;

namespace ZENRATOR.Tool
{
    public class ZENRATORTrackCancel : ITrackCancel
    {
        /// <summary>
        /// Starts at Browse, the same value Reset restores, and the setter compares every new value
        /// against this one.
        /// </summary>
        private TaskStatus m_TaskStatus = TaskStatus.Browse;
        public delegate void RefreshProgressBar();
        #region Private fields

        /// <summary>
        /// Optional, and each progress-bar step is skipped while it is null; the show and hide code
        /// only runs when it is an AIProgressBar.
        /// </summary>
        private IProgressor m_Processor;
        /// <summary>
        /// Supplied by the caller; each Set call releases one thread waiting on it.
        /// </summary>
        private AutoResetEvent m_ResetEvent;
        private AiHost m_Host;

        #endregion

        #region Events

        /// <summary>
        /// Occurs when the Task status changed.
        /// </summary>
        public event System.EventHandler TaskStatusChaned;

        #endregion

        public AiHost Host
        {
            get { return m_Host; }
            set { m_Host = value; }
        }

        #region ITrackCancel Members

        /// <summary>
        /// 得到任务程序当前状态
        /// </summary>
        public TaskStatus TaskStatus
        {
            get { return m_TaskStatus; }
            set
            {
                // Assigning the status it already holds does nothing: no event, no host refresh
                // and no progress-bar change.
                if (m_TaskStatus != value)
                {                    
                    // For example, moving from Continue to Completed raises the event with
                    // OldTaskStatus Continue and NewTaskStatus Completed, refreshes the host, then
                    // hides and resets the progressor.
                    OnTaskStatusChangedEventArgs e = new OnTaskStatusChangedEventArgs();
                    e.OldTaskStatus = m_TaskStatus;
                    m_TaskStatus = value;
                    e.NewTaskStatus = m_TaskStatus;

                    //触发事件
                    OnTaskStatusChaned(this,e);
                    // Host must be assigned before any status change, because Refresh is called on
                    // it without a null check.
                    m_Host.Refresh();

                    // Browse, Completed and Error lead to the bar being hidden and reset, and
                    // Continue to it being shown; every other status leaves the bar as it is.
                    switch (m_TaskStatus)
	                {
                        case TaskStatus.Browse:
                        case TaskStatus.Completed:
                        case TaskStatus.Error:
                            if (m_Processor != null)
                            {
                                OnRefreshProgressBar();
                            }
                            break;
                        case TaskStatus.Continue:
                            if (m_Processor != null)
                            {
                                OnRefreshProgressBar();
                            }
                            break;
                        case TaskStatus.Cancel:
                            break;
                        default:
                            break;
	                }
                }
            }
        }

        private void OnRefreshProgressBar()
        {
            switch (m_TaskStatus)
            {
                case TaskStatus.Browse:
                case TaskStatus.Completed:
                case TaskStatus.Error:
                    if (m_Processor != null)
                    {
                        // Any exception here, including a failed cast to AIProgressBar, is caught
                        // and ignored, so the status change still finishes.
                        try
                        {
                            AIProgressBar progressBar = (AIProgressBar)m_Processor;
                            // Off the UI thread, the method calls itself again through Invoke,
                            // which waits for it to finish. That call reads m_TaskStatus again on
                            // the bar's thread, so it acts on whatever status is current by then.
                            if (progressBar.ProgressBar.InvokeRequired)
                            {
                                progressBar.ProgressBar.Invoke(new RefreshProgressBar(OnRefreshProgressBar));
                            }
                            else
                            {
                                m_Processor.Hide();
                                m_Processor.Reset();
                            }
                        }
                        catch {}
                    }
                    return;
                case TaskStatus.Continue:
                    if (m_Processor != null)
                    {
                        try
                        {
                            AIProgressBar progressBar = (AIProgressBar)m_Processor;
                            if (progressBar.ProgressBar.InvokeRequired)
                            {
                                progressBar.ProgressBar.Invoke(new RefreshProgressBar(OnRefreshProgressBar));
                            }
                            else
                            {
                                m_Processor.Show();
                            }
                        }
                        catch { }                        
                    }
                    return;
                case TaskStatus.Cancel:
                    return;
            }
            return;
        }

        /// <summary>
        /// triggers the TaskStatus changed event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void OnTaskStatusChaned(object sender, OnTaskStatusChangedEventArgs e)
        {
            if (TaskStatusChaned != null)
                TaskStatusChaned(sender, e);
        }

        /// <summary>
        /// Gets or sets the reset event.
        /// </summary>
        /// <value>The reset event.</value>
        public AutoResetEvent ResetEvent
        {
            set { m_ResetEvent = value; }
            get { return m_ResetEvent; }
        }

        /// <summary>
        /// cancels the current running task.
        /// </summary>
        public void Cancel()
        {
            // The status is updated before Set, so a worker woken by the event already sees
            // Cancel.
            TaskStatus = TaskStatus.Cancel;
            if (m_ResetEvent != null)
                m_ResetEvent.Set();
        }
        /// <summary>
        /// 开始运行任务
        /// </summary>
        public void Continue()
        {
            TaskStatus = TaskStatus.Continue;
            if (m_ResetEvent != null)
                m_ResetEvent.Set();
        }

        public void ModifiyParameter()
        {
            TaskStatus = TaskStatus.ModifyParameter;
            if (m_ResetEvent != null)
                m_ResetEvent.Set();
        }
        public void NextStep()
        {
            TaskStatus = TaskStatus.NextStep;
            if (m_ResetEvent != null)
                m_ResetEvent.Set();
        }
        
        /// <summary>
        /// 暂停任务
        /// </summary>
        public void Pause()
        {
            // Unlike the other commands, this one does not set the reset event, so a waiting
            // worker stays blocked until a later Continue, Cancel, ModifiyParameter or NextStep
            // call.
            TaskStatus = TaskStatus.Pause;
        }
        /// <summary>
        /// 进度条重新设置，在当前任务开始时调用
        /// </summary>
        public void Reset()
        {            
            if (m_Processor != null)
            {
                m_Processor.Reset();
            }
            // Writes the field directly and bypasses the setter, so no event, host refresh or
            // progress-bar update takes place.
            m_TaskStatus = TaskStatus.Browse;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [cancel on click].
        /// </summary>
        /// <value><c>true</c> if [cancel on click]; otherwise, <c>false</c>.</value>
        public bool CancelOnClick
        {
            // Assignments are ignored, and the getter always returns false.
            set { return; }
            get { return false; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [cancel on key press].
        /// </summary>
        /// <value><c>true</c> if [cancel on key press]; otherwise, <c>false</c>.</value>
        public bool CancelOnKeyPress
        {
            set { return; }
            get { return false; }
        }

        public IProgressor Progressor
        {
            get { return m_Processor; }
            set { m_Processor = value; }
        }

        #endregion
    }
}
