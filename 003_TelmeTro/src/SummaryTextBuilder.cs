/*
 * Accumulates HTML definition-list fragments in one StringBuilder; each addTextLine call appends a
 * term or a description, and ToString returns everything appended so far.
 */
using System;
using System.Linq;
using System.Text;

namespace TelmeTro
{
    public class SummaryTextBuilder
    {
        private string _newlineString = Environment.NewLine.ToString();
        System.Text.StringBuilder summaryBuilder = new StringBuilder();
        public SummaryTextBuilder()
        {
        }

        public SummaryTextBuilder(string newlineString)
        {
        }

        public override string ToString()
        {
            return summaryBuilder.ToString();
        }

        public void addTextLine(string text, int newLineCount)
        {
            addTextLine(text, newLineCount, 0);
        }

        public void addTextLine(string text, int newLineCount, int indentCount)
        {
            // Empty text appends nothing, and null text throws here.
            if (text.Length > 0)
            {
                if (indentCount <= 0)
                {
                    // Text already holding a "<d" tag is appended unchanged; other text gets a
                    // "<dt>" prefix, so "Name" becomes "<dt>Name".
                    if (text.Contains("<d"))
                    {
                        summaryBuilder.Append(text);
                    }
                    else
                    {
                        string str = "";
                        str = str + "<dt>" + text;
                        summaryBuilder.Append(str);
                    }
                }
                else
                {
                    // Any positive indent gives the same result: indent 2 with "x" appends
                    // "<dd>x</dd>".
                    summaryBuilder.Append("<dd>" + text + "</dd>");
                }
            }
        }
    }
}
