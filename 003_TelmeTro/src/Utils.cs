/*
 * Collects static helpers used across the add-in: keyword parsing, blank checks and string
 * cleanup, ListView and FlowLayoutPanel helpers, week and month date arithmetic, file attribute
 * and copy helpers, HTML tag detection, URL opening and fixed-argument string formatting. The only
 * mutable state is the lazily built default dialog font; the rest reads constants such as the
 * first and last weekday used by the week calculations. Many helpers wrap their work in try/catch,
 * send failures to Logging.LogException and return a fallback value (false, an empty string, a
 * default folder) instead of throwing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Text.RegularExpressions;
using System.IO;
using DraraVan.Utilities;


namespace TelmeTro
{
    /// <summary>
    /// Utility class for various and sundry methods.
    /// </summary>
    public class Utils
    {
        #region Public data

        /// <summary>
        /// Mapped to a delimiter string by GetDelimiterString; only Comma gives something other
        /// than a space there, and KeywordsInQuotes is handled by the separate
        /// ParseKeywordListInQuotes.
        /// </summary>
        public enum KeyWordDelimiter
        {
            Unknown = 0,
            None,
            KeywordsInQuotes,
            Comma,
            Whitespace
        }

        public const string SPConnectorRegistryName = @"Elnerex.TelmeTro";
        public const string DescrPlainTextSuffix = "PlainText";

        /// <summary>
        /// Read by GetFirstDayOfWeekDate and GetLastDayOfWeekDate; the week runs from this day to
        /// LastDayOfWeek, and the weekday numbers of the two ends decide the day offsets.
        /// </summary>
        public static readonly DayOfWeek FirstDayOfWeek = DayOfWeek.Sunday;
        public static readonly DayOfWeek LastDayOfWeek = DayOfWeek.Saturday;

        public static readonly int DefaultSummaryIndent = 5;
        public static readonly int MaxFilterTextFieldLength = 512;
        public static readonly int MaxFilterKeywordFieldLength = 512;
        
        #endregion Public data

        #region Keyword parsing functions

        /// <summary>
        /// Comma yields ","; Whitespace, None, Unknown and KeywordsInQuotes all yield a single
        /// space through the Whitespace case or the default case.
        /// </summary>
        public static string GetDelimiterString(KeyWordDelimiter delimiter)
        {
            string delimString = " ";

            switch (delimiter)
            {
                case KeyWordDelimiter.Comma:
                    delimString = ",";
                    break;

                case KeyWordDelimiter.Whitespace:
                    delimString = " ";
                    break;

                default:
                    delimString = " ";
                    break;
            }

            return delimString;
        }

        /// <summary>
        /// Every character of delim is a separator, each piece is trimmed, and pieces left empty
        /// are dropped; for example "a, b,,c" with "," gives a, b and c. A null keywordList throws.
        /// </summary>
        public static List<string> ParseKeywordList(string keywordList, string delim)
        {
            List<string> keyWords = new List<string>();

            string[] temp = keywordList.Split(delim.ToCharArray());
            foreach (string s in temp)
            {
                string trimmedKeyword = s.Trim();
                if (!Utils.IsBlank(trimmedKeyword))
                {
                    keyWords.Add(trimmedKeyword);
                }
            }

            return keyWords;
        }

        /// <summary>
        /// Splitting on the double quote puts quoted text at odd indexes and unquoted text at even
        /// ones; for example red "dark blue" green splits into "red ", "dark blue" and " green",
        /// giving red, dark blue as one keyword, and green.
        /// </summary>
        public static List<string> ParseKeywordListInQuotes(string keywordList)
        {
            List<string> keyWords = new List<string>();

            string[] temp = keywordList.Split('"');
            for (int index = 0; index < temp.Length; index++)
            {
                string trimmedKeyword = temp[index].Trim();
                if (!Utils.IsBlank(trimmedKeyword))
                {
                    // Odd index means the segment sat between a pair of quotes, so it is kept
                    // whole, spaces included.
                    if (Utils.IsOdd(index))
                    {
                        keyWords.Add(trimmedKeyword);
                    }
                    else
                    {
                        // Unquoted text is split on single spaces only, so each word becomes its
                        // own keyword.
                        string[] temp2 = trimmedKeyword.Split(' ');
                        foreach (string s in temp2)
                        {
                            keyWords.Add(s);
                        }
                    }
                }
            }

            return keyWords;
        }

        #endregion Keyword parsing functions

        #region To make working with controls easier

        /// <summary>
        /// Walks every item without stopping early, so with several items selected the last one in
        /// collection order is returned; a null or empty list, or one with nothing selected,
        /// returns null.
        /// </summary>
        public static ListViewItem GetSelectedListViewItem(ListView listView)
        {
            ListViewItem selectedItem = null;

            if (listView != null && listView.Items.Count > 0)
            {
                foreach (ListViewItem lvi in listView.Items)
                {
                    if (lvi.Selected)
                    {
                        selectedItem = lvi;
                    }
                }
            }

            return selectedItem;
        }

        /// <summary>
        /// Matching is case-insensitive and ignores surrounding whitespace: " yes " and "True" give
        /// true, while "no", "2" or an empty string give false. A null strVal throws on ToUpper.
        /// </summary>
        public static bool ConvertStrToBool(string strVal)
        {
            bool blnRet = false;

            string tempStr = strVal.ToUpper();
            switch (tempStr.Trim())
            {
                case "TRUE":
                case "YES":
                case "1":
                    blnRet = true;
                    break;

                default:
                    blnRet = false;
                    break;
            }

            return blnRet;
        }

        #endregion To make working with controls easier

        #region String manipulation routines

        /// <summary>
        /// A non-string argument gives false; a null passed through this overload is not a string
        /// either, so it also gives false, unlike the string overload.
        /// </summary>
        public static bool IsBlank(object o)
        {
            if (o is string)
                return IsBlank((string)o);
            else
                return false;
        }

        /// <summary>
        /// Same as the above function, but avoids the (object) cast
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static bool IsBlank(string s)
        {
            // Only null and the empty string count as blank; "  " is not blank, so callers that
            // need whitespace ignored trim first, as ParseKeywordList does.
            if (s == null)
            {
                return true;
            }

            if (s.Length == 0)
            {
                return true;
            }

            return false;
        }

        public static string StripNonNumeric(string s)
        {
            string res = String.Empty;

            // Each match is a single digit, so only digits are kept.
            // Example: "a1b2" gives "12".
            MatchCollection mc = Regex.Matches(s, @"([0-9])");
            foreach (Match m in mc)
            {
                res += m.ToString();
            }

            return res.Trim();
        }

        #endregion String manipulation methods

        #region General utility methods

        public static string GetAppName()
        {
            // The name comes from the resource class, so every caption and title built from it
            // changes with that resource string.
            return Res.AddInName;
        }

        /// <summary>
        /// Set the incoming form to the MMAI icon
        /// </summary>
        /// <param name="aSPAIForm"></param>
        /// <param name="isQuery"></param>
        public static void SetSPAIFormIcon(Form aSPAIForm, bool isQuery)
        {
            try
            {
                // The icon file path is chosen by MMUtils from isQuery; if the file cannot be
                // loaded the error is logged and the form keeps its current icon.
                aSPAIForm.Icon = new Icon(MMUtils.GetFormIconPath(isQuery));
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Unable to set wizard form icon");
            }
        }

        public static Environment.SpecialFolder GetSpecialFolderFromDisplayName(string specialFolder)
        {
            try
            {
                // Parsing ignores case, so "desktop" gives Environment.SpecialFolder.Desktop; a
                // null or unrecognized name lands in the catch and ApplicationData is returned
                // instead.
                return (Environment.SpecialFolder)Enum.Parse(typeof(Environment.SpecialFolder), specialFolder, true);
            }
            catch (Exception)
            {
                return Environment.SpecialFolder.ApplicationData;
            }
        }

        /// <summary>
        /// Converts an icon to an image.
        /// </summary>
        /// <param name="icon"></param>
        /// <returns></returns>
        public static Image IconToImage(Icon icon)
        {
            // The icon is drawn to a bitmap, handed over as a GDI bitmap handle, and rebuilt as an
            // Image from that handle.
            Image retImage = Image.FromHbitmap(icon.ToBitmap().GetHbitmap());
            return retImage;
        }

        #endregion General utility methods

        #region Routines to set/check DateTimes to null

        public static void SetDateToNull(ref DateTime dtVal)
        {
            // DateTime cannot be null, so DateTime.MinValue serves as the empty marker; IsDateNull
            // tests for the same value, and the two must stay in step.
            dtVal = DateTime.MinValue;
        }

        public static bool IsDateNull(DateTime dtVal)
        {
            return dtVal == DateTime.MinValue;
        }

        #endregion // Routines to set/check DateTimes to null

        #region About box

        public static void ShowAboutBox()
        {
            try
            {
                // Shown modally and centred on its parent; any failure while creating or showing
                // the form is logged and the call returns normally.
                UI_Components.frmAbout aboutBox = new UI_Components.frmAbout();
                aboutBox.StartPosition = FormStartPosition.CenterParent;
                aboutBox.ShowDialog();
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error showing the About box");
            }

        }

        #endregion About box

        #region HTML handling
        
        /// <summary>
        /// Determines if the string has tags (regardless of whether the tags are properly formed).
        /// </summary>
        /// <param name="description"></param>
        /// <returns></returns>
        public static bool ContainTags(string description)
        {
            // Stays false when the string is empty or only whitespace, or when anything throws,
            // such as a null description failing on Trim.
            bool flag = false;
            try
            {
                if (description.Trim().Length > 0)
                {
                    // Didn't have to use SGML-aware regular expression here, because we can actually be semi-lax in our matching.

                    // The first part of the regex matches the start tag, the second part matches anything up to
                    // the end tag, and the third part matches the end tag.

                    System.Text.RegularExpressions.Regex reStartAndEndTags = new System.Text.RegularExpressions.Regex(
                                  "<\\s*" +														   // Start with the '<' sign then 0 to many whitespace characters
                                  "([^ >]+)" +														// Start tag (group 1)
                                  "[^>]*" +													   // The rest of the contents of the start tag, up to the next >
                                  ">" +															   // Closing bracket
                                  ".*?" +		// (Reluctantly) add anything until, but not including, the start of the (to be expected end tag).  
                                  // Since it's reluctant (indicated by the ? in the above expression) it will try to use just as much of the string as 
                                  // it needs to get a match in the next section.
                                  "<\\s*" +														   // Start with the '<' sign then 0 to many whitespace characters
                                  "/\\s*" +														   // Add end tag indicator
                                  "\\1" +														   // Followed by the matching start tag (previously parsed)
                                  "\\s*" +														   // 0 to many whitespace chars
                                  ">"															   // And the closing bracket

                    );

                    // Needs a start tag and a closing tag with the same name: "<b>x</b>" matches,
                    // "<br>" and "<b>x</i>" do not. Without Singleline the lazy middle part does
                    // not cross line breaks, so "<p>a" and "b</p>" on separate lines do not match.
                    flag = reStartAndEndTags.IsMatch(description);
                }
            }

            catch (Exception ex)
            {
                Logging.LogException(ex, "Error checking whether the string has tags");
            }

            return flag;
        }


        /// <summary>
        /// Replaces every angle bracket, so "&lt;b&gt;" becomes "&amp;lt;b&amp;gt;"; a null value
        /// throws inside the try, is logged, and null is returned.
        /// </summary>
        public static string EscapeAngleBrackets(string value)
        {
            try
            {
                value = value.Replace("<", "&lt;");
                value = value.Replace(">", "&gt;");
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Error escaping angle brackets.");
            }

            return value; 
        }

        /// <summary>
        /// Drops one leading "&lt;div&gt;" and one trailing "&lt;/div&gt;" before looking for any
        /// closing-tag marker, so "&lt;div&gt;text&lt;/div&gt;" gives false while
        /// "&lt;div&gt;&lt;b&gt;x&lt;/b&gt;&lt;/div&gt;" gives true. Strings of two characters or
        /// fewer give false.
        /// </summary>
        public static bool ContainsRTF(string value)
        {
            if (value.Length > 2)
            {
                if (value.StartsWith("<div>"))
                    value = value.Substring(5);

                if (value.EndsWith("</div>"))
                    value = value.Substring(0, value.Length-6);
                
                return value.Contains("</");
            }

            return false;
        }
        #endregion HTML handling

        #region Miscellaneous Helpers
       
        /// <summary>
        /// Does nothing when the table is null or lacks the key.
        /// </summary>
        public static void RemoveTableItem(Hashtable spTopics, string key)
        {
            if (spTopics != null && spTopics.ContainsKey(key))
            {
                spTopics.Remove(key);
            }
        }

        /// <summary>
        /// DivRem leaves a remainder of 1 for positive odd values and -1 for negative ones, so 7
        /// and -3 both give true; 0 returns false before the division.
        /// </summary>
        public static bool IsOdd(int value)
        {
            //Handle 0 first so we don't have to wrap down below
            if (value == 0)
            {
                return false;
            }
            int intRemainder;
            System.Math.DivRem(value, 2, out intRemainder);
            return (intRemainder != 0);
        }

        public static string StripAmpersands(string input)
        {
            // Removes every ampersand, so "&File" becomes "File"; a null input throws.
            return input.Replace("&", "");
        }

        /// <summary>
        /// Clears only the read-only bit and writes the attributes back only when that bit was set,
        /// keeping hidden, archive and other flags. A missing file throws from File.GetAttributes
        /// and is not caught.
        /// </summary>
        public static void RemoveReadOnly(string path)
        {
            FileAttributes attributes = File.GetAttributes(path);
            if ((attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
            {
                attributes = removeAttribute(attributes, FileAttributes.ReadOnly);
                File.SetAttributes(path, attributes);
            }
        }

        public static void CopyFile(string fromPath, string toPath)
        {
            try
            {
                // File.Copy does not overwrite, so an existing target makes it throw; that error,
                // like any other, is logged with both paths and the method returns normally.
                File.Copy(fromPath, toPath);
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Unable to copy file.  From: '" + fromPath + "'.  To: '" + toPath + "'.");
            }
        }

        /// <summary>
        /// Wraps the input as given, so input that already contains quotes ends up with them
        /// nested.
        /// </summary>
        public static string PutInQuotes(string input)
        {
            return "\"" + input + "\"";
        }

        public static string StripWrappingQuotes(string value)
        {
            // Trims whitespace first so that quotes behind spaces are found; TrimStart and TrimEnd
            // then remove every leading and trailing quote, not just one, so a value of two
            // quotes, then a, then two quotes becomes a, while quotes inside the value stay.
            value = value.Trim();
            if (value.StartsWith("\""))
                value = value.TrimStart("\"".ToCharArray());
            if (value.EndsWith("\""))
                value = value.TrimEnd("\"".ToCharArray());

            return value;
        }

        public static void ShowAdvancedOptions()
        {
            // Shown modally; the result of the dialog is not read.
            UI_Components.frmNonPublicSettings frmNPS = new UI_Components.frmNonPublicSettings();
            frmNPS.ShowDialog();
        }

        public static void DebugWriteLine(string message)
        {

            try
            {
                string keyName = "ADDTOSEND";
                if (!Utils.IsBlank(keyName) && message.StartsWith(keyName))
                {
                }
            }
            catch 
            {
            }


        }
        #endregion // Miscellaneous Helpers

        #region Private helpers

        private static FileAttributes removeAttribute(FileAttributes attributes, FileAttributes attributesToRemove)
        {
            // Clears the given bits by ANDing with their complement; bits not named in
            // attributesToRemove are kept.
            return attributes & ~attributesToRemove;
        }

        #endregion Private helpers 

        #region ListView Helper Methods

        /// <summary>
        /// Helper method to perform most common listview checking operations.
        /// Checks the apporopriate item based on its key in the Items collection.
        /// </summary>
        /// <param name="aListView"></param>
        /// <param name="itemKey"></param>
        public static bool CheckListViewItem(ListView aListView, string itemKey)
        {
            // The result comes from the item overload, which returns false when given null; an
            // empty list returns false without a lookup.
            bool itemChecked = false;
            if (aListView.Items.Count > 0)
            {
                ListViewItem anItem = aListView.Items[itemKey];
                itemChecked=CheckListViewItem(anItem);
            }

            return itemChecked;

        }

        /// <summary>
        /// Helper method to perform most common listview checking operations.
        /// Checks the apporopriate item based on its index in the Items collection.
        /// </summary>
        /// <param name="aListView"></param>
        /// <param name="itemIndex"></param>
        public static bool CheckListViewItem(ListView aListView, int itemIndex)
        {
            bool itemChecked = false;

            if (aListView.Items.Count > 0)
            {
                // Count > 0 only guards against an empty list; an index outside 0 to Count - 1
                // still throws from the collection.
                ListViewItem anItem = aListView.Items[itemIndex];
                itemChecked = CheckListViewItem(anItem);
            }

            return itemChecked;
        }

        /// <summary>
        /// Helper method to perform most common listview checking operations.
        /// Checks the given item.
        /// </summary>
        /// <param name="aListViewItem"></param>
        public static bool CheckListViewItem(ListViewItem aListViewItem)
        {
            bool itemChecked = false;
            if (aListViewItem != null)
            {
                // Setting Checked raises the ListView's item-check events just as a click would.
                aListViewItem.Checked = true;
                itemChecked = true;
            }

            return itemChecked;
        }

        #endregion ListView Helper Methods

        #region Flow Panel Helpers

        //These helpers are to aid in dealing with the flowpanel.
        //There is a resize event that doesn't seem to work correctly, so we'll just do it manually.

        public static void ResizeFlowChildren(FlowLayoutPanel flowPanel)
        {
            // The last control is stretched to the panel's right edge less a 5-pixel margin; with
            // a panel 300 wide and the control's Left at 120, its width becomes 175. Other
            // children keep their widths.
            int margin = 5;
            Control lastControl;
            if(flowPanel.Controls.Count>0)
            {
                lastControl = flowPanel.Controls[flowPanel.Controls.Count - 1];
                lastControl.Width = flowPanel.Width - margin - lastControl.Left;
            }
        }

        #endregion Flow Panel Helpers

        #region Date Calculation Helpers

        #region Default date methods

        public static DateTime GetFirstDayOfWeekDate(DateTime referenceDate)
        {
            // Weekday numbers run from Sunday 0 to Saturday 6, so a Wednesday (3) gives 0 - 3 = -3
            // days and lands on the Sunday before; the time of day is kept.
            double intervalAmt = (int)FirstDayOfWeek - (int)referenceDate.DayOfWeek;

            DateTime returnDate = referenceDate.AddDays(intervalAmt);
            return returnDate;
        }

        public static DateTime GetLastDayOfWeekDate(DateTime referenceDate)
        {
            // A Wednesday (3) gives 6 - 3 = 3 days ahead, the following Saturday; the time of day
            // is kept.
            double intervalAmt = (int)LastDayOfWeek - (int)referenceDate.DayOfWeek;

            DateTime returnDate = referenceDate.AddDays(intervalAmt);
            return returnDate;
        }

        public static DateTime GetFirstDayOfMonth(DateTime referenceDate)
        {
            // Built from year and month only, so the result is at midnight.
            DateTime returnDate = new DateTime(referenceDate.Year, referenceDate.Month, 1);
            return returnDate;
        }

        public static DateTime GetLastDayOfMonth(DateTime referenceDate)
        {
            // DaysInMonth accounts for leap years, giving 29 for February in a leap year and 28
            // otherwise; the result is at midnight.
            int daysInMonth = DateTime.DaysInMonth(referenceDate.Year,referenceDate.Month);
            DateTime returnDate = new DateTime(referenceDate.Year, referenceDate.Month, daysInMonth);
            return returnDate;
        }

        #endregion Default date methods

        #endregion Date Calculation Helpers

        #region Font Helpers

        /// <summary>
        /// Public and shared by all callers; GetDefaultDialogFont creates it on first use, and a
        /// value assigned here beforehand is returned instead.
        /// </summary>
        public static System.Drawing.Font DefaultDialogFont = null;        

        public static Font GetDefaultDialogFont()
        {
            if (DefaultDialogFont == null)
            {
                // Created once at 8 points, and the same instance is handed to every caller
                // afterwards.
                DefaultDialogFont = new Font("MS Shell Dlg 2", 8);
            }

            return DefaultDialogFont;
        }
        #endregion //font helpers

        #region URL helpers
        public static string PrepareUrl(string url)
        {
            try
            {
                // Any failure to build the URI, including a null or malformed url, returns an
                // empty string instead of throwing.
                Uri myUri = DraraVan.Utilities.General.BuildContainerUri(url);
                return myUri.ToString();
            }
            catch
            {
                return "";
            }
        }

        public static bool OpenInExternalBrowser(Uri anUri)
        {
            // A null Uri throws here, before the string overload's try block.
            return OpenInExternalBrowser(anUri.AbsoluteUri);
        }

        public static bool OpenInExternalBrowser(string anUrl)
        {
            bool success = true;
            try
            {
                // Hands the string to Process.Start; any failure is logged with the URL and
                // reported as false.
                System.Diagnostics.Process.Start(anUrl);
            }
            catch (Exception ex)
            {
                Logging.LogException(ex, "Unable to open URL in external browser.  URL = '" + anUrl + "'.");
                success = false;
            }

            return success;
        }



        #endregion

        #region String Format Helpers

        public static string StringFormat(string format, string arg0)
        {
            // The shorter overloads pad the missing arguments with empty strings, so "{0}-{1}"
            // with only "a" gives "a-"; a placeholder beyond {2} throws FormatException.
            return StringFormat(format, arg0, "", "");
        }

        public static string StringFormat(string format, string arg0, string arg1)
        {
            return StringFormat(format, arg0, arg1, "");
        }

        public static string StringFormat(string format, string arg0, string arg1, string arg2)
        {
            return string.Format(format, arg0, arg1, arg2);
        }

        #endregion String Format Helpers


    }
}
