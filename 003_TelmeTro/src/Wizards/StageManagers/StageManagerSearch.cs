/*
 * Builds a wizard of site selection, a filter shown through a search filter UI, and a review. The
 * site UI is set to show content search options and to force subsites in, and the filter stage is
 * marked as requiring a filter. addContentTypesToQuery turns the sync definition's object types
 * into content type filters on a query.
 */
using System.Collections.Generic;
using TelmeTro.Data;
using TelmeTro.Wizards.Stages;
using DraraVan.Connectors;
using DraraVan;
using System.Windows.Forms;

namespace TelmeTro.Wizards.StageManagers
{
    public class StageManagerSearch : BaseSyncDefStageManager
    {
        StageSelectMultipleSites _stageSelectMultipleSites = null;
        StageDefineFilter _stageDefineFilter = null;
        StageReviewAll _stageReviewAll = null;

        StageUISelectOrCreateSites _stageUISelectSites = null;
        StageUISearchFilter _stageUIDefineSearchFilter = null;
        StageUIReviewAll _stageUIReviewAll = null;

        private SimpleTextBuilder summaryBuilder = new SimpleTextBuilder();
        public StageManagerSearch()
        {
        }

        private void createStages()
        {
            _stageSelectMultipleSites = new StageSelectMultipleSites();
            _stageUISelectSites = new StageUISelectOrCreateSites(_stageSelectMultipleSites);
            _stageUISelectSites.ShowContentSearchOptions = true;
            _stageUISelectSites.ForceIncludeSubsites = true;   // Force include subsites, but it makes no sense to find a Search Results without it.

            _stageDefineFilter = new StageDefineFilter();
            // FilterRequired is set on the stage itself, before the search UI is built over it.
            _stageDefineFilter.FilterRequired = true;
            _stageUIDefineSearchFilter = new StageUISearchFilter(_stageDefineFilter);
            _stageReviewAll = new StageReviewAll();
            _stageUIReviewAll = new StageUIReviewAll(_stageReviewAll);
        }

        protected override void initializeStages()
        {
            // createStages must come first, because addStage receives the fields it fills.
            createStages();
            this.addStage(_stageSelectMultipleSites, _stageUISelectSites, BaseWizardStage.StageFlags.None);
            this.addStage(_stageDefineFilter, _stageUIDefineSearchFilter, BaseWizardStage.StageFlags.Stage0);
            this.addStage(_stageReviewAll, _stageUIReviewAll, BaseWizardStage.StageFlags.Stage0 | BaseWizardStage.StageFlags.Stage1);
        }

        /// <summary>
        /// Add the selected object types (List.ListTypes) as filters to our query
        /// </summary>
        /// <param name="spQuery"></param>
        private void addContentTypesToQuery(Query spQuery)
        {
            // Clearing first keeps filters from an earlier call from piling up. Each object type
            // then adds one filter, so {Issues, Calendar} adds two, and an empty ObjectTypes
            // leaves the query with none.
            spQuery.ContentTypeFilters.Clear();  // Begin at zero

            Query.ContentTypes ct = 0;
            foreach (List.ListTypes listType in _syncDefinition.ObjectTypes)
            {
                ct = SPUtils.ListTypeToQueryContentType(listType);
                spQuery.AddContentTypeFilter(ct);
            }
        }

        /// <summary>
        /// Only grouping is reset here. ObjectTypes is not set, so the query filters follow
        /// whatever types the sync definition already holds.
        /// </summary>
        protected override void initializeData()
        {
            _syncDefinition.PreDefinedGrouping = GroupingManager.PreDefinedGroupingSet.None;
        }
    }
}
