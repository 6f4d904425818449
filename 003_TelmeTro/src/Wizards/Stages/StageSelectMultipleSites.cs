/*
 * Wizard stage model that exposes the definition's chosen sites and sub-site flag, writes changes
 * into the shared sync definition and reports each one through handleModelUpdate. Completion and
 * validity both come down to whether the definition holds at least one site connection. The
 * summary puts a header line above one indented line per site.
 */
using System.Collections.Generic;
using TelmeTro.SiteConnections;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// The wizard stage for choosing the sites a definition reads. It is complete once at least
    /// one site is chosen.
    /// </summary>
    public class StageSelectMultipleSites : BaseSyncDefStage
    {
        private const string StageKey = "SelectMultipleSites";

        public SPSiteConnections SiteConnections
        {
            get { return _syncDef.SiteConnections; }
        }

        public bool IncludeSubSites
        {
            get { return _syncDef.IncludeSubSites; }
            set
            {
                // The value is written and reported only when it really changes, so setting the
                // current value again triggers no model update.
                if (_syncDef.IncludeSubSites != value)
                {
                    _syncDef.IncludeSubSites = value;
                    handleModelUpdate();
                }
            }
        }

        public bool AllowEditSiteConnections
        {
            get { return _syncDef.AllowEditSiteConnections; }
        }

        /// <summary>
        /// The definition gets a new collection, so stages holding the previous one can tell that
        /// the sites changed.
        /// </summary>
        public void SetSiteConnections(SPSiteConnections siteConnections)
        {
            // Unlike IncludeSubSites, this reports an update even when the same collection is
            // passed in again.
            _syncDef.SiteConnections = siteConnections;
            handleModelUpdate();
        }

        public override string SummaryText
        {
            get
            {
                SummaryTextBuilder builder = new SummaryTextBuilder();
                builder.addTextLine(Res.Summary_Sites_Header, 1);
                // Each site gives one line: its display name, then its address in parentheses.
                foreach (SPSiteConnection siteConnection in _syncDef.SiteConnections.Items)
                    builder.addTextLine(siteConnection.DisplayName + " (" + siteConnection.SiteUrl + ")", 1, Utils.DefaultSummaryIndent);
                return builder.ToString();
            }
        }

        public override bool IsValid(bool silent, bool fix)
        {
            // silent and fix are not used, so validity is exactly the completion check.
            return calculateCompleted();
        }

        protected override bool calculateCompleted()
        {
            // A null definition, a null collection or an empty one all count as incomplete, and a
            // single site is enough.
            return _syncDef != null && _syncDef.SiteConnections != null && _syncDef.SiteConnections.Items.Count > 0;
        }

        protected override void initializeStageInfo()
        {
            _stageInfo = new StageInfo(Res.Wiz_SelectMultipleSites_ShortTitle,
                                        Res.Wiz_SelectMultipleSites_LongTitle,
                                        "", StageKey);
        }
    }
}
