/*
 * Filters a user field by a name the user picks or types in a combo box, producing one Equals
 * predicate unless the anyone value is chosen. The list starts with the anyone and me entries.
 * Site members can be appended one site at a time: each finished fetch adds its members, drops its
 * URL from the pending list and starts the next fetch. After the last fetch, the wait cursor is
 * cleared and the retriever is disposed. Only one retriever is held at a time, in
 * _spMembersRetriever.
 */
using System;
using System.Collections.Generic;
using DraraVan.Connectors;
using TelmeTro.Commands;

namespace TelmeTro.Filter_Components
{
    public partial class filterUIUserSimple : filterUIBase
    {
        #region Private members
        SPMembersRetriever _spMembersRetriever;
        List<string> _siteURlsBeingProcessed;
        bool _listRefreshRequired = false;
        #endregion

        #region Public members
        private List<string> _siteURls = new List<string>();
        #endregion

        public filterUIUserSimple()
        {
            InitializeComponent();

            // Runs at construction, so the entries are built from whatever _sharePointField holds
            // at that moment.
            populateUserList(SPUtils.GetMeDisplay(_sharePointField));         
        }

        #region SiteUrls Property
        public List<string> SiteUrls
        {
            get
            {
                return _siteURls;
            }
            set
            {
                // List<string>.Equals compares references, so assigning any different list
                // instance sets the flag, even if its contents are equal.
                if (!value.Equals(_siteURls))
                {
                    _listRefreshRequired = true;
                }

                _siteURls = value;

            }
        }
        #endregion

        protected override bool hasFilter()
        {
            // Choosing the anyone value means no restriction, and blank text likewise gives no
            // filter.
            if (cboUser.Text == Res.FilterValue_Anyone)
            {
                return false;
            }

            return !Utils.IsBlank(cboUser.Text);
        }

        protected override void addPredicates(Query spQuery)
        {
            // Text typed freely into the combo is used as-is for the Equals value. The anyone
            // value returns early without adding anything.
            string selectedVal = cboUser.Text;
            if (selectedVal == Res.FilterValue_Anyone)
            {
                return;
            }

            DraraVan.Columns.BaseColumn baseCol = SPUtils.GetBaseColumn(_sharePointField);

            DraraVan.Connectors.Predicate p = new DraraVan.Connectors.Predicate(baseCol, DraraVan.Connectors.Predicate.Comparisons.Equals, selectedVal);
            SPUtils.AddPredicate(spQuery, p);

        }

        protected override bool loadPredicates(List<Predicate> predicates)
        {
            bool success = true;
            try
            {
                // The predicate value goes straight back into the combo text, which mirrors how
                // addPredicates writes it. An empty list lands in the catch, which logs, shows a
                // message and returns false.
                Predicate thePredicate = predicates[0];
                cboUser.Text = thePredicate.Value;
            }
            catch (Exception ex)
            {
                Logging.LogException(ex);
                UIMessaging.ShowErrorMsg(Utils.StringFormat (Res.ErrMsg_UnableToLoadFilter, _sharePointField.ToString()));
                success = false;
            }

            return success;
        }

        protected override void clearFilterUI()
        {
            cboUser.Text = Res.FilterValue_Anyone;
        }

        private void populateUserList(string selection)
        {
            try
            {
                cboUser.Items.Clear();
                cboUser.Items.Add(SPUtils.GetAnyoneDisplay(_sharePointField));
                cboUser.Items.Add(SPUtils.GetMeDisplay(_sharePointField));
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error loading user list.");
                System.Windows.Forms.Application.UseWaitCursor = false;
            }
        }

        #region Retrieval of site members - each time site is changed
        private void getSiteMembers(string siteUrl)
        {
            bool success = true;
            try
            {
                // Each call replaces the field with a new retriever. The finished handler reads
                // results from this field, so the chain depends on fetches running one after
                // another.
                _spMembersRetriever = new SPMembersRetriever(siteUrl);
                _spMembersRetriever.ExecutionFinished += new ExecutionFinishedEventHandler(_spMembersRetriever_ExecutionFinished);

                success = _spMembersRetriever.Execute();
            }
            catch (Exception ex)
            {
                Logging.LogException(ex);
                success = false;
            }

            // If Execute returns false or throws, the chain stops here: the cursor is reset, the
            // retriever is disposed and the remaining URLs are not fetched.
            if (!success)
            {
                // stop the waiting cursor
                System.Windows.Forms.Application.UseWaitCursor = false;
                disposeMembersRetriever();
            }
        }

        private void _spMembersRetriever_ExecutionFinished(object Sender)
        {
            try
            {
                // The finished site's URL is removed before the next one is taken from index 0, so
                // the queue moves forward. For example, with pending [A, B], A finishing leaves
                // [B] and starts B; B finishing leaves [] and turns off the cursor.
                _siteURlsBeingProcessed.Remove(_spMembersRetriever.SiteUrl);
                if (_spMembersRetriever.Success)
                {
                    foreach (DraraVan.Connectors.Member spMember in _spMembersRetriever.Members)
                    {
                        addMemberToList(spMember);
                    }
                }

                if (_siteURlsBeingProcessed.Count > 0)
                {
                    string nextURL = _siteURlsBeingProcessed[0];
                    getSiteMembers(nextURL);
                }
                else
                {
                    // stop the waiting cursor
                    System.Windows.Forms.Application.UseWaitCursor = false;
                    disposeMembersRetriever();
                }
            }
            catch (Exception ex)
            {
                // Any error ends the chain the same way the last site does.
                Logging.LogException(ex);
                // stop the waiting cursor
                System.Windows.Forms.Application.UseWaitCursor = false;
                disposeMembersRetriever();
            }
        }

        private void disposeMembersRetriever()
        {
            // The field is cleared after disposal, so a second call does nothing.
            if (_spMembersRetriever != null)
            {
                _spMembersRetriever.Dispose();
                _spMembersRetriever = null;
            }
        }

        private void addMemberToList(Member spMember)
        {
            cboUser.Items.Add(spMember.DisplayName);
        }
        #endregion

        private void cboUser_DropDown(object sender, EventArgs e)
        {

        }

        private void cboUser_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

    }
}
