using System;
using System.Text;

namespace DraraVan.Utilities {
  /// <summary>
  /// A collection of general purpose utilities.
  /// </summary>
  public class General {
    private static string ensureScheme(string textUri) {
      string ret = textUri.ToLower();
      Uri uri = null;
      try {
        uri = new Uri(ret);
      }
      catch (Exception ex) {
        // Ignore exceptions as we are just in the process of
        // attempting to form valid uris.
        Logger.LogException(ex);
      }

      if (uri != null) {
        return uri.ToString();
      }

      // add a valid scheme
      ret = ret.Replace(@"\", "/");
      if (!ret.StartsWith("://")) {
        ret = "://" + ret;
      }
      if (!ret.StartsWith("http")) {
        ret = "http" + ret;
      }
      return ret;
    }

    /// <summary>
    /// Removes some known list/library argument from the end of the uri if found (SitePages, Lists, Shared Documents/), and returns
    /// a string that terminates in a '/'
    /// </summary>
    public static Uri EnsureContainerUri(Uri uri) {
      // Most of our clients are not robust enough to provide a complete path to a page
      // with its .aspx argument.  They should know how to find their document library.
      // This cleans off the .aspx.

      string absolutePath = uri.AbsolutePath.ToLower();
      // A trailing page such as "/sites/a/sitepages/home.aspx" is cut back to
      // "/sites/a/sitepages/", in lower case like the rest of the path.
      if (absolutePath.EndsWith("aspx")) {
        int i = absolutePath.LastIndexOf(@"/");
        if (i < 0) {
          absolutePath = @"/";
        }
        else {
          // The path stays lower case here, matching the lower case searches below.
          absolutePath = absolutePath.Substring(0, i + 1);
        }
      }

      // Make sure that the path terminates with a '/'.  We don't check that this is a valid
      // server path.  This is the responsibility of the caller. 
      if (!absolutePath.EndsWith("/")) {
        absolutePath += "/";
      }

      // remove standard arguments
      string find = "lists/";
      // The path is truncated at the first match, which drops everything after it, so
      // "/a/lists/tasks/" becomes "/a/".
      int ix = absolutePath.IndexOf(find);
      if (ix != -1) {
        absolutePath = absolutePath.Substring(0, ix);
      }

      find = "shared%20documents/";
      ix = absolutePath.IndexOf(find);
      if (ix != -1) {
        absolutePath = absolutePath.Substring(0, ix);
      }

      find = "shared documents/";
      ix = absolutePath.IndexOf(find);
      if (ix != -1) {
        absolutePath = absolutePath.Substring(0, ix);
      }

      find = "sitepages/";
      // Only this search uses the last occurrence, so an earlier "sitepages/" segment stays in
      // place.
      ix = absolutePath.LastIndexOf(find);
      if (ix != -1) {
        absolutePath = absolutePath.Substring(0, ix);
      }

      // The query and fragment of the incoming uri are not carried over to the built uri.
      UriBuilder builder = new UriBuilder(uri.Scheme, uri.Host, uri.Port, absolutePath);
      return builder.Uri;
    }

    public static Uri BuildContainerUri(string textUri) {
      // Some of our clients will supply URIs without the scheme.  This is their decision (they were seldom
      // the builders of the site URI).  This method tries to interpret the uri to create a coherent pointer
      // to a library or list.
      string builtUri = ensureScheme(textUri);

      // ensure forward slashes
      builtUri = builtUri.Replace('\\', '/');

      // Count the number of segments in the incoming uri.  We count only the segements.  We ignore any query clauses.

      int lastSlash = builtUri.LastIndexOf("/");
      Uri uri = null;
      try {
        uri = new Uri(builtUri);
      }
      catch (Exception ex) {
        Logger.LogException(ex);
        return null;
      }

      // A last segment holding a dot is treated as a page and removed, so ".../site/default.aspx"
      // becomes ".../site/". Any other last segment gets a trailing '/' added.
      if (uri.AbsolutePath.Length > 1) {
        if (lastSlash < builtUri.Length - 1) {
          // Terminate the string at this point.  Check if the last segment is actually a .aspx page.
          int lastDot = builtUri.LastIndexOf(".");
          if (lastDot > lastSlash) {
            builtUri = builtUri.Substring(0, lastSlash + 1);
          }
          else {
            builtUri += "/";
          }
        }

        try {
          uri = new Uri(builtUri);
        }
        catch (UriFormatException ex) {
          Logger.LogException(ex);
          return null;
        }
      }
      return uri;
    }

    /// <summary>
    /// Build a new Uri that has all of its '\' slashes replaced with '/'
    /// </summary>
    public static Uri SlashesForward(Uri uri) {
      if (uri == null) {
        return null;
      }

      // replace each with the new "/" character
      string absolute = uri.AbsoluteUri;
      // The output is built one character at a time. A Uri that already uses '/' comes back
      // unchanged.
      string newAbsolute = "";
      foreach (char c in absolute) {
        if (c == '\\') {
          newAbsolute += '/';
        }
        else {
          newAbsolute += c;
        }
      }
      return new Uri(newAbsolute);
    }

    /// <summary>
    /// Returns the last segment of the uri.  Any directories within the URI will no longer
    /// be recognized as such.  They are merely the name of documents at that point.
    /// </summary>
    /// <returns>'/' terminating string if a container; no path termination if the last item.</returns>
    public static string LastSegment(Uri uri) {
      if (uri == null) {
        return "";
      }
      if (uri.Segments.Length == 0) {
        return "";
      }

      string text = uri.Segments[uri.Segments.Length - 1];

      // some or all of this has already been done by the Uri object, but they removed the ability
      // to set the slash position after construction, so try to get rid of them (unless they are
      // part of the filename for some reason).
      if (text.StartsWith("/")) {
        text = text.Substring(1);
      }
      if (text.EndsWith("/")) {
        text = text.Substring(0, text.Length - 1);
      }
      return text;
    }

    public static Uri ChopLastSegment(Uri uri) {
      string base1 = uri.AbsoluteUri;
      string trailer = uri.Segments.Length > 0 ? uri.Segments[uri.Segments.Length - 1] : "";

      // now remove the trailer
      base1 = base1.Substring(0, base1.Length - trailer.Length);

      if (!base1.EndsWith("/")) {
        base1 = base1 + "/";
      }

      return new Uri(base1);
    }

    public static string Unescape(string s) {
      if (s == null) {
        return "";
      }
      char[] chArray = new char[s.Length];
      int index = 0;
      int num2 = 0;
      while (index < s.Length) {
        // Each "%XX" sequence decodes to one character, so the output is never longer than the
        // input. This means a buffer the size of the input is enough.
        if (Uri.IsHexEncoding(s, index)) {
          chArray[num2++] = Uri.HexUnescape(s, ref index);
        }
        else {
          chArray[num2++] = s[index++];
        }
      }
      return new string(chArray, 0, num2);
    }

    /// <summary>
    /// Escape any characters that are Unicode in len based on a
    /// % followed by the integer ord(c) in hex.  Default method of escaping generates 3 more 
    /// characters than the original uri.  Might also encode other characters than the ones used by SharePoint, but should 
    /// be OK.
    /// </summary>
    public static string Escape(string s) {
      if (s == null) {
        return "";
      }

      // a sufficient size for the buffer
      char[] buffer16 = new char[s.Length * 3];

      // no try/catch required because of the size of the buffer
      int b16ix = 0;
      // Each character produces at most three output characters, which is what the buffer of
      // triple size allows for. Characters not in the list, including non-ASCII ones, are copied
      // unchanged.
      for (int i = 0; i < s.Length; ++i) {
        // incredibly, the space does not convert to a '%' of its own accord, so we add a parenthetical test for it.
        if (s[i] == '%' || s[i] == ' ' || s[i] == '/' || s[i] == '\\' || s[i] == ':' || s[i] == '*' || s[i] == '?' || s[i] == '>' || s[i] == '<' || s[i] == '|' || s[i] == '[' || s[i] == ']' || s[i] == '\'') {
          string stuff = Uri.HexEscape(s[i]); // unilaterally creates a string starting with % per the SharePoint standard
          char[] tmpHex = stuff.ToCharArray();
          buffer16[b16ix++] = tmpHex[0];
          buffer16[b16ix++] = tmpHex[1];
          buffer16[b16ix++] = tmpHex[2];
        }
        else {
          buffer16[b16ix++] = s[i];
        }
      }

      return new string(buffer16, 0, b16ix);
    }

    /// <summary>
    /// Escape most characters that are Unicode in len based on a
    /// % followed by the integer ord(c) in hex.  Avoids encoding of certain characters used by html.
    /// </summary>
    public static string XMLEscape(string s) {
      if (s == null) {
        return "";
      }

      // a sufficient size for the buffer
      char[] buffer16 = new char[s.Length * 3];

      // no try/catch required because of the size of the buffer
      int b16ix = 0;
      for (int i = 0; i < s.Length; ++i) {
        // incredibly, the space does not convert to a '%' of its own accord, so we add a parenthetical test for it.
        if (s[i] == '%'  || s[i] == '/' || s[i] == '\\' || s[i] == '>' || s[i] == '<' || s[i] == '[' || s[i] == ']' || s[i] == '\'' || s[i] == '"') {
          string stuff = Uri.HexEscape(s[i]); // unilaterally creates a string starting with % per the SharePoint standard
          char[] tmpHex = stuff.ToCharArray();
          buffer16[b16ix++] = tmpHex[0];
          buffer16[b16ix++] = tmpHex[1];
          buffer16[b16ix++] = tmpHex[2];
        }
        else {
          buffer16[b16ix++] = s[i];
        }
      }

      return new string(buffer16, 0, b16ix);
    }

    public static string AmpDecoder(string s) {
      string result = s;

      int beginNomen = result.IndexOf("&#");
      while (beginNomen != -1) {
        int endNomen = result.IndexOf(";", beginNomen);
        if (endNomen == -1) {
          // No terminator.
          return result;
        }
        // Only decimal entities are handled. "&#65;" becomes "A", while a hexadecimal "&#x41;"
        // is left as it is. A value above 65535 is truncated by the char cast.
        string nomen = result.Substring(beginNomen + 2, endNomen - beginNomen - 2);
        int numeral;
        if (!int.TryParse(nomen, out numeral)) {
          beginNomen = result.IndexOf("&#", beginNomen + 1);
          continue;
        }
        char c = (char)numeral;

        string beginString = beginNomen == result.Length - 1 ? "" : result.Substring(0, beginNomen);
        string endString = endNomen == result.Length - 1 ? "" : result.Substring(endNomen + 1);

        result = beginString;
        result += c;
        result += endString;

        // The search restarts from the beginning each time. If a decoded character forms a new
        // "&#" with the text around it, that sequence is decoded too.
        beginNomen = result.IndexOf("&#");
      }
      return result;
    }

    public static string ComputeDisplayInitials(string displayName) {
      if (displayName == null) {
        return displayName;
      }
      // For "Ada Lovelace" the result is "AL". A name with no space comes back whole, and repeated
      // spaces leave empty tokens, which are skipped.
      if (displayName.IndexOf(" ") == -1) {
        // go with single name
        return displayName;
      }

      StringBuilder builder = new StringBuilder();
      string[] tokens = displayName.Split(new Char[] { ' ' });
      foreach (string token in tokens) {
        if (token.Length > 0) {
          builder.Append(token.Substring(0, 1));
        }
      }

      return builder.ToString();
    }

    /// <summary>
    /// Decides if given string is a number.  Decimal independent.
    /// </summary>
    /// <param name="s">an unknown string</param>
    /// <returns>can this be made a number</returns>
    public static bool IsNumber(string s) {
      // An empty string returns true. Char.IsNumber also accepts non-ASCII digits and numeric
      // symbols, but not a sign or a decimal point.
      for (int i = 0; i < s.Length; i++) {
        if (!Char.IsNumber(s, i)) {
          return false;
        }
      }
      return true;
    }

    public static bool IsEmail(string email) {
      int atIndex = email.IndexOf("@");
      int dotIndex = 0;

      if (atIndex >= 0) {
        dotIndex = email.IndexOf(".", atIndex);
        if (dotIndex >= 0) {
          return true;
        }
      }

      return false;
    }
  }
}
