/*
 * A Windows Forms user control that fills its area with a Navigator and passes a stage manager's
 * finish and cancel notifications on to its own subscribers. Callers construct it, then call
 * Initialize with a manager and a starting stage. initialize subscribes to the manager's events,
 * runs the manager's Initialize, then hands the manager to the navigator. When the manager reports
 * Finished or Cancelled, the matching virtual hook runs first, then the control raises its own
 * event with itself as sender.
 */
using System;
using System.Windows.Forms;
using TelmeTro.Wizards.StageManagers;
namespace TelmeTro.Wizards
{
	public class BaseWizard : UserControl, IDisposable
	{
		public event BaseStageManager.WizardFinishedEventHandler Finished;
        public event BaseStageManager.WizardCancelledEventHandler Cancelled;
        protected BaseStageManager _wizardStageManager;
		private System.ComponentModel.IContainer components;
		private Navigator.Navigator wizzardNavigator1;
		public BaseWizard()
		{
			InitializeComponent();
		}
        public void Initialize(BaseStageManager stageManager, int startingStage)
		{
            initialize(stageManager, startingStage);
		}
        protected void initialize(BaseStageManager stageManager, int startingStage)
		{
			_wizardStageManager = stageManager;
			_wizardStageManager.Cancelled += new BaseStageManager.WizardCancelledEventHandler(_wizardStageManager_Cancelled);
			_wizardStageManager.Finished += new BaseStageManager.WizardFinishedEventHandler(_wizardStageManager_Finished);
			// The manager's Initialize builds and loads its stage list, so it has to run before
			// the navigator receives the manager.
			_wizardStageManager.Initialize();
			wizzardNavigator1.Initialize(_wizardStageManager, startingStage);
		}
		private void _wizardStageManager_Finished(object Sender)
		{
			fireFinished();
		}
		private void _wizardStageManager_Cancelled(object Sender)
		{
			fireCancelled();
		}
		protected virtual void handleCancelled()
		{ }
		protected virtual void handleFinished()
		{ }
		/// <summary>
		/// The subclass hook runs before outside subscribers are told, so its work is done by the
		/// time a host reacts.
		/// </summary>
		private void fireFinished()
		{
			handleFinished();
			if (Finished != null)
				Finished(this);
		}
		private void fireCancelled()
		{
			handleCancelled();
			if (Cancelled != null)
				Cancelled(this);
		}
        /// <summary>
        /// Releases the stage manager through the overridable hook, then the control itself, so
        /// Initialize must have set _wizardStageManager first.
        /// </summary>
        public void Dispose()
        {
            dispose();
            base.Dispose();
        }
		protected virtual void dispose()
		{
			_wizardStageManager.Dispose();
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}
		private void InitializeComponent()
		{
			wizzardNavigator1 = new Navigator.Navigator();
			this.SuspendLayout();
			wizzardNavigator1.BackColor = System.Drawing.Color.White;
			wizzardNavigator1.Dock = DockStyle.Fill;
			wizzardNavigator1.Location = new System.Drawing.Point(0, 0);
			wizzardNavigator1.Margin = new Padding(4);
			wizzardNavigator1.Name = "wizzardNavigator1";
			wizzardNavigator1.Size = new System.Drawing.Size(659, 374);
			wizzardNavigator1.TabIndex = 1;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(wizzardNavigator1);
			this.Name = "BaseWizard";
			this.Size = new System.Drawing.Size(659, 374);
			this.ResumeLayout(false);
		}
	}
}
