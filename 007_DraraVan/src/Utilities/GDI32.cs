using System;
using System.Runtime.InteropServices;

namespace DraraVan.Utilities
{
	/// <summary>
	/// This class implements the calls to the microsoft Graphic Display Interface (GDI) dll for freeing resources
	/// </summary>
	public sealed class GDI32
	{
		/// <summary>
		/// Deletes resources
		/// </summary>
		/// <param name="hObject">The resource handle</param>
		/// <returns>Whether the resource was deleted</returns>
		[DllImport("gdi32.dll")]
		public static extern bool DeleteObject(IntPtr hObject);
		/// <summary>
		/// Private constructor so this holder of static native calls is never instantiated.
		/// </summary>
		private GDI32(){}
	}
}
