using System;
using System.Runtime.InteropServices;

namespace TelmeTro {
  /// <summary>
  /// Yup, there is a whole section of utilities dedicated to working with
  /// COM components :)
  /// </summary>
  public static class ComUtilities {
    /// <summary>
    /// Returns the remaining reference count, or 0 when the object is null, is not a COM object, or
    /// the release throws.
    /// </summary>
    public static int Release(object reference) {
      int returnValue = 0;
      try {
        //Don't bother with memory allocation too much.
        if (reference != null && reference.GetType().IsCOMObject) {
          // Lowers the runtime wrapper's count by one. The wrapper stays usable until the count
          // reaches zero.
          returnValue = Marshal.ReleaseComObject(reference);
        }
      } catch (Exception ex) {
        Logging.LogException(ex, "Error attempting to release com object.  " + ex.Message);
      }
      return returnValue;
    }
    /// This returns the Release method forcefully. So if there are five references to a COM object, then calling the 
    /// FinalRelease method on it will cause the Release method to be called on it five times.
    public static void FinalRelease(object reference) {
      try {
        if (reference != null && reference.GetType().IsCOMObject) {
          // Sets the wrapper's count to zero. Any other .NET references to the same wrapper become
          // unusable after this.
          Marshal.FinalReleaseComObject(reference);
        }
      } catch (Exception ex) {
        Logging.LogException(ex, "Error attempting to release com object.  " + ex.Message);
      }
    }
  }
}
