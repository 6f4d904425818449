using System;
using System.Text;

namespace TelmeTro
{
    /// <summary>
    /// SimpleTextBuilder provides helpful string appending functionality.
    /// </summary>
    public class SimpleTextBuilder
    {
        StringBuilder summaryBuilder = new StringBuilder();
        /// <summary>
        /// establishing the newline string.
        /// </summary>
        string _newlineString =
           // will be like "\n" on unix, "\r\n" on windoze,
           Environment.NewLine.ToString();

        public SimpleTextBuilder()
        {
        }

        /// <summary>
        /// The given string replaces the platform newline for every line break this builder adds.
        /// </summary>
        public SimpleTextBuilder(string newlineString)
        {
            _newlineString = newlineString;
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
            // Pads with indentCount spaces; zero adds no padding and a negative count throws.
            summaryBuilder.Append(" ".ToCharArray()[0], indentCount);
            summaryBuilder.Append(text);


            // A newLineCount of zero or less appends no line break, so the next call continues on
            // the same line.
            for (int i = 0; i < newLineCount; i++)
            {
                summaryBuilder.Append(_newlineString);
            }
        }
    }
}
