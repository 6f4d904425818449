/*
 * Releases COM object references without letting any failure reach the caller.
 */
namespace TelmeTro.MMActivation
{
    using System.Runtime.InteropServices;

    public class ActivationUtilities
    {
        /// <summary>
        /// Release a COM object, and catch any exceptions.
        /// </summary>
        public static int ComRelease(object reference)
        {
            int retval = 0;
            try
            {
                if ((reference != null) && reference.GetType().IsCOMObject)
                {
                    // Returns the remaining reference count; the result stays 0 for null, for
                    // non-COM objects, or when the release throws.
                    retval = Marshal.ReleaseComObject(reference);
                }
            }
            catch
            {
            }
            return retval;
        }
    }
} 
