namespace Elnerex.MmExcelExportAddIn
{
   using System.Collections.Generic;

   /// <summary>
   /// A class to maintain topic attribute header column ordering.
   /// We generate a list of topic attributes.  We need ot maintain order,
   /// but we also need to check whether an attribute is alread there
   /// when we are generating the list.
   /// </summary>
   internal class CustomAttributeNames
   {
      /// <summary>
      /// gets the count
      /// </summary>
      public int Count
      {
         get { return _names.Count; }
      }

      /// <summary>
      /// gets list of header names sorted by index.
      /// </summary>
      public string[] GetNamesSortedByIndex()
      {
         // Every stored index is a distinct insertion position from 0 to Count-1, so each array
         // slot is filled exactly once.
         string[] sortedNames = new string[_names.Count];
         foreach (KeyValuePair<string, int> pair in _names.Values)
         {
            sortedNames[pair.Value] = pair.Key;
         }
         return sortedNames;
      }

      /// <summary>
      /// adds a name.
      /// </summary>
      /// <param name="name">name to add</param>
      /// <returns>true if name is not already in the list.</returns>
      public bool Add(string name)
      {
         // Names are matched case-insensitively, so "Cost" and "cost" share one column, and the
         // header keeps the spelling first added.
         string lowerCaseName = name.ToLower();
         if (_names.ContainsKey(lowerCaseName))
         {
            return false;
         }

         // The index is the count before adding, so names get 0, 1, 2 in the order they are first
         // seen.
         _names.Add(lowerCaseName, new KeyValuePair<string, int>(name, _names.Count));
         return true;
      }

      /// <summary>
      /// gets index for column header name.
      /// </summary>
      /// <param name="name">column header name</param>
      /// <returns>index of the name</returns>
      public int IndexOfName(string name)
      {
         string lowerCasedName = name.ToLower();
         KeyValuePair<string, int> pair = new KeyValuePair<string, int>();
         if (_names.TryGetValue(lowerCasedName, out pair))
         {
            return pair.Value;
         }
         // -1 means the name was never added.
         return -1;
      }

      private Dictionary<string, KeyValuePair<string, int>> _names
         = new Dictionary<string, KeyValuePair<string, int>>(); 
   }
}
