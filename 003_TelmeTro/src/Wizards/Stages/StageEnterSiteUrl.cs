/*
 * Wizard stage that holds a site URL: setting SiteURL stores the text and calls handleModelUpdate,
 * and calculateCompleted reports the stage complete as soon as the text is non-empty.
 */
using System.Windows.Forms;

namespace TelmeTro.Wizards.Stages
{
    //
    // StageEnterSiteURL
    //
    public class StageEnterSiteURL : BaseWizardStage
    {
        const string StageKey = "EnterURL";
        /// <summary>
        /// Empty at start, so the stage is incomplete until SiteURL is assigned.
        /// </summary>
        string _siteURL = "";


        //
        // ctor()
        //
        public StageEnterSiteURL()
        {
        }

        //
        // SiteURL (property)
        //
        public string SiteURL
        {
            get { return _siteURL; }
            set
            {
                _siteURL = value;
                handleModelUpdate();
            }
        }

        /////////////////////////////////////////
        //
        // BaseWizardStage :: Overridden Methods
        //
        /////////////////////////////////////////

        //
        // calculateCompleted()
        //
        protected override bool calculateCompleted()
        {
            // No URL format check happens here; any non-empty text, such as "abc", marks the stage
            // complete.
            return _siteURL.Length > 0;
        }

        //
        // initializeStageInfo()
        //
        protected override void initializeStageInfo()
        {
            // The short title is a fixed literal while the long title comes from Res; the third
            // argument is an empty string.
            _stageInfo = new StageInfo("Enter URL",
                                        Res.Wiz_EnterSiteUrl,
                                        "", 
                                        StageKey);
        }
    }
}
