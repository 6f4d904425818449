using System.Collections.Generic;
using DraraVan.Connectors;
using TelmeTro.Filter_Components;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Filter stage for Tasks: assigned to, due date, status, priority, percent complete and keywords; status and priority
    /// choices come from the chosen sites.
    /// </summary>
    public partial class StageUITasksFilter : BaseFilterStageUI
    {
        public StageUITasksFilter(BaseSyncDefStage stageModel)
            : base(stageModel)
        {
            InitializeComponent();
            loadResources();

            _listType = List.ListTypes.Tasks;
            _retrieveChoicesFromSP = true;
            IncludeAssignedTo = false;
        }

        /// <summary>
        /// Off by default; the filter and its label are shown and used only when it is on.
        /// </summary>
        public bool IncludeAssignedTo
        {
            get { return filterAssignedTo.Enabled; }
            set
            {
                filterAssignedTo.Enabled = value;
                filterAssignedTo.Visible = value;
                lblAssignedTo.Visible = value;
            }
        }

        void loadResources()
        {
            lblAssignedTo.Text = Res.Filter_AssignedTo;
            lblDue.Text = Res.Filter_Due;
            lblTextStatus.Text = Res.Filter_Status;
            lblTextPriority.Text = Res.FilterPriority_Title;
        }

        protected override void initializeUI()
        {
            base.initializeUI();

            _filterControls = new List<IUIFilter>();
            filterUITextStatus.NoValueSelection = Res.FilterValue_GeneralAny;
            filterUITextStatus.ChoicesRetriever = _choicesRetriever;
            filterUITextPriority.NoValueSelection = Res.Filter_Priority_Any;
            filterUITextPriority.ChoicesRetriever = _choicesRetriever;
            addFilterControl(filterAssignedTo);
            addFilterControl(filterDueDate);
            addFilterControl(filterUITextStatus);
            addFilterControl(filterUITextPriority);
            addFilterControl(filterUIPercentComplete);
            addFilterControl(filterUIKeywordsSimple);
        }
    }
}
