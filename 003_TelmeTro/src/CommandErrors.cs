/*
 * Holds the CommandError records raised while commands run, in the order they were added. The two
 * field-based Add overloads only build a CommandError and pass it to Add(CommandError), so every
 * record ends up in the one list that Count and Items expose. ContainsError scans that list for an
 * error code, and the static StringToOperation turns a text name into an SPOperation.
 */
#region using statements

using System;
using System.Collections.Generic;
using TelmeTro.Data;

#endregion

namespace TelmeTro
{
    public class CommandErrors
    {
        #region private fields

        private int _maxErrorCount = 100;
        private List<CommandError> _errors = new List<CommandError>();

        #endregion

        #region enums

        /// <summary>
        /// Unknown is 0, so a default-initialized SPOperation reads as Unknown; the other members
        /// number upward in declaration order, e.g. TestConnection 1, GetLists 2, ReadList 3.
        /// </summary>
        public enum SPOperation
        {
            Unknown = 0,
            TestConnection,
            GetLists,
            ReadList,
            ReadSchema,
            ReadViews,
            ReadView,
            GetSiteInfo,
            GetSubSites,
            CreateItem,
            UpdateItem,
            SyncSite,
            SyncList,
            SearchSite,
            GetMembers,
            GetItemRTF,
            RetrieveItem,
            RetrieveItems,
            RetrieveChoices,
            CancelCommand,
            DeleteTopics,
            RefreshMapPart,
            UpdateMapPartTopics,
            UpdateMapPartListTopics,
        }


        /// <summary>
        /// Unknown is 0 here too, which is the code the short CommandError constructor assigns.
        /// </summary>
        public enum ErrorCode
        {
            Unknown = 0,
            Cancel,
            CantGetSite,
            BlankTitle,
            ResourceCantBeTranslated,
            PriorityOutOfRange,
            ItemDoesNotExist,
            InsufficientAccess,
        }

        #endregion

        #region public methods

        public void Add(CommandErrors.SPOperation operation,
                        CommandErrors.ErrorCode errorCode,
                        string errorDetails,
                        SharePointContext spContext,
                        object[] errorData)
        {
            CommandError error = new CommandError(operation, errorCode, errorDetails, spContext, errorData);
            Add(error);
        }

        public void Add(string errorDetails, SharePointContext spContext, object[] errorData)
        {
            CommandError error = new CommandError(errorDetails, spContext, errorData);
            Add(error);
        }

        public void Add(CommandError newError)
        {
            _errors.Add(newError);
        }

        /// <summary>
        /// Linear scan that stops at the first record with a matching code; an empty list returns
        /// false.
        /// </summary>
        public bool ContainsError(ErrorCode errCode)
        {
            bool retVal = false;

            foreach (CommandError err in _errors)
            {
                if (err.Error == errCode)
                {
                    retVal = true;
                    break;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Blank input skips parsing and returns Unknown. Parsing ignores case, so "readlist" gives
        /// ReadList, and Enum.Parse also accepts digits, so "3" gives ReadList too. A name not in
        /// the enum makes Enum.Parse throw an exception, which is logged here and turned into
        /// Unknown.
        /// </summary>
        public static CommandErrors.SPOperation StringToOperation(string operationStr)
        {
            CommandErrors.SPOperation operation = CommandErrors.SPOperation.Unknown;

            // cast string to enum
                try
                {
                    if (Utils.IsBlank(operationStr) == false)
                    {
                        operation = (CommandErrors.SPOperation) Enum.Parse(typeof (CommandErrors.SPOperation),
                                                                           operationStr, true);
                    }
                }
                catch(Exception x)
                {
                    Logging.LogException(x, "The listPartType string value = '" + operationStr + "' does not resolve into a valid listPartType enum value");
                    operation = CommandErrors.SPOperation.Unknown;
                }

            return operation;
        }

        #endregion

        #region properties

        public int Count
        {
            get { return _errors.Count; }
        }

        /// <summary>
        /// Returns the live list rather than a copy, so adding or removing through it changes this
        /// collection and Count.
        /// </summary>
        public List<CommandError> Items
        {
            get { return _errors; }
        }

        public int MaxErrorCount
        {
            get { return _maxErrorCount; }
            set { _maxErrorCount = value; }
        }

        #endregion
    }
}
