using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;

using DraraVan.Utilities;
using DraraVan.WSSViews;

namespace DraraVan.Connectors
{
	/// <summary>
	/// A view of a list: its Name (the view ID), display name and page address from the view
	/// collection, and its query and fields once read with Views GetView.
	/// </summary>
	public class View : BaseConnector
	{
		public const string cQuery = "Query";
		public const string cViewFields = "ViewFields";
		public const string cDisplayName = "DisplayName";
		public const string cDefaultView = "DefaultView";

		public event BaseConnector.DraraVanSharePointCallback ReadCompleted;

		private string mDisplayUrl = "";
		private string mQuery = "";
		private string mFields = "";

		public string DisplayUrl { get { return mDisplayUrl; } }
		public bool IsDefault { get; set; }
		/// <summary>
		/// The inner markup of the view's Query element.
		/// </summary>
		public string Query { get { return mQuery; } }
		/// <summary>
		/// The inner markup of the view's ViewFields element.
		/// </summary>
		public string Fields { get { return mFields; } }

		public View(IActivityReporter activityReporter, List list, XmlNode node)
			: base(activityReporter, list, node)
		{
			mActivityReporter = activityReporter;
			build(node);
		}

		protected override void build(XmlNode node)
		{
			var name = node.Attributes[cName];
			if (name == null)
			{
				mSuccess = false;
				return;
			}
			mID = name.Value;
			var displayName = node.Attributes[cDisplayName];
			mDisplayName = displayName == null ? "" : displayName.Value;
			var url = node.Attributes[cUrl];
			mDisplayUrl = url == null ? "" : url.Value;
			var defaultView = node.Attributes[cDefaultView];
			IsDefault = defaultView != null && defaultView.Value.ToUpper() == "TRUE";

			foreach (XmlNode child in node)
			{
				if (child.Name == cQuery)
					mQuery = child.InnerXml;
				else if (child.Name == cViewFields)
					mFields = child.InnerXml;
			}
		}

		/// <summary>
		/// The active field switches that are not among the view's fields are added to them, so
		/// the items read carry every switched field.
		/// </summary>
		private void addFieldSwitches(List<FieldSwitch> fieldSwitches)
		{
			if (fieldSwitches == null)
				return;
			var sb = new StringBuilder(mFields);
			foreach (FieldSwitch fs in fieldSwitches)
			{
				string fieldRef = string.Format(@"<FieldRef Name=""{0}"" />", fs.SPName);
				if ((fs.FromService || fs.ToService) && mFields.IndexOf(@"""" + fs.SPName + @"""") == -1)
					sb.Append(fieldRef);
			}
			mFields = sb.ToString();
		}

		private Views createService()
		{
			var viewService = new Views();
			setAuthentication(viewService);
			viewService.Url = generateURL(mUri, cWSSViewsASMX);
			viewService.Proxy = generateProxy();
			return viewService;
		}

		/// <summary>
		/// Reads the view's query and fields; ReadCompleted is raised with the result.
		/// </summary>
		public bool Read(List<FieldSwitch> fieldSwitches)
		{
			initializeCallStates();
			Views viewService = createService();
			viewService.GetViewCompleted += delegate(object sender, GetViewCompletedEventArgs e)
			{
				try
				{
					build(e.Result);
					addFieldSwitches(fieldSwitches);
				}
				catch (Exception ex)
				{
					mSuccess = false;
					Message = ex.InnerException != null ? ex.InnerException.Message : ex.Message;
					Logger.LogException(ex);
				}
				if (ReadCompleted != null)
					ReadCompleted(this);
			};
			try
			{
				viewService.GetViewAsync(mContainer.ID, mID, getListAsyncID());
			}
			catch (Exception ex)
			{
				mSuccess = false;
				Logger.LogException(ex);
			}
			finally
			{
				viewService.Dispose();
			}
			return mSuccess;
		}

		public bool ReadSynchronous()
		{
			initializeCallStates();
			Views viewService = createService();
			try
			{
				build(viewService.GetView(mContainer.ID, mID));
			}
			catch (Exception ex)
			{
				mSuccess = false;
				Message = ex.Message;
				Logger.LogException(ex);
			}
			finally
			{
				viewService.Dispose();
			}
			return mSuccess;
		}
	}
}
