 /*
  * Copies the fields of an SP list item onto an MM topic, and converts single values between the
  * SP and MM forms in both directions. TranslateFromSP sets the title and then orders the field
  * switches. It removes custom properties that no ordered switch names, and then hands each switch
  * to updateTopic. updateTopic either writes a built-in task field or passes the value through
  * updateTopicCustomProp to updateTopicCustomPropVal. The shared SharePointContext carries the
  * name of the property being processed, so a caught exception can be reported against it. The
  * conversion methods in the region at the end are static helpers with fixed results for null and
  * blank input.
  */
 using Elnerex.MindManager.Interop;
 using System;
 using System.Collections.Generic;
 using System.Linq;
 using System.Text;
 using DraraVan.Connectors;
 using static DraraVan.Connectors.List;
 using DraraVan.Utilities;
 using DraraVan.Columns;
 using TelmeTro.Data;
 using TelmeTro.MMHelpers;
 using TelmeTro.Utilities;
 
 namespace TelmeTro.Commands
 {
    class MMSPTranslator
    {
        /// <summary>
        /// Fallback priority returned by ConvertPrioritySPtoMM when the Priority column has no
        /// choices list; blank input gives mmTaskPriorityNone instead.
        /// </summary>
        private static readonly MmTaskPriority _defaultPriority = MmTaskPriority.mmTaskPriority3;

        /// <summary>
        /// Deletes every custom property on the topic whose name matches no DisplayName in
        /// orderedSwitches. Because orderedSwitches holds only switches that are in view or default
        /// and come from the service, the properties of any other switch are removed here too.
        /// </summary>
        static void verifyCustomProperties(Topic aTopic, List<FieldSwitch> orderedSwitches)
        {
            if (MMCustomProperties.HasDataContainerProperties(aTopic))
            {
                // The collection is walked with its enumerator, and nothing is removed until the
                // walk ends, so the collection is not changed while it is being enumerated.
                System.Collections.IEnumerator custPE = (aTopic.DataContainer.CustomProperties.CustomPropertyCollection.GetEnumerator());
                List<ICustomProperty> noFieldSwitchCps = new List<ICustomProperty>();
                while (custPE.MoveNext())
                {
                    bool foundInSwitch = false;
                    ICustomProperty ciCustProp = custPE.Current as ICustomProperty;
                    String custPropName = ciCustProp.CustomPropertyName;
                    foreach (FieldSwitch fieldSwitch in orderedSwitches)
                    {
                        if (fieldSwitch.DisplayName == custPropName)
                        {
                            foundInSwitch = true;
                            break;
                        }
                    }
                    // A kept property is released at once; only unmatched ones are held until they
                    // are removed below.
                    if (foundInSwitch)
                    {
                        ComUtilities.Release(ciCustProp);
                        continue;
                    }
                    noFieldSwitchCps.Add(ciCustProp);
                }
                // Each unmatched property is removed by its Uri and then released, so every
                // reference taken during enumeration is released on one path or the other.
                while (noFieldSwitchCps.Count > 0)
                {
                    ICustomProperty cp = noFieldSwitchCps[0];
                    noFieldSwitchCps.RemoveAt(0);
                    aTopic.DataContainer.CustomProperties.CustomPropertyCollection.RemoveCustomProperty(cp.Uri);
                    ComUtilities.Release(cp);
                }
            }
        }

        /// <summary>
        /// Returns false when an updateTopic call reports false. An exception thrown before or
        /// between switches is caught below; it stops the remaining switches and is added to
        /// _errors instead of being thrown.
        /// </summary>
        public static bool TranslateFromSP(Topic aTopic, Item spItem, List<FieldSwitch> fieldSwitches,
            SortedList<string, BaseColumn> schema, ListTypes spListType, SharePointContext spContext, ref CommandErrors _errors)
        {
            bool rt = true;
            try
            {
                Metrics localMetrics = new Metrics();
                // PropertyName is updated before each step so that, if that step throws,
                // handlePropertyError records which property was being processed.
                spContext.PropertyName = Res.TopicPropertyName_Title;
                // Set the MM Topic Title
                String itemTitle = SPUtils.GetItemTitle(spItem, spListType);
                // The title is written only when it differs, which avoids a needless set on the
                // topic.
                if (aTopic.Title.Text != itemTitle)
                {
                    aTopic.Title.Text = itemTitle;
                }
                localMetrics.reportElapsed("TranslateFromSP-SetTitle");
                // set the notes
                spContext.PropertyName = Res.TopicPropertyName_Notes;
                // remove any custom props of the topic that no longer have a field switch

                List<FieldSwitch> orderedSwitches = orderFieldSwitches(fieldSwitches);
                verifyCustomProperties(aTopic, orderedSwitches);

                bool added;
                foreach (FieldSwitch fieldSwitch in orderedSwitches)
                {
                    spContext.PropertyName = fieldSwitch.SPName;
                    // orderedSwitches already holds only switches passing this same test, so every
                    // switch in the loop reaches updateTopic.
                    if (fieldSwitch.InView || fieldSwitch.IsDefaultValue)
                    {
                        if (fieldSwitch.FromService)
                        {
                            added = updateTopic(aTopic, spItem, fieldSwitch, schema);
                            if (!added)
                            {
                                rt = false;
                            }
                        }
                    }
                    localMetrics.reportElapsed("TranslateFromSP-fieldSwitch " + fieldSwitch.DisplayName);
                }
            }
            catch (Exception ex)
            {
                // The item's name and ID are added to the context here, so the recorded error
                // names both the item and the property that failed.
                spContext.ItemName = ((BaseConnector)spItem).DisplayName;
                spContext.ItemID = ((BaseConnector)spItem).ID;
                handlePropertyError(_errors,spContext, ex.Message);
            }
            return rt;
        }


        /// <summary>
        /// Ordering the Field Switches controls that the built-in properties are loaded
        /// first, in the following order:
        ///     ID, ContentType, Status, Created, Author, Modified, Editor,
        ///     Attachments, StartDate, DueDate.
        /// All other columns added in the order received
        /// </summary>
        /// <param name="fieldSwitches"></param>
        static List<FieldSwitch> orderFieldSwitches(List<FieldSwitch> fieldSwitches)
        {
            // The keys fix the load order. Built-in columns get fixed keys, and every other column
            // gets the next number from 3000 upward, in the order received. For switches Title,
            // Status, ID, Owner, the keys are 3000, 2000, 0, 3001, so the order is ID, Status,
            // Title, Owner. Other columns therefore sort after Status and before Created.
            SortedList<int, FieldSwitch> sortedSwitches = new SortedList<int, FieldSwitch>();
            int seqNo = 3000;
            // Switches that are not in view and not default, or not from the service, are dropped
            // and never reach the returned list.
            foreach (FieldSwitch fs in fieldSwitches)
            {
                if (fs.InView || fs.IsDefaultValue)
                {
                    if (fs.FromService)
                    {
                        switch (fs.SPName)
                        {
                            case "ID":
                                // The ID switch gets a fixed display name, so its custom property
                                // is found under that name whatever display name came in.
                                fs.DisplayName = Res.CustomPropName_ID;
                                // SortedList.Add throws ArgumentException on a key already
                                // present, so two switches with the same built-in SPName make this
                                // method throw.
                                sortedSwitches.Add(000000, fs);
                                break;
                            case "ContentType":
                                sortedSwitches.Add(1000, fs);
                                break;
                            case "Status":
                                sortedSwitches.Add(2000, fs);
                                break;
                            case "Created":
                                sortedSwitches.Add(4000, fs);
                                break;
                            case "Author":
                                sortedSwitches.Add(5000, fs);
                                break;
                            case "Modified":
                                sortedSwitches.Add(6000, fs);
                                break;
                            case "Editor":
                                sortedSwitches.Add(7000, fs);
                                break;
                            case "Attachments":
                                sortedSwitches.Add(8000, fs);
                                break;
                            case "StartDate":
                                sortedSwitches.Add(9000, fs);
                                break;
                            case "DueDate":
                                sortedSwitches.Add(9500, fs);
                                break;
                            default:
                                // After 1000 other columns, seqNo reaches 4000, the key used for
                                // Created; Add then throws if Created is also present.
                                sortedSwitches.Add(seqNo, fs);
                                ++seqNo;
                                break;
                        }
                    }
                }
            }
            List<FieldSwitch> returner = new List<FieldSwitch>(sortedSwitches.Values);
            return returner;
        }

        /// <summary>
        /// Reads the item's value for one switch and applies it according to SPName. Built-in task
        /// fields are written directly, and other fields go to a custom property when
        /// prepareSPValToUpdateTopicCustProp is set. Any exception is logged and swallowed, so one
        /// failing field does not stop the caller's loop over the other switches.
        /// </summary>
        private static bool updateTopic(Topic aTopic, Item aSPItem, FieldSwitch fldSwitch, SortedList<string, BaseColumn> schema)
        {
            // Despite its name, this holds the saved read-only flag of the start or due date, so
            // the flag can be restored after the assignment.
            bool haventUpdatedTopic = false;
            bool prepareSPValToUpdateTopicCustProp = false;
            bool rt = true;
            BaseColumn aColumn = null;
            DateTime mmDate;
            DateTime mmDueDate;

            String val = aSPItem.GetAttributeValue(fldSwitch.SPName);
            try
            {
                switch (fldSwitch.SPName)
                {
                    case "Body":
                        // Notes are unlocked only for the write and locked again afterwards; a
                        // null value clears the notes to an empty string.
                        aTopic.Notes.ReadOnly = false;
                        if (val != null)
                        {
                            aTopic.Notes.Text = val;
                        }
                        else
                        {
                            aTopic.Notes.Text = "";
                        }
                        aTopic.Notes.ReadOnly = true;
                        break;
                    case "StartDate":
                    case "EventDate":
                        // date sets are causing huge performance degradation... check if it
                        // needs to be set
                        if (val != null && !Utils.IsBlank(val))
                        {
                            mmDate = MMSPTranslator.ConvertDateTimeSPtoMM(val);
                            //^ 17331: If the 2 Dates are not equal go ahead and process
                            if (aTopic.Task.StartDate.Date != mmDate.Date)
                            {
                                haventUpdatedTopic = aTopic.Task.StartDateReadOnly;
                                aTopic.Task.StartDateReadOnly = false;
                                //^ a read-only start date cannot be assigned
                                aTopic.Task.StartDate = mmDate;
                                aTopic.Task.StartDateReadOnly = haventUpdatedTopic;
                            }
                        }
                        // Both names set the task start date, but only EventDate is also stored as
                        // a custom property; StartDate is not.
                        prepareSPValToUpdateTopicCustProp = fldSwitch.SPName == "EventDate";
                        break;
                    case "DueDate":
                    case "EndDate":
                        // date sets are causing huge performance degradation... check if it
                        // needs to be set
                        if (val != null && !Utils.IsBlank(val))
                        {
                            mmDueDate = MMSPTranslator.ConvertDateTimeSPtoMM(val);
                            //^ 17331: If the 2 Dates are not equal go ahead and process
                            if (aTopic.Task.DueDate.Date != mmDueDate.Date)
                            {
                                haventUpdatedTopic = aTopic.Task.DueDateReadOnly;
                                aTopic.Task.DueDateReadOnly = false;
                                //^ a read-only due date cannot be assigned
                                aTopic.Task.DueDate = mmDueDate;
                                aTopic.Task.DueDateReadOnly = haventUpdatedTopic;
                            }
                        }
                        // As with the start date, only EndDate is also copied to a custom
                        // property; DueDate only sets the task due date.
                        prepareSPValToUpdateTopicCustProp = fldSwitch.SPName == "EndDate";
                        break;
                    case "PercentComplete":
                        // A null or blank value gives 0, so clearing the SP field resets the task
                        // to 0 percent complete.
                        int mmp = MMSPTranslator.ConvertTaskPercentSPtoMM(val);
                        // sets are causing huge performance degradation... check if it
                        // needs to be set
                        if (aTopic.Task.Complete != mmp)
                        {
                            aTopic.Task.Complete = mmp;
                        }
                        break;
                    case "AssignedTo":
                        String strCRL = "";
                        if (!Utils.IsBlank(val))
                        {
                            // need to find the column here
                            BaseColumn assignedToBC;
                            if (schema == null)
                            {
                                assignedToBC = null;
                            }
                            else
                            {
                                // The SortedList indexer throws KeyNotFoundException when
                                // AssignedTo is missing from a non-null schema; the catch below
                                // logs it and the resources are left unchanged.
                                assignedToBC = schema[fldSwitch.SPName];
                            }
                            //
                            // 18292 In certain context this SPName doesn't return a ValueAndDisplay
                            //      which results in a list returned instead of a single item..
                            //      force the loading of the displayValue string value...
                            if (assignedToBC != null && val.IndexOf('#') >= 0)
                            {
                                val = assignedToBC.GetFormattedValue(val);
                            }
                            strCRL = MMSPTranslator.ConvertResourcesSPtoMM(val);
                        }
                        // A blank value gives an empty string, which clears the task's resources
                        // when they are not already empty.
                        if (aTopic.Task.Resources != strCRL)
                        {
                            aTopic.Task.Resources = strCRL;
                        }
                        break;
                    case "Priority":
                        prepareSPValToUpdateTopicCustProp = false;
                        MmTaskPriority newPriority = MMSPTranslator.ConvertPrioritySPtoMM(schema, val);
                        // ensure current custom prop (if any) are removed
                        string curCPName = MMTopic.GetTopicAttrVal(aTopic, MMTopic.TopicAttrs.SPPriorityDisplayName);
                        // will the previous spPriority not specified
                        if (!curCPName.Equals(fldSwitch.DisplayName) && MMCustomProperties.DoesTopicCustPropExist(aTopic, curCPName))
                        {
                            MMCustomProperties.RemoveCustProp(aTopic, curCPName);
                        }
                        MMTopic.SetTopicAttrVal(aTopic, MMTopic.TopicAttrs.SPPriorityDisplayName, fldSwitch.DisplayName);
                        if (aTopic.Task.Priority != newPriority)
                        {
                            aTopic.Task.Priority = newPriority;
                        }
                        break;
                    //^ Authors and Editors come by in Formatted WSS values, drop the #
                    //^ We don't want this in our CustomProps
                    case "Author":
                    case "Editor":
                    case "CheckoutUser":
                        if (schema == null)
                        {
                            aColumn = null;
                        }
                        else
                        {
                            // As with AssignedTo, a missing key throws and is logged below, so
                            // that user field gets no custom property on this pass.
                            aColumn = schema[fldSwitch.SPName];
                        }
                        // Null and blank both become an empty string, so the custom property is
                        // written as empty rather than left unchanged.
                        if (val == null || Utils.IsBlank(val))
                        {
                            val = "";
                        }
                        // Values containing '#' come in a raw form; the column's formatted value
                        // is stored in their place.
                        if (aColumn != null && val.IndexOf('#') >= 0)
                        {
                            val = aColumn.GetFormattedValue(val);
                        }
                        prepareSPValToUpdateTopicCustProp = true;
                        break;
                    // it is expected that the MM Category tags mirror the SP categories
                    case "Categories":
                        // Category tags on the topic are synced from the item, and the raw value
                        // is also kept as a custom property.
                        MMUtils.EnsureCategoryTags(aSPItem, aTopic);
                        prepareSPValToUpdateTopicCustProp = true;
                        break;
                    // The title is set by TranslateFromSP, so these three names are deliberately
                    // ignored here.
                    case "Title":
                        break;
                    case "LinkTitle":
                        // 17332: only data in Title field should be displayed in
                        // MM Title field.  Not LinkTitle or LinkTitleNoMenu
                        break;
                    case "LinkTitleNoMenu":
                        // see 17332
                        break;
                    default:
                        // Any column not named above is stored only as a custom property under the
                        // switch's display name.
                        prepareSPValToUpdateTopicCustProp = true;
                        break;
                }
                if (prepareSPValToUpdateTopicCustProp)
                {
                    updateTopicCustomProp(aTopic, val, fldSwitch, schema);
                }
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "MMSPTranslator.updateTopic");
            }
            return rt;
        }

        /// <summary>
        /// Finds or creates the topic's custom property named by the switch's display name, and
        /// then writes the value into it. Exceptions are not caught here; they reach the catch in
        /// updateTopic. Both COM references are released in the finally block whether or not the
        /// write succeeds.
        /// </summary>
        private static bool updateTopicCustomProp(Topic aTopic, String SPFieldVal, FieldSwitch fldSwitch, 
            SortedList<string, BaseColumn> schema)
        {
            bool rt = true;
            CustomProperty custProp = null;
            CustomProperties custProps = null;
            try
            {
                // A topic without a custom properties container gets one first, so GetCustProp and
                // CreateCustomProp always have a collection to work on.
                if (!MMCustomProperties.HasDataContainerProperties(aTopic))
                {
                    aTopic.DataContainer.InsertCustomProperties();
                }
                custProps = aTopic.DataContainer.CustomProperties;
                custProp = MMCustomProperties.GetCustProp(custProps, fldSwitch.DisplayName);
                if (custProp == null)
                {
                    custProp = MMUtils.CreateCustomProp(custProps, fldSwitch.DisplayName, fldSwitch.SPName, 
                        aTopic, true, schema);
                }
                if (custProp != null)
                {
                    // Only strip the SPID from Lookup, Number and Calculated values
                    //^ 14411
                    if (SPUtils.IsSPLookupProperty(fldSwitch, schema) || SPUtils.IsSPNumberProperty(fldSwitch, schema)
                        || SPUtils.IsSPCalculatedProperty(fldSwitch, schema))
                    {
                        SPFieldVal = SPUtils.StripSPID(SPFieldVal, false);
                    }
                    updateTopicCustomPropVal(custProp, SPFieldVal);
                }
            }
            finally
            {
                ComUtilities.Release(custProp);
                ComUtilities.Release(custProps);
            }
            return rt;
        }
        /// <summary>
        /// Converts the string to the property's format type and writes it only when it differs
        /// from the current value, which avoids a needless set. Colour, masked, link and unknown
        /// types are never written.
        /// </summary>
        private static void updateTopicCustomPropVal(CustomProperty custProp,
            String SPFieldVal)
        {
            // a null value clears the custom property
            if (SPFieldVal == null)
            {
                custProp.Value = null;
                return;
            }

            // Only interested in setting the val back to custProp
            MmCustomPropertyFormatType mmCPType = custProp.CustomPropertyFormat.FormatType;
            switch (mmCPType)
            {
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeBoolean:
                    bool boolBufferVal = MMSPTranslator.
                        ConvertBoolSPtoMM(SPFieldVal);
                    // An empty display value makes the code skip the comparison and write the
                    // value, so a property with no value yet is always set.
                    if (custProp.DisplayValue != "" && (bool)custProp.Value == boolBufferVal)
                    {
                        // nothing to do here
                    }
                    else
                    {
                        custProp.Value = boolBufferVal;
                    }
                    break;
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeCurrency:
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypePercentage:
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeReal:
                    // Currency, percentage and real values all go through the same double
                    // conversion.
                    double dblBufferVal = NumberBase.SPNumberToDouble(
                        SPFieldVal, -1);
                    if (custProp.Value != null && (double)custProp.Value == dblBufferVal)
                    {
                        // nothing to do here
                    }
                    else
                    {
                        custProp.Value = dblBufferVal;
                    }
                    break;
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeDateAndTime:
                    DateTime dtTimestampVal = MMSPTranslator.
                        ConvertDateTimeSPtoMM(SPFieldVal);
                    // The full timestamp is compared, so a change in time alone causes a write.
                    if (custProp.Value != null && (DateTime)custProp.Value == dtTimestampVal)
                    {
                        // nothing to do here
                    }
                    else
                    {
                        custProp.Value = dtTimestampVal;
                    }
                    break;
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeDate:
                    DateTime tsDate = MMSPTranslator.
                        ConvertDateTimeSPtoMM(SPFieldVal);
                    // Only the date part is stored and compared. An SP value at 14:30 on a given
                    // day matches a stored value of midnight on that day, and no write happens.
                    DateTime dtDateVal = tsDate.Date;
                    if (custProp.Value != null && ((DateTime)custProp.Value).Date == dtDateVal)
                    {
                        // nothing to do here
                    }
                    else
                    {
                        custProp.Value = dtDateVal;
                    }
                    break;
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeTime:
                    DateTime tsTime = MMSPTranslator.
                        ConvertDateTimeSPtoMM(SPFieldVal);
                    if (custProp.Value != null && (DateTime)custProp.Value == tsTime)
                    {
                        // nothing to do here
                    }
                    else
                    {
                        custProp.Value = tsTime;
                    }
                    break;
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeInteger:
                    int iVal = MMSPTranslator.
                        ConvertIntSPtoMM(SPFieldVal);
                    if (custProp.Value != null && (int)custProp.Value == iVal)
                    {
                        // nothing to do here
                    }
                    else
                    {
                        custProp.Value = iVal;
                    }
                    break;
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeMultiLineText:
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeText:
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeList:
                    // Multi-line, text and list types all store the string unchanged; a reference
                    // or ordinal string comparison decides whether to write.
                    String sVal = (String)SPFieldVal;
                    if ((String)custProp.Value != sVal)
                    {
                        custProp.Value = sVal;
                    }
                    break;
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeColor:
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeMaskedField:
                case MmCustomPropertyFormatType.mmCustomPropertyFormatTypeFileOrFolderLink:
                    break;
                default:
                    break;
            }
            return;
        }

        /// <summary>
        /// The context is cloned because TranslateFromSP keeps changing the shared one. The
        /// recorded error keeps the property and item names as they were when the failure happened.
        /// </summary>
        static void handlePropertyError(CommandErrors errors, SharePointContext spContext, string details)
        {
            SharePointContext contextCopy = (SharePointContext)spContext.Clone();
            details = Res.ErrMsg_UpdatingTopicProperty + "  " + details;
            CommandError cmdErr = new CommandError(details, contextCopy, null);
            errors.Add(cmdErr);
        }
		
		#region type conversions
        /// <summary>
        /// Null gives false; any other string is left to Utils.ConvertStrToBool.
        /// </summary>
        public static bool ConvertBoolSPtoMM(String strVal)
        {
            bool returnVal = false;
            if (strVal != null)
            {
                returnVal = Utils.ConvertStrToBool(strVal);
            }
            return returnVal;
        }

        /// <summary>
        /// True becomes "1" and false becomes "0".
        /// </summary>
        public static String ConvertBoolMMtoSP(bool boolVal)
        {
            String returnVal = "0";
            if (boolVal == true)
            {
                returnVal = "1";
            }
            return returnVal;
        }

        /// <summary>
        /// Parses a SP date time value.  A null or blank value gives the MM null date.
        /// </summary>
        /// <param name="spDateTime"></param>
        /// <returns></returns>
        public static DateTime ConvertDateTimeSPtoMM(String spDateTime)
        {
            DateTime dtVal;
            if (spDateTime == null)
            {
                dtVal = MMUtils.GetMMNullDate();
            }
            else if (Utils.IsBlank(spDateTime))
            {
                dtVal = MMUtils.GetMMNullDate();
            }
            else
            {
                // DateTime.Parse uses the current culture and throws FormatException on text it
                // cannot read. Callers in this class let that exception reach their own catch.
                DateTime tempVal = DateTime.Parse(spDateTime);
                dtVal = tempVal;
            }
            return dtVal;
        }

        /// <summary>
        /// function to determine if a SP Date Time value is 'the same' as a 
        /// MM DateTime value.  Both being null counts as equal, otherwise
        /// only the dates are compared.
        /// </summary>
        /// 
        /// <param name="MMDateTime"></param>
        /// <param name="SPDateTimeValue"></param>
        /// <returns></returns>
        public static bool AreMMandSPDatesEqual(DateTime MMDateTime, string SPDateTimeValue)
        {
            // Two null dates count as equal, and one null with one set date counts as different.
            // Otherwise only the calendar dates are compared, so 09:00 and 17:00 on the same day
            // are equal.
            bool boolVal = true;
            // can use IsMMDateNull() because with the newer MM's, this simply tests for 
            // DateTime NullValue which is Q1-1601
            if (MMUtils.IsMMDateNull(MMDateTime) && SPUtils.IsSPDateNull(SPDateTimeValue))
            {
                boolVal = true;
            }
            else if (MMUtils.IsMMDateNull(MMDateTime) || SPUtils.IsSPDateNull(SPDateTimeValue))
            {
                boolVal = false;
            }
            else
            {
                boolVal = ConvertDateTimeSPtoMM(SPDateTimeValue).Date == MMDateTime.Date;
            }

            return boolVal;
        }

        public static String ConvertDateTimeMMtoSP(DateTime mmDateTime)
        {
            String rtVal = "";
            if (!MMUtils.IsMMDateNull(mmDateTime))
            {
                // The "s" format writes a sortable local time such as yyyy-MM-ddTHH:mm:ss, with no
                // offset. The MM null date gives an empty string.
                rtVal = mmDateTime.ToString("s");
            }
            return rtVal;
        }

        /// <summary>
        /// Converts a dataTime in the format like: 2011-11-23T14:07:39Z
        /// </summary>
        /// <param name="spDateTime"></param>
        /// <returns></returns>
        public static DateTime TranslateDateTimeSPtoMM(String spDateTime)
        {
            DateTime dtVal;
            if (spDateTime == null)
            {
                dtVal = MMUtils.GetMMNullDate();
            }
            else if (Utils.IsBlank(spDateTime))
            {
                dtVal = MMUtils.GetMMNullDate();
            }
            else
            {
                // For input ending in Z, as in the example above, DateTime.Parse converts the UTC
                // time to local time and returns a value of Local kind.
                dtVal = DateTime.Parse(spDateTime);
            }
            return dtVal;
        }

        public static double ConvertPercentSPtoMM(String percVal)
        {
            // Null and blank both give -1, the value that ConvertPercentMMtoSP turns back into an
            // empty string.
            double returnVal = 0;
            if (percVal == null)
            {
                returnVal = -1;
            }
            else if (Utils.IsBlank(percVal))
            {
                returnVal = -1;
            }
            else
            {
                returnVal = Number.SPNumberToPercentComplete(percVal);
            }
            return returnVal;
        }

        /// <summary>
        /// 16993 Converts a SP percent complete to the MM task percentage (0 - 100)
        /// </summary>
        /// <param name="spComplete"></param>
        /// <returns></returns>
        public static int ConvertTaskPercentSPtoMM(String spComplete)
        {
            int retVal = 0;
            if (spComplete == null)
            {
                retVal = 0;
            }
            else if (Utils.IsBlank(spComplete))
            {
                retVal = 0;
            }
            else
            {
                // A result of 1 or less is treated as a fraction and scaled by 100, so 0.25
                // becomes 25 and 1 becomes 100. A larger result such as 40 is kept as it is. The
                // cast truncates, so 0.567 becomes 56.
                double dblBufferVal = Number.SPNumberToPercentComplete(spComplete);
                if (dblBufferVal <= 1)
                {
                    dblBufferVal = dblBufferVal * 100;
                }
                retVal = (int)dblBufferVal;
            }
            return retVal;
        }

        /// <summary>
        /// Needs to return a SP number from MM's Percent
        /// Percentage has a MM_NULL == -1
        /// </summary>
        /// <param name="MMComplete"></param>
        /// <returns></returns>
        public static String ConvertTaskPercentMMtoSP(int MMComplete)
        {
            String returnVal = "";
            // -1 stands for no value and gives an empty string. Otherwise the percentage is turned
            // back into a fraction, so 75 becomes 0.75 before formatting.
            if (MMComplete == -1)
            {
                returnVal = "";
            }
            else
            {
                double dblBufferVal = Convert.ToDouble(MMComplete);
                dblBufferVal = dblBufferVal / 100;
                returnVal = Number.PercentCompleteToSPNumber(dblBufferVal);
            }
            return returnVal;
        }

        public static String ConvertPercentMMtoSP(double MMComplete)
        {
            String returnVal = "";
            // Unlike ConvertTaskPercentMMtoSP, the value is passed on without dividing by 100.
            if (MMComplete == -1)
            {
                returnVal = "";
            }
            else
            {
                returnVal = Number.PercentCompleteToSPNumber(MMComplete);
            }
            return returnVal;
        }

        public static int ConvertIntSPtoMM(String spInt)
        {
            int returnVal = 0;
            if (spInt != null)
            {
                // A null string gives 0, and the parsed double is then narrowed to Int16.
                double dblBufferVal = NumberBase.SPNumberToDouble(spInt, 0);
                try
                {
                    // Convert.ToInt16 rounds to the nearest whole number, with halves going to the
                    // even one, so 2.5 becomes 2. Values outside -32768 to 32767 throw
                    // OverflowException, which is mapped to -1.
                    returnVal = Convert.ToInt16(dblBufferVal);
                }
                catch (OverflowException)
                {
                    returnVal = -1;
                }
            }
            return returnVal;
        }

        public static String ConvertIntMMToSP(int mmInt)
        {
            // Convert.ToString formats with the current culture.
            return Convert.ToString(mmInt);
        }

        public static double ConvertDblSPtoMM(String spDbl)
        {
            double returnVal = 0.0;
            if (spDbl != null)
            {
                // Null gives 0.0; otherwise the value is parsed by NumberBase with 0 as the second
                // argument.
                returnVal = NumberBase.SPNumberToDouble(spDbl, 0);
            }
            return returnVal;
        }

        public static String ConvertDblMMtoSP(double mmDbl)
        {

            // Convert.ToString uses the current culture, so the decimal separator follows the
            // machine's settings.
            String rtVal = Convert.ToString(mmDbl);
            return rtVal;
        }

        public static String ConvertHtmlToMMXhtml(String html)
        {
            return html;
        }

        public static MmTaskPriority ConvertPrioritySPtoMM(SortedList<string, BaseColumn> schema,
            String spPriority)
        {
            MmTaskPriority rt = _defaultPriority;
            // A blank priority gives mmTaskPriorityNone rather than the default priority.
            if (Utils.IsBlank(spPriority))
            {
                rt = MmTaskPriority.mmTaskPriorityNone;
            }
            else
            {
                // assumes the choices of the column are in the same
                // order as the MM priorities
                List<string> choices = SPUtils.GetColumnChoices(schema, "Priority");
                if (choices != null)
                {
                    // The value's position in the Priority column's choices picks the MM priority.
                    // With choices High, Normal, Low, the value Normal gives index 1. A value not
                    // in the list gives -1, which is passed to GetPriorityByIndex as it is.
                    int idx = choices.IndexOf(spPriority);
                    rt = MMUtils.GetPriorityByIndex(idx);
                }
            }
            return rt;
        }

        public static String ConvertPriorityMMtoSP(SortedList<string, BaseColumn> schema, MmTaskPriority priority)
        {
            List<string> choices = SPUtils.GetColumnChoices(schema, "Priority");
            return "1";
        }


        /// <summary>
        /// Null gives an empty string; otherwise the SP ID is stripped, with true as the flag.
        /// </summary>
        public static String ConvertResourcesSPtoMM(String spVal)
        {
            String retVal = "";
            if (spVal == null)
            {
                retVal = "";
            }
            else
            {
                // 19177 failure to strip spid here make it difficult to find the user in MM
                // MM can't correctly interpret the resources with SPID inthe 
                // displayName
                retVal = SPUtils.StripSPID(spVal, true);
            }
            return retVal;
        }

        /// <summary>
        /// Compares the whole MM value, ignoring case, with each resource's display name after one
        /// trailing ';' is dropped. The IDs of all matching resources are joined with ';'. For the
        /// value "Team A", resources "team a;" with ID 7 and "Team A" with ID 9 give "7;9". An
        /// empty value or a null list gives an empty string.
        /// </summary>
        public static String ConvertResourcesMMtoSP(CustomResources crl, String mmVal)
        {
            String retVal = "";
            if (mmVal != null && mmVal.Length > 0)
            {
                String searchVal = mmVal.ToLowerInvariant();
                if (crl != null)
                {
                    foreach (CustomResource res in crl)
                    {
                        String tmpName = res.DisplayName.ToLowerInvariant();
                        if (tmpName.EndsWith(";"))
                        {
                            tmpName = tmpName.Substring(0, tmpName.Length - 1);
                        }
                        if (searchVal == tmpName)
                        {
                            if (retVal.Length > 0)
                            {
                                retVal += ";";
                            }
                            retVal += res.ResourceId;
                        }
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// mm notes contains line endings '\r\n' and characters &amp;, &lt;, &gt; .  sharepoint
        /// needs these characters escaped as html and the notes wrapped in a div
        /// </summary>
        /// <param name="notes"></param>
        /// <returns></returns>
        public static string ConvertMultiLineMMtoSP(string notes)
        {
            // Null stays null. Text that is empty after trimming is returned as an empty string,
            // without a div wrapper.
            if (notes == null)
            {
                return null;
            }
            string rtVal = notes.Trim();
            if (rtVal.Length > 0)
            {
                rtVal = ConvertTextMMtoSP(rtVal);
                // The div is added only where missing, so text that already starts or ends with a
                // div is not wrapped twice.
                if (!rtVal.StartsWith("<div>"))
                {
                    rtVal = "<div>" + rtVal;
                }
                if (!rtVal.EndsWith("</div>"))
                {
                    rtVal = rtVal + "</div>";
                }
            }
            return rtVal;
        }

        public static string ConvertTextMMtoSP(string text)
        {
            if (text == null)
            {
                return null;
            }
            StringBuilder tempNotes = new StringBuilder(text);
            // The ampersand is replaced first so the entities added by the later replacements are
            // not escaped again.
            tempNotes.Replace("&", "&amp;");
            tempNotes.Replace("<", "&lt;");
            tempNotes.Replace(">", "&gt;");
            tempNotes.Replace("\"", "&quot;");
            // CRLF is replaced before a lone CR so that each Windows line break gives one <br>. A
            // bare LF is not replaced.
            tempNotes.Replace("\r\n", "<br>");
            tempNotes.Replace("\r", "<br>");
            tempNotes.Replace("\x0B", "<br>");
            // A tab becomes two non-breaking spaces.
            tempNotes.Replace("\t", "&nbsp;&nbsp;");
            return tempNotes.ToString().Trim();
        }

        public static string ConvertTextSPtoMM(string text)
        {
            if (text == null)
            {
                return "";
            }
            StringBuilder tempNotes = new StringBuilder(text);
            // Only lowercase "<br>" is turned into a line break. A tab written out as two &nbsp;
            // comes back as two spaces.
            tempNotes.Replace("<br>", Environment.NewLine);
            tempNotes.Replace("<br>", Environment.NewLine);
            tempNotes.Replace("&amp;", "&");
            tempNotes.Replace("&lt;", "<");
            tempNotes.Replace("&gt;", ">");
            tempNotes.Replace("&nbsp;", " ");
            tempNotes.Replace("&quot;", "\"");
            return tempNotes.ToString().Trim();
        }

        public static string ConvertMultiLineSPtoMM(string spNotes)
        {
            // Null and empty both give an empty string.
            if (spNotes == null || spNotes.Length == 0)
            {
                return "";
            }
            spNotes = spNotes.Trim();
            if (spNotes.StartsWith("<div>"))
            {
                // Removes the five characters of "<div>" at the start and the six characters of
                // "</div>" at the end, and then undoes the escaping done by ConvertTextMMtoSP.
                spNotes = spNotes.Substring(5);
            }
            if (spNotes.EndsWith("</div>"))
            {
                spNotes = spNotes.Substring(0, spNotes.Length - 6);
            }
            spNotes = MMSPTranslator.ConvertTextSPtoMM(spNotes);
            return spNotes;
        }
		#endregion
	}
}
