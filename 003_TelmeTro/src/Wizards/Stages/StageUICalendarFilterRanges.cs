using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan;
using TelmeTro.Sync;
using TelmeTro.Filter_Components;
using Utils;
using DraraVan.Ui;
using SPUtils;
using DraraVan.Connectors.List;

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
            loadResources();

            _listType = ListTypes.Issue;
        }

        //
        // loadResources()
        //
        void loadResources()
        {
            lblEnd.Text = TelmeTro.Filter_EndDate;
            lblStart.Text = TelmeTro.Filter_StartDate;
            lblCreated.Text = TelmeTro.Filter_CreatedBy;
        }

        //
        // initializeUI()
        //
        protected override void initializeUI()
        {
            base.initializeUI();

            // The list is recreated on each call, so repeated initialisation starts from an empty
            // set of filters.
            _filterControls = new List<IUIFilter>();

            // Registration order is created-by, start date, end date, then keywords.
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
            base.modelToUI();
        }

        private void filterUIKeywordsSimple_Load(object sender, EventArgs e)
        {

        }
    }
}
