/*
 * Form that hosts a BaseWizard driven by a SampleStageManager and exposes the manager's MyData.
 * Callers set MyData and call MyInitialize, which subscribes to the wizard and starts it at stage
 * 0. Finishing or cancelling sets DialogResult to OK or Cancel and closes the form, so ShowDialog
 * returns that result.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TelmeTro.Data;
using TelmeTro.Wizards.StageManagers;
namespace TelmeTro.Wizards
{
	public class frmTestWiz : Form
	{
		private IContainer components;
		private BaseWizard baseWizard1;
        /// <summary>
        /// The manager exists as soon as the form does, so MyData can be set before MyInitialize.
        /// </summary>
        private SampleStageManager _stageMan = new SampleStageManager();
		public frmTestWiz()
		{
			InitializeComponent();
		}
        public object MyData
        {
            get
            {
                return _stageMan.MyData;
            }
            set
            {
                _stageMan.MyData = value;
            }
        }
        public void MyInitialize()
        {
            // The handlers are attached before Initialize, so any finish or cancel from then on
            // closes the form.
            baseWizard1.Finished += new BaseStageManager.WizardFinishedEventHandler(baseWizard1_Finished);
            baseWizard1.Cancelled += new BaseStageManager.WizardCancelledEventHandler(baseWizard1_Cancelled);
            baseWizard1.Initialize(_stageMan, 0);
        }
        void baseWizard1_Cancelled(object Sender)
        {
            DialogResult = DialogResult.Cancel;
            Close();
            
        }
        void baseWizard1_Finished(object Sender)
        {
            DialogResult = DialogResult.OK;
            Close();
        }
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(frmTestWiz));
			baseWizard1 = new BaseWizard();
			this.SuspendLayout();
			baseWizard1.Location = new Point(12, 12);
			baseWizard1.Name = "baseWizard1";
			baseWizard1.Size = new Size(659, 374);
			baseWizard1.TabIndex = 0;
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(696, 405);
			this.Controls.Add(baseWizard1);
			this.Icon = (Icon)resources.GetObject("$this.Icon");
			this.Name = "frmTestWiz";
			this.Text = "frmTestWiz";
			this.ResumeLayout(false);
		}

    }
}
