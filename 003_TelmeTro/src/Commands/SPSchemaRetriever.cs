/*
 * Reads and merges the manual schemas of a set of SharePoint lists through an Amalgam, then serves
 * the merged columns and choice values. Assigning SPLists builds the Amalgam and a list of the
 * lists' IDs, and it has to happen before execution, since startExecution subscribes to and calls
 * the Amalgam. The ReadSchemasCompleted handler ends the command as successful. disconnectGalvomex
 * unsubscribes it and drops the Amalgam, after which MergedSchema and GetChoices return null.
 * ContainsList and AreListsDifferent compare against the stored IDs.
 */
using System;
using System.Collections.Generic;
using DraraVan.Columns;
using DraraVan.Connectors;
using TelmeTro.Utilities;

namespace TelmeTro.Commands
{
    public class SPSchemaRetriever : SPCommand
    {
        private Amalgam _amalgam;
        private System.Collections.Generic.SortedList<string, List> _spLists;
        /// <summary>
        /// IDs of the lists last assigned, rebuilt by initAmalgam. It starts empty so the
        /// comparisons work before any assignment.
        /// </summary>
        private List<string> _spListIDs = new List<string>();
        BaseConnector.DraraVanSharePointCallback _readSchemasCompleted;

        public SPSchemaRetriever()
        {
            _logCmdNamd = "SCHEMARET";
            // Adding to the null field yields a single-handler delegate, which startExecution
            // subscribes and disconnectGalvomex removes.
            _readSchemasCompleted += _amalgam_ReadSchemasCompleted;
            _commandName = Res.Operation_RetrievingSPSchema;
            _operation = CommandErrors.SPOperation.ReadSchema;
        }

        public System.Collections.Generic.SortedList<string, DraraVan.Connectors.List> SPLists
        {
            get
            {
                return _spLists;
            }
            set
            {
                _spLists = value;
                initAmalgam();
            }
        }

        public System.Collections.Generic.Dictionary<string, BaseColumn> MergedSchema
        {
            get
            {
                // Null before SPLists is set, after disconnection, or when reading throws. The
                // exception is only logged.
                System.Collections.Generic.Dictionary<string, BaseColumn> retVal = null;
                try
                {
                    if (_amalgam != null)
                    {
                        retVal = _amalgam.MergedSchema;
                    }
                }
                catch (System.Exception e)
                {
                    Logging.LogException(e, "Error getting schemas");
                }

                return retVal;
            }
        }

        public System.Collections.Generic.List<string> GetChoices(string spProperty )
        {
            System.Collections.Generic.List<string> retVal = null;
            try
            {
                if (_amalgam != null)
                {
                    retVal = _amalgam.GetChoiceValues(spProperty);
                }
            }
            catch (System.Exception e)
            {
                Logging.LogException(e, "Error getting choices");
            }

            return retVal;
        }

        public bool ContainsList(string listID)
        {
            return _spListIDs.Contains(listID);
        }

        /// <summary>
        /// Null input counts as not different. Otherwise a count mismatch or any ID not stored
        /// makes it true. With stored IDs A and B, lists with IDs A and C match in count but C is
        /// missing, so the result is true.
        /// </summary>
        public bool AreListsDifferent(SortedList<string, List> spLists)
        {
            bool retVal = false;
            if (spLists != null)
            {
                if (spLists.Count != _spListIDs.Count)
                {
                    retVal = true;
                }
                else
                {
                    foreach (List l in spLists.Values)
                    {
                        if (!_spListIDs.Contains(l.ID))
                        {
                            retVal = true;
                            break;
                        }
                    }
                }
            }

            return retVal;
        }

        void _amalgam_ReadSchemasCompleted(object sender)
        {
            // Only an Amalgam sender ends the command; other senders are ignored.
            if (sender is Amalgam)
            {
               endExecution(CommandResult.Successful);
            }
        }

        private void initAmalgam()
        {
            _amalgam = new Amalgam();
            _spListIDs = new List<string>();
            foreach (List l in _spLists.Values)
            {
                _spListIDs.Add(l.ID);
                _amalgam.Add(l);
            }
        }

        protected override bool startExecution()
        {
            try
            {
                base.startExecution();
                _amalgam.ReadSchemasCompleted += _readSchemasCompleted;
                // A false return marks the command as cancelled instead of reporting an error, and
                // the method still returns true.
                if (!_amalgam.ReadManualSchemas())
                {
                    _cancelled = true;
                }
                
                return true;
            }
            catch (System.Exception e)
            {
                handleError(CommandErrors.SPOperation.ReadSchema, CommandErrors.ErrorCode.Unknown, e.Message, 
                            _spContext, null, true);
                return false;
            }
        }

        protected override void dispose()
        {
            try
            {
                base.dispose();
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error disposing Schema Retriever.");
            }

        }

        protected override void disconnectGalvomex()
        {
            if (_amalgam != null)
            {
                if (_readSchemasCompleted != null)
                {
                    _amalgam.ReadSchemasCompleted -= _readSchemasCompleted;
                }
            }
            // The handler field and the Amalgam are cleared even when the Amalgam was already
            // null.
            _readSchemasCompleted = null;
            _amalgam = null;
        }
    }
}
