/*
 * Provides the application's central error path: it shows an exception to the user, logs it, and
 * builds readable summaries of failed SharePoint commands. A summary is built from the first error
 * of a command's error list. It puts together a localized description of the operation that
 * failed, an optional error-code text, the error's own details, and a context line. That context
 * line lists the site, list, view, item or property names that matter for that operation. Context
 * pieces are joined with a comma delimiter, and the trailing comma is cut off after trimming.
 */
using System;
using System.Collections.Generic;
using System.Text;

using DraraVan;
using TelmeTro.Commands;




namespace TelmeTro
{
  public class ErrorHandling
  {
    /// <summary>
    /// Appended after every context piece and stripped once from the end of the finished context
    /// line; the strip removes exactly this string's length, so it assumes the delimiter carries no
    /// surrounding spaces.
    /// </summary>
    private static readonly string _spContextDelimiter = ",";

    /// <summary>
    /// Shows the exception first, then logs it; any failure in either step is caught below so that
    /// error handling itself never throws to the caller.
    /// </summary>
    public static void HandleException(Exception exception)
    {
      try
      {
        UIMessaging.ShowEx(exception);
        Logging.LogException(exception);
      }
      catch(Exception ex)
      {
        // If the message box or the first log call fails, this second log attempt records the new
        // exception; LogException catches its own failures and reports them in a MessageBox.
        Logging.LogException(ex, "Error handling exception.");
      }
    }
    
    /// <summary>
    /// Unlike the single-argument overload, this has no guard of its own, and the message box is
    /// optional while logging is always attempted.
    /// </summary>
    public static void HandleException(Exception ex, string message, bool displayMessage)
    {
      if (displayMessage)
        UIMessaging.ShowEx(ex, message);
      Logging.LogException(ex, message);
    }


    public static string GetErrorSummary(ISPCommand syncCommand)
    {
      // Expects a non-null command; only its Errors collection is used.
      return GetErrorSummary(syncCommand.Errors);
    }

    public static string GetErrorSummary(CommandErrors cmdErrors)
    {
      // A null or empty error collection yields an empty string; otherwise only the first error is
      // summarised, and any later errors are ignored.
      if (cmdErrors != null && cmdErrors.Count > 0)
      {
        return GetErrorSummary(cmdErrors.Items[0]);
      }
      return "";
    }

    /// <summary>
    /// Only PriorityOutOfRange produces text, and for that code errorData must hold at least one
    /// element; every other code returns an empty string.
    /// </summary>
    public static string GetModelessErrorMessage(CommandErrors.ErrorCode errCode, object[] errorData)
    {
      string message = "";
      switch (errCode)
      {
        case CommandErrors.ErrorCode.PriorityOutOfRange:
          string priority = errorData[0].ToString();
          // The same priority value fills both format arguments, so the resource string can name
          // it in two places.
          message = string.Format(Res.SPModeless_ErrMsgPriorityOutOfRange, priority, priority);
          break;
      }
      return message;
    }
    
    /// <summary>
    /// Layout: the operation heading followed by a blank line, then the error text and the details
    /// each followed by two spaces, then a blank line and the context. For example, a failed
    /// ReadList with details "Timeout" and site and list names gives the operation text, a blank
    /// line, "Timeout  ", a blank line, and then the site and list pieces. Each part is skipped
    /// when blank, so missing pieces leave no empty headings.
    /// </summary>
    public static string GetErrorSummary(CommandError cmdError)
    {
      StringBuilder sbSummary = new StringBuilder();

      string operation = getOperationDetail(cmdError.Operation);
      string error = getErrorDetail(cmdError.Error);
      string details = cmdError.Details;
      string context = getPertinentContext(cmdError.Operation, cmdError.SPContext);

      if (!Utils.IsBlank(operation.Trim()))
      {
        sbSummary.Append(operation);
        sbSummary.Append(Environment.NewLine.ToString());
        sbSummary.Append(Environment.NewLine.ToString());
      }
      if (!Utils.IsBlank(error.Trim()))
      {
        sbSummary.Append(error + "  ");
      }
      if (!Utils.IsBlank(details.Trim()))
      {
        sbSummary.Append(details + "  ");
      }
      if (!Utils.IsBlank(context.Trim()))
      {
        sbSummary.Append(Environment.NewLine.ToString() + Environment.NewLine.ToString() + context);
      }

      return sbSummary.ToString();
    }


    /// <summary>
    /// Maps the failed operation to a localized heading. Several operations share one resource
    /// (GetLists and ReadList, RetrieveItems and SyncSite, both UpdateMapPart operations).
    /// </summary>
    private static string getOperationDetail(CommandErrors.SPOperation operation)
    {
      string message = "";
      switch (operation)
      {
        case CommandErrors.SPOperation.CancelCommand:
          message = Res.ErrMsg_CancellingCommand;
          break;
        case CommandErrors.SPOperation.DeleteTopics:
          message = Res.ErrMsg_DeleteSPTopics;
          break;
        case CommandErrors.SPOperation.GetItemRTF:
          message = Res.ErrMsg_ConvertingToRTF;
          break;
        case CommandErrors.SPOperation.GetLists:
          message = Res.ErrMsg_ReadingSPLists;
          break;
        case CommandErrors.SPOperation.GetMembers:
          message = Res.ErrMsg_GettingMembers;
          break;
        case CommandErrors.SPOperation.GetSubSites:
          message = Res.ErrMsg_RetrieveSubsites;
          break;
        case CommandErrors.SPOperation.GetSiteInfo:
          message = Res.ErrMsg_GettingSiteInfo;
          break;
        case CommandErrors.SPOperation.ReadList:
          message = Res.ErrMsg_ReadingSPLists;
          break;
        case CommandErrors.SPOperation.ReadView:
          message = Res.ErrMsg_ReadingSPListView;
          break;
        case CommandErrors.SPOperation.ReadViews:
          message = Res.ErrMsg_ReadingSPListViews;
          break;
        case CommandErrors.SPOperation.RefreshMapPart:
          message = Res.ErrMsg_RefreshingMapPartGeneral;
          break;
        case CommandErrors.SPOperation.RetrieveItems:
          message = Res.ErrMsg_RetrievingSPItems;
          break;
        case CommandErrors.SPOperation.SearchSite:
          message = Res.ErrMsg_PerformingContentSearch;
          break;
        case CommandErrors.SPOperation.SyncList:
          message = Res.ErrMsg_ReadListItems;
          break;
        case CommandErrors.SPOperation.SyncSite:
          message = Res.ErrMsg_RetrievingSPItems;
          break;
        case CommandErrors.SPOperation.TestConnection:
          message = Res.ErrMsg_ConnectingToSP;
          break;
        case CommandErrors.SPOperation.UpdateItem:
          message = Res.ErrMsg_UpdatingTopic;
          break;
        case CommandErrors.SPOperation.UpdateMapPartListTopics:
          message = Res.ErrMsg_UpdatingMapPartFiles;
          break;
        case CommandErrors.SPOperation.UpdateMapPartTopics:
          message = Res.ErrMsg_UpdatingMapPartFiles;
          break;
        case CommandErrors.SPOperation.CreateItem:
          message = Res.ErrMsg_AddingItemToSP;
          break;
        // Unlisted operations, such as DeleteTopics is not, fall here only if absent above; an
        // empty heading makes GetErrorSummary omit the heading and its blank line.
        default:
          message = "";
          break;
      }
      return message;
    }

    /// <summary>
    /// Only CantGetSite has text, and it is a fixed English string rather than a resource; all
    /// other codes add nothing to the summary.
    /// </summary>
    private static string getErrorDetail(CommandErrors.ErrorCode error)
    {
      string message = "";
      switch (error)
      {
        case CommandErrors.ErrorCode.CantGetSite:
          message = "Unable to get SharePoint site.";
          break;
        default:
          message = "";
          break;
      }
      return message;
    }

    /// <summary>
    /// Chooses which parts of the SharePoint context are relevant to the failed operation, for
    /// example the view name only for ReadView and the item name for item-level operations.
    /// </summary>
    private static string getPertinentContext(CommandErrors.SPOperation operation, TelmeTro.Data.SharePointContext spContext)
    {
      string message = "";
      switch (operation)
      {
        case CommandErrors.SPOperation.GetItemRTF:
          message = createContextDetails(spContext, true, true, false, true);
          break;
        case CommandErrors.SPOperation.GetLists:
          message = createContextDetails(spContext, true, false, false, false);
          break;
        case CommandErrors.SPOperation.GetMembers:
          message = createContextDetails(spContext, true, false, false, false);
          break;
        case CommandErrors.SPOperation.GetSubSites:
          message = createContextDetails(spContext, true, false, false, false);
          break;
        case CommandErrors.SPOperation.ReadList:
          message = createContextDetails(spContext, true, true, false, false);
          break;
        case CommandErrors.SPOperation.ReadView:
          message = createContextDetails(spContext, true, true, true, false);
          break;
        case CommandErrors.SPOperation.ReadViews:
          message = createContextDetails(spContext, true, true, false, false);
          break;
        case CommandErrors.SPOperation.SearchSite:
          message = createContextDetails(spContext, true, false, false, false);
          break;
        case CommandErrors.SPOperation.SyncList:
          message = createContextDetails(spContext, true, true, false, false);
          break;
        case CommandErrors.SPOperation.SyncSite:
          message = createContextDetails(spContext, true, false, false, false);
          break;
        case CommandErrors.SPOperation.TestConnection:
          message = createContextDetails(spContext, true, false, false, false);
          break;
        case CommandErrors.SPOperation.UpdateItem:
          message = createContextDetails(spContext, true, true, false, true);
          break;
        case CommandErrors.SPOperation.CreateItem:
          message = createContextDetails(spContext, true, true, false, true);
          break;
        case CommandErrors.SPOperation.UpdateMapPartListTopics:
          message = createContextDetails(spContext, true, true, false, false);
          break;
        default:
          // Operations without their own case (CancelCommand, DeleteTopics, RefreshMapPart,
          // UpdateMapPartTopics, and any other) get the widest context: site, list, item and
          // property.
          message = createContextDetails(spContext, true, true, false, true, true);
          break;
      }
      return message;
    }

    /// <summary>
    /// Shorthand that never includes the property name.
    /// </summary>
    private static string createContextDetails(TelmeTro.Data.SharePointContext spContext, bool includeSite, bool includeList, bool includeView, bool includeItem)
    {
      return createContextDetails(spContext, includeSite, includeList, includeView, includeItem, false);
    }
    
    /// <summary>
    /// Any exception while reading the context, such as a null spContext, is caught and logged, and
    /// the method then returns an empty string instead of failing the summary.
    /// </summary>
    private static string createContextDetails(TelmeTro.Data.SharePointContext spContext, bool includeSite, bool includeList, bool includeView, bool includeItem, bool includeProperty)
    {
      string message = "";
      try
      {
        StringBuilder sbContext = new StringBuilder();

        if (includeSite)
        {
          sbContext.Append(createContextPiece(Res.ItemType_Site, spContext.SiteName));
        }

        if (includeList)
        {
          sbContext.Append(createContextPiece(Res.ItemType_List, spContext.ListName));
        }
        if (includeView)
        {
          sbContext.Append(createContextPiece(Res.ItemType_View, spContext.ViewName));
        }
        if (includeItem)
        {
          sbContext.Append(createContextPiece(Res.ItemType_Item, spContext.ItemName));
        }
        if (includeProperty)
        {
          sbContext.Append(createContextPiece(Res.ItemType_Property, spContext.PropertyName));
        }

        // Trimming removes the two trailing spaces of the last piece, so the string now ends with
        // the delimiter itself.
        message = sbContext.ToString().Trim();

        if (message.EndsWith(_spContextDelimiter.Trim()))
        {
          // Drops that final delimiter: "Site: A,  List: B," becomes "Site: A,  List: B".
          message = message.Remove(message.Length - _spContextDelimiter.Length, _spContextDelimiter.Length);
        }
      }
      catch(Exception ex)
      {
        // Logged with Log rather than LogException, so only the message text is recorded and no
        // stack trace.
        Logging.Log("Error creating error context details.  " + ex.Message);
      }
      return message;
    }

    /// <summary>
    /// Blank names produce no piece at all, so absent parts leave no empty "Type: " entries.
    /// </summary>
    private static string createContextPiece(string itemType, string itemName)
    {
      string message = "";
      if (!Utils.IsBlank(itemName))
      {
        // Each piece ends with the delimiter plus two spaces, which separates it from the next
        // piece.
        message = itemType + ": " + itemName + _spContextDelimiter + "  ";
      }
      return message;
    }
  }
}
