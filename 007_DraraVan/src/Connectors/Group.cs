/*
 * Defines a Member subtype that can hold other members, kept in a string-keyed sorted list. Every
 * constructor forwards its arguments unchanged to Member.
 */
using System;
using System.Collections.Generic;
using DraraVan.Utilities;
using System.Xml;

namespace DraraVan.Connectors
{
	public class Group : Member
	{
        #region public interface

        #region constructors

        public Group(IActivityReporter activityReporter, Uri uri) : base(activityReporter, uri) { }
        public Group(IActivityReporter activityReporter, BaseConnector container, XmlNode n) : base(activityReporter, container, n) { }
        public Group(IActivityReporter activityReporter, BaseConnector container, string id) : base(activityReporter, container, id) { }

		#endregion

        /// <summary>
		/// Get the saved list of members
		/// </summary>
		public SortedList<string, Member> Members
		{
			get { return mMembers; }
		}
		#endregion

		#region private members

		/// <summary>
		/// Created with the object, so Members never returns null; the collection is sorted by key,
		/// and adding a duplicate key throws ArgumentException.
		/// </summary>
		private SortedList<string, Member> mMembers = new SortedList<string, Member>();

		#endregion
	}
}
