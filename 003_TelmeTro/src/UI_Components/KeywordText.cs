using System;
using System.Collections.Generic;
using System.Windows.Forms;


namespace TelmeTro.UI_Components
{
  public partial class KeywordText : UserControl
  {

    /// <summary>
    /// Raised whenever the inner text box's text changes, whether typed or set in code; the sender
    /// is this control, not the text box.
    /// </summary>
    public event EventHandler TextChanged;

    Utils.KeyWordDelimiter _keywordDelim = Utils.KeyWordDelimiter.KeywordsInQuotes;

    public KeywordText()
    {
      InitializeComponent();
      txtKeywords.MaxLength = Utils.MaxFilterKeywordFieldLength;      
    }
       
    public List<string> KeywordValues 
    {
      get {return getKeywordValues();}
      set {ClearValues(); SetKeywordValues(value);}
    }

    public string Text
    {
      get { return txtKeywords.Text; }
      set { txtKeywords.Text = value; }
    }

    public Utils.KeyWordDelimiter Delimiter
    {
      get { return _keywordDelim; }
      set { _keywordDelim = value; }
    }

    public void AddKeyWord(string keyword)
    {
         addKeywordToTextBox(keyword);
    }
   
    /// <summary>
    /// Appends to any existing text rather than replacing it. Blank or whitespace-only entries are
    /// skipped. Returns false if any keyword fails to add or the loop throws, in which case the
    /// remaining keywords are not added.
    /// </summary>
    public bool SetKeywordValues(IEnumerable<string> keywordValues)
    {
      bool success = true;
      try
      {
        foreach (var keyword in keywordValues)
        {
          if (!Utils.IsBlank(keyword.Trim()))
          {
            if (!addKeywordToTextBox(keyword))
            {
              success = false;
            }
          }
        }
      }
      catch (Exception ex)
      {
        success = false;
        Logging.LogException(ex, "Error setting keyword values to keyword text control.");
      }

      return success;
    }

    public void ClearValues() 
    {
      txtKeywords.Text = "";
    }

    /// <summary>
    /// The result depends on the current Delimiter, so changing Delimiter re-parses the same text
    /// under the new rule.
    /// </summary>
    private List<string> getKeywordValues()
    {
      List<string> keywordValues = null;
      if (_keywordDelim == Utils.KeyWordDelimiter.KeywordsInQuotes) { //if keywords are delimited by quotes
        keywordValues = Utils.ParseKeywordListInQuotes(txtKeywords.Text); //extract values within the quotes
      }
      else { //else keywords are delimited by some other character
        keywordValues = Utils.ParseKeywordList(txtKeywords.Text, Utils.GetDelimiterString(_keywordDelim)); //parse keywords with delimiter
      }
      return keywordValues;
    }

    private bool addKeywordToTextBox(string keywordValue) 
    {
      bool success = true;
      try
      {         
        bool containsSpace = false;
        if (_keywordDelim == Utils.KeyWordDelimiter.KeywordsInQuotes)
        { //if keywords are delimited by quotes
          // A keyword with an inner space, such as red car, is wrapped in quotes so the quote
          // parser keeps it as one keyword.
          containsSpace = keywordValue.Trim().Contains(" "); //does the keyword contain spaces?
          if (containsSpace) 
          { //if the keyword contains spaces, then put quotes around it
            keywordValue = "\"" + keywordValue + "\"";
          }
          // The leading space is added even when the box is empty.
          txtKeywords.Text = txtKeywords.Text + " " + keywordValue; //and add it to the keyword text box
        }
        else
        { //else if the keywords are delimited with some other value...
          // No separator goes before the first keyword. With existing text a and delimiter string
          // D, adding b gives a, then D, then a space and b.
          string delim = (Utils.IsBlank(txtKeywords.Text)) ? "" : Utils.GetDelimiterString(_keywordDelim) + " ";
          txtKeywords.Text = txtKeywords.Text + delim + keywordValue; //add the keyword to the text box delimited by the delimiter
        }        
      }
      catch (Exception ex) 
      {
        Logging.LogException(ex, "Unable to add keyword - " + keywordValue);
        success = false;
      }

      return success;
    }
    

    /// <summary>
    /// Wired to txtKeywords.TextChanged in the designer.
    /// </summary>
    private void textBox1_TextChanged(object sender, EventArgs e)
    {
      if (TextChanged != null) { 
        TextChanged(this, e);
      }
    }

  }
}
