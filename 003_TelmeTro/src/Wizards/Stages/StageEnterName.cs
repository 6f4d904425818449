/*
 * Wizard stage that holds a display name typed by the user. The DisplayName setter stores the text
 * and calls handleModelUpdate, and calculateCompleted reports the stage done once the text is
 * non-empty. SummaryText renders one line for the summary, and initializeStageInfo supplies the
 * titles and the "EnterName" key.
 */
using System.Windows.Forms;

namespace TelmeTro.Wizards.Stages
{
    //
    // StageEnterName
    //
    public class StageEnterName : BaseSyncDefStage
    {
        const string StageKey = "EnterName";
        /// <summary>
        /// Starts empty, so calculateCompleted is false and the summary line shows only the header
        /// until a name is set.
        /// </summary>
        string _displayName = "";


        //
        // ctor()
        //
        public StageEnterName()
        {
        }

        //
        // DisplayName (property)
        //
        public string DisplayName
        {
            get { return _displayName; }
            set 
            { 
                _displayName = value; 
                // Runs after the assignment, so the stored name is already the new one when this
                // is called.
                handleModelUpdate();
            }
        }

        //
        // SummaryText (property)
        //
        public override string SummaryText
        {
            get
            { 
                SummaryTextBuilder summary = new SummaryTextBuilder();

                // Header and name are joined by one space, with 1 as the second argument; with an
                // empty name the line is the header plus a trailing space.
                summary.addTextLine(Res.Summary_EnterName_Header + " " + DisplayName, 1);

                return summary.ToString();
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
            // Only the length is tested, so a name of a single space counts as complete.
            return _displayName.Length > 0;
        }

        //
        // initializeStageInfo()
        //
        protected override void initializeStageInfo()
        {
            _stageInfo = new StageInfo(Res.Wiz_EnterName_ShortTitle, 
                                        Res.Wiz_EnterName_LongTitle, 
                                        "", 
                                        StageKey);
        }
    }
}
