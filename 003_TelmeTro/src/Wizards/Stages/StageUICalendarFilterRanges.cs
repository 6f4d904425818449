/*
 * Filter page that lays out created-by, start date, end date and keyword filters from its
 * designer, and on initializeUI registers them with the base filter stage in that order. The
 * constructor builds the controls before it loads resource texts into the labels.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan;
using TelmeTro.Filter_Components;
using static TelmeTro.SPUtils;
using static DraraVan.Connectors.List;

namespace TelmeTro.Wizards.Stages
{
    public partial class StageUICalendarFilterRanges : BaseFilterStageUI
    {
        //
        // ctor()
        //
        public StageUICalendarFilterRanges(BaseSyncDefStage stageModel)
            : base(stageModel)
        {
            InitializeComponent();
            // Must follow InitializeComponent, because the labels are created there; this replaces
            // their designer placeholder text with resource strings.
            loadResources();

            _listType = ListTypes.Issues;
        }

        //
        // loadResources()
        //
        void loadResources()
        {
            lblEnd.Text = Res.Filter_EndDate;
            lblStart.Text = Res.Filter_StartDate;
            lblCreated.Text = Res.Filter_CreatedBy;
        }

        //
        // initializeUI()
        //
        protected override void initializeUI()
        {
            base.initializeUI();

            // Any list held from an earlier call is replaced by a new one before the four controls
            // are registered.
            _filterControls = new List<IUIFilter>();

            addFilterControl(filterUICreatedBy);
            addFilterControl(filterUIEventDate);
            addFilterControl(filterUIEndDate);
            addFilterControl(filterUIKeywordsSimple);
        }

        //
        // modelToUI()
        //
        protected override void modelToUI()
        {
            // Does nothing beyond the base class; value loading is left to BaseFilterStageUI.
            base.modelToUI();
        }

        private void filterUIKeywordsSimple_Load(object sender, EventArgs e)
        {

        }
    }
}
