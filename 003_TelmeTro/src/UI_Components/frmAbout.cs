using System.Reflection;
using System.Windows.Forms;

namespace TelmeTro.UI_Components
{
    /// <summary>
    /// The About box, opened from the ribbon: the add-in's name, its version and its maker.
    /// </summary>
    public partial class frmAbout : Form
    {
        public frmAbout()
        {
            InitializeComponent();

            Font = Utils.GetDefaultDialogFont();
            Text = Res.Cmd_About_Title + " " + Utils.GetAppName();
            lblProductName.Text = Utils.GetAppName();
            lblVersion.Text = Assembly.GetExecutingAssembly().GetName().Version.ToString();
            lblCompanyName.Text = Res.Activation_CompanyName;
            btnOK.Text = Res.Activation_OK;
        }
    }
}
