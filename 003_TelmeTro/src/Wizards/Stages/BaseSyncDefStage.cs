/*
 * Holds the sync definition a stage works on; assigning it calls syncDefinitionUpdated, an empty
 * hook that subclasses override to react.
 */
using TelmeTro.Data;

namespace TelmeTro.Wizards.Stages
{
    public class BaseSyncDefStage : BaseWizardStage
    {
        protected SyncDefinition _syncDef;

        public SyncDefinition SyncDefinition
        {
            get
            {                
                return _syncDef; 
            }

            set
            {
                _syncDef = value;
                syncDefinitionUpdated();
            }
        }

        protected virtual void syncDefinitionUpdated()
        {            
        }
    }
}
