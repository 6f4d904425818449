/*
 * Discussion list data that adds Title, Subject and Body to the required columns of the base
 * class.
 */
using System.Collections.Generic;
using DraraVan.Columns;
using DraraVan.Utilities;

namespace DraraVan.Data
{
    public class DiscussionData : BaseData
    {
        public const string cTitle = "Title";
        public const string cSubject = "Subject";
        public const string cBody = "Body";

        public readonly string[] cBaseDiscussionColumns = { cTitle, cSubject, cBody }; 
        public override List<string> RequiredColumnNames
        {
            get
            {
                // Builds a new list on each get, copied from the base list, so appending leaves
                // the base list unchanged; base names come first, then the three discussion
                // columns.
                List<string> columns = new List<string>(base.RequiredColumnNames);
                foreach (string s in cBaseDiscussionColumns)
                        columns.Add(s);
                return columns;
            }
        }

        public DiscussionData()
        {
        }
    }
}
