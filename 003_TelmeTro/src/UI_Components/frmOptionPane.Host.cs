using Elnerex.MindManager.Interop;

namespace TelmeTro.UI_Components
{
    /// <summary>
    /// The option pane's place in the host's Options dialog: the host asks the pane to load the
    /// settings before it shows it, and to store them when the user confirms.
    /// </summary>
    partial class frmOptionPane
    {
        private OptionPane _optionPane;

        public void AddToHost(Application app)
        {
            _optionPane = app.OptionPanes.Add(Handle.ToInt32(), Utils.GetAppName());
            _optionPane.InitializeData += optionPane_InitializeData;
            _optionPane.Submit += optionPane_Submit;
        }

        public void RemoveFromHost()
        {
            if (_optionPane != null)
            {
                _optionPane.InitializeData -= optionPane_InitializeData;
                _optionPane.Submit -= optionPane_Submit;
                _optionPane.Delete();
                ComUtilities.Release(_optionPane);
                _optionPane = null;
            }
        }

        private void optionPane_InitializeData(OptionPane pOptionPane)
        {
            LoadOptions();
        }

        private void optionPane_Submit(OptionPane pOptionPane)
        {
            StoreOptions();
        }
    }
}
