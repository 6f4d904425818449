using System;
using TelmeTro.Wizards.Stages;

namespace TelmeTro.Wizards
{
	public static class WizardUtilities
	{
		/// <summary>
		/// "Stage2" gives StageFlags.Stage2; a name that is no stage flag gives None.
		/// </summary>
		public static BaseWizardStage.StageFlags GetStageFromString(string stageName)
		{
			if (!Enum.IsDefined(typeof(BaseWizardStage.StageFlags), stageName))
				return BaseWizardStage.StageFlags.None;
			return (BaseWizardStage.StageFlags)Enum.Parse(typeof(BaseWizardStage.StageFlags), stageName);
		}
	}
}
