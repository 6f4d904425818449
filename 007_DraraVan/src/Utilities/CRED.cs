using System;
using System.Runtime.InteropServices;
using System.Text;

namespace DraraVan.Utilities
{
	/// <summary>
	/// Implements the Microsoft Credentials utility class
	/// </summary>
	/// <remarks>
	/// This class makes the calls to the microsoft advapi32.dll to read and write credentials from the PC execution user
	/// </remarks>
	public sealed class CRED
	{
		/// <summary>
		/// The credential type to read/write.
		/// </summary>
		public enum CRED_TYPE : uint
		{
			/// <summary>
			/// These numbers are passed straight to the native credential calls, so they must keep
			/// these exact values.
			/// </summary>
			CRED_TYPE_GENERIC = 0x1,
			CRED_TYPE_DOMAIN_PASSWORD = 0x2,
			CRED_TYPE_DOMAIN_CERTIFICATE = 0x3,
			CRED_TYPE_DOMAIN_VISIBLE_PASSWORD = 0x4,
			CRED_TYPE_MAXIMUM = 0x5
		}
		
		/// <summary>
		/// The persistance to store the credentail
		/// </summary>
		public enum CRED_PERSIST : uint 
		{
			/// <summary>
			/// Stored with the credential and read back by the native API, so the numeric values
			/// must not change.
			/// </summary>
			CRED_PERSIST_SESSION = 0x1,
			CRED_PERSIST_LOCAL_MACHINE = 0x2,
			CRED_PERSIST_ENTERPRISE = 0x3
		}
		
		/// <summary>
		/// A structure that resolves to the Microsoft native credential structure
		/// </summary>
		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
		public struct NativeCredential
		{
			/// <summary>
			/// Sequential layout must mirror the native credential record field for field;
			/// reordering or retyping a field misreads everything after it. Strings stay as
			/// pointers and are read with Marshal.
			/// </summary>
			public uint Flags;
			public uint Type;
			public IntPtr TargetName;
			public IntPtr Comment;
			public System.Runtime.InteropServices.ComTypes.FILETIME LastWritten;
			public uint CredentialBlobSize;
			public IntPtr CredentialBlob;
			public uint Persist;
			public uint AttributeCount;
			public IntPtr Attributes;
			public IntPtr TargetAlias;
			public IntPtr UserName;
		}
		
		/// <summary>
		/// An alternate credential structure that also resolves to the Microsoft native credential structure
		/// </summary>
		public struct Credential
		{
			/// <summary>
			/// C# structs default to sequential layout, so this must keep the same order and sizes
			/// as NativeCredential; strings are marshalled as wide-character pointers for
			/// CredWriteW.
			/// </summary>
			public uint flags;
			public uint type;
			[MarshalAs( UnmanagedType.LPWStr )] 
			public string targetName;
			[MarshalAs( UnmanagedType.LPWStr )] 
			public string comment;
			public System.Runtime.InteropServices.ComTypes.FILETIME lastWritten;
			/// <summary>
			/// Size in bytes of the memory at credentialBlob, not a character count.
			/// </summary>
			public uint credentialBlobSize;
			public System.IntPtr credentialBlob;
			public uint persist;
			public uint attributeCount;
			public System.IntPtr credAttribute;
			[MarshalAs( UnmanagedType.LPWStr )] 
			public string targetAlias;
			[MarshalAs( UnmanagedType.LPWStr )] 
			public string userName;
		}

		/// <summary>
		/// Writes a credential to the Microsoft store for the specific PC user
		/// </summary>
		/// <param name="cred">The credential to store</param>
		/// <param name="flags">Any flags needed, typicall 0</param>
		/// <returns>Whether the credentials were successfully stored</returns>
		public static bool CredWrite(CRED.Credential cred,int flags)
		{
			return CredWriteNative(ref cred, flags);
		}

		[DllImport("advapi32", EntryPoint="CredWriteW", CharSet=CharSet.Unicode)] 
		private static extern bool CredWriteNative(ref CRED.Credential cred,int flags);

		/// <summary>
		/// Reads a credential from the store for the specific user
		/// </summary>
		/// <param name="target">The credential target/name</param>
		/// <param name="targeType">The type of the credential to read</param>
		/// <param name="flags">Any flags needed, typically 0</param>
		/// <param name="credentialPtr">The credential data structure to retrieve</param>
		/// <returns>Whether the credentials are found and available</returns>
		[DllImport("advapi32", EntryPoint="CredReadW", CharSet=CharSet.Unicode, SetLastError=true)] 
		public static extern bool CredRead(string target, CRED_TYPE targeType, int flags, out IntPtr credentialPtr);

		/// <summary>
		/// Resolves the user name from the native credential
		/// </summary>
		/// <param name="nc">The native credential structure</param>
		/// <returns>The user name</returns>
		public static string ResolveCredentialUserName(NativeCredential nc)
		{
			// Reads up to the first null character; a zero UserName pointer gives null rather than
			// an empty string.
			var username = Marshal.PtrToStringUni(nc.UserName);
			return username;
		}

		/// <summary>
		/// Resolves the password from the native credential
		/// </summary>
		/// <param name="nc">The native credential structure</param>
		/// <returns>The password</returns>
		public static string ResolveCredentialsPassword(NativeCredential nc)
		{
			// CredentialBlobSize counts bytes and each UTF-16 character takes two, so a 12-byte
			// blob yields six characters; the length is passed because the blob need not end in a
			// null.
			var password = Marshal.PtrToStringUni(nc.CredentialBlob, (int)nc.CredentialBlobSize / 2);
			return password;
		}

		/// <summary>
		/// Releases a native credential that was read from the store
		/// </summary>
		/// <param name="credentialPtr">The native credential pointer</param>
		/// <param name="nc">The native credential data structure that consumes the stored credential</param>
		public static void Release(IntPtr credentialPtr, NativeCredential nc)
		{
			var password = new StringBuilder();
			// One asterisk per UTF-16 character of the blob, so a 12-byte blob gives six.
			for(var iIndex = 0; iIndex < nc.CredentialBlobSize / 2;iIndex++)
			{
				password.Append("*");
			}

			nc.CredentialBlob = Marshal.StringToCoTaskMemUni(password.ToString());

			Marshal.DestroyStructure(credentialPtr, typeof(NativeCredential));
		}
	}
}
