/*
 * Describes how one field maps between two names, with a display name, a description and flags for
 * sending to and taking from the service, and serializes lists of these as text. Each record is
 * "TDName,SPName,DisplayName,Description,ToService,FromService;", with the flags written as "1" or
 * "0". ToHashtable and ToList split a saved string on ';' and parse each non-empty record. The
 * display name and description are kept encoded so their commas and semicolons cannot break that
 * format.
 */
using System.Collections;
using System.Collections.Generic;
using System.Text;

namespace DraraVan.Utilities
{
    public class FieldSwitch
    {
        #region private:
        private string mTDName = "";
        private string mSPName = "";
        private string mDisplayName = "";
        private string mDescription = "";
        private bool mToService;
        private bool mFromService;
        private bool mInView;
        private bool mIsMissing;
        private bool mIsUpdatable;
        private bool mIsDefaultValue;

        /// <summary>
        /// Swaps ',' for '~' and ';' for '^', so "a,b;c" is stored as "a~b^c"; decode reverses it.
        /// </summary>
        private string encode(string s)
        {
            var encoded = s.Replace(",", "~");

            return encoded.Replace(";", "^");
        }

        private string decode(string s)
        {
            var decoded = s.Replace("~", ",");

            return decoded.Replace("^", ";");
        }
        #endregion

        public string TDName
        {
            get { return mTDName; }
        }

        public string SPName
        {
            get { return mSPName; }
        }

        public string DisplayName
        {
            get { return mDisplayName == null ? "" : decode(mDisplayName); }
            set { if (value != null) mDisplayName = encode(value); }
        }

        public string Description
        {
            get { return mDescription == null ? "" : decode(mDescription); }
            set { if (value != null) mDescription = encode(value); }
        }

        public bool ToService
        {
            get { return mToService; }
            set { mToService = value; }
        }

        public bool FromService
        {
            get { return mFromService; }
            set { mFromService = value; }
        }

        /// <summary>
        /// True when either direction is on; setting it turns both directions on or off together.
        /// </summary>
        public bool IsActive
        {
            get { return mToService || mFromService; }
            set { mToService = value; mFromService = value;}
        }

        public bool IsMissing
        {
            get { return mIsMissing;}
            set { mIsMissing = value; }
        }

        public bool IsUpdatable
        {
            get { return mIsUpdatable; }
            set { mIsUpdatable = value; }
        }

        public bool InView
        {
            get { return mInView; }
            set { mInView = value; }
        }

        public bool IsDefaultValue
        {
            get { return mIsDefaultValue;}
            set { mIsDefaultValue = value; }
        }

        /// <summary>
        /// Segments with fewer than five fields leave every member at its default: empty names and
        /// both flags false.
        /// </summary>
        public FieldSwitch(string segment)
        {
            if (segment.EndsWith(";"))
                segment = segment.Substring(0, segment.Length - 1);

            var parts = segment.Split(new[] { ',' });

            if (parts.Length >= 5)
            {
                mTDName       = parts[0];
                mSPName       = parts[1];
                // Saved text is already encoded and, after the splits, holds no ',' or ';', so the
                // setters' encode leaves it unchanged.
                DisplayName   = parts[2];
                Description   = parts[3];
                ToService     = parts[4] == "1";
                // The sixth field is optional; without it FromService is false.
                FromService   = parts.Length > 5 && parts[5] == "1";
            }
        }

        public FieldSwitch(string tdName, string spName, string displayName, bool toService, bool fromService)
        {
            if (tdName != null)
                mTDName = tdName;

            if (spName != null)
                mSPName = spName;
            // A null display name falls back to tdName.
            if (displayName != null)
                mDisplayName = encode(displayName);
            else
                mDisplayName = mTDName;
            mToService = toService;
            mFromService = fromService;
        }

        public override string ToString()
        {
            // A switch with no TDName serializes to an empty string and so is dropped from a saved
            // list; InView, IsMissing, IsUpdatable and IsDefaultValue are never written. Example:
            // ("Due", "DueDate", "Due, date", true, false) gives "Due,DueDate,Due~ date,,1,0;".
            if (mTDName.Length > 0)
            {
                var ostr = mTDName;
                ostr += ",";
                ostr += mSPName;
                ostr += ",";
                ostr += mDisplayName;
                ostr += ",";
                ostr += mDescription;
                ostr += ",";
                ostr += mToService ? "1" : "0";
                ostr += ",";
                ostr += mFromService ? "1" : "0";
                ostr += ";";

                return ostr;
            }

            return "";
        }

        public static string ToString(List<FieldSwitch> fieldSwitches)
        {
            var builder = new StringBuilder();
            
            foreach (var fieldSwitch in fieldSwitches)
                builder.Append(fieldSwitch.ToString());

            return builder.ToString();
        }

        // fields need to be saved separated by semicolons
        public static Hashtable ToHashtable(string fieldSwitches)
        {
            var theProps = new Hashtable();
            var parts = fieldSwitches.Split(new[] {';'});

            // Empty parts, such as the one after a trailing ';', are skipped; records that share a
            // TDName overwrite earlier ones, so the last one is kept.
            foreach (var part in parts)
                if (part.Length > 0)
                {
                    var p = new FieldSwitch(part);

                    theProps[p.TDName] = p;
                }

            return theProps;
        }

        // fields need to be saved separated by semicolons
        public static List<FieldSwitch> ToList(string fieldSwitches)
        {
            var theProps = new List<FieldSwitch>();
            var parts = fieldSwitches.Split(new[] { ';' });

            // Unlike ToHashtable, this keeps every record, duplicates included, in saved order.
            foreach (var part in parts)
                if (part.Length > 0)
                {
                    var p = new FieldSwitch(part);

                    theProps.Add(p);
                }

            return theProps;
        }
    }
}
