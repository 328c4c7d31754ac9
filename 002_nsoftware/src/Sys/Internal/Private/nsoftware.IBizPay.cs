/*
 * Wraps native Windows calls for error reporting, SSPI message protection, CryptoAPI keys and
 * crypt32 certificate stores, choosing desktop libraries or the Windows CE coredll exports from
 * Environment.OSVersion.Platform. Native buffers are handled by pinning managed arrays or by
 * freeing system-allocated memory straight after copying it out. Failures surface to callers as
 * IBizPayException, which strips chained LibraryException wrappers but keeps their error code. At
 * design time, ModalUITypeEditor.EditValue builds a form through CreateForm, shows it as a dialog
 * and reads the result back through GetValue, which CertificateUITypeEditor uses to pick a
 * Certificate.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using nsoftware.Sys.Internal.Public;
using nsoftware.Sys.Internal.Private;
using LibraryException = nsoftware.core.LibraryException;
using ibp41c = nsoftware.Sys.Internal.Public.ibp41c;
using ibp41a = nsoftware.Sys.Internal.Public.ibp41a;
using ibp41i = nsoftware.Sys.Internal.Public.ibp41i;
using ibp41x = nsoftware.Sys.Internal.Public.ibp41x;
using ibp41h = nsoftware.Sys.Internal.Public.ibp41h;
using ibp41f3 = nsoftware.core.ibp41f3;
using ibp41km = nsoftware.core.ibp41km;

namespace nsoftware.Sys.Internal.Private {
	/// <summary>
	/// Static helpers around the thread's last Win32 error. Every public method branches on the
	/// platform: Win32NT and WinCE each have their own import, and any other platform throws
	/// SystemException.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	internal sealed class Win32ErrorHelper {
		/// <summary>
		/// Paired declarations of the same exports. The plain name binds to the desktop library and
		/// the CE suffix binds to coredll.dll, so each entry point is loaded only when its branch
		/// runs.
		/// </summary>
		private static class Unsafe {
			[DllImport("Kernel32.dll", EntryPoint="GetLastError")] internal static extern int GetLastError();
			[DllImport("coredll.dll", EntryPoint="GetLastError")] internal static extern int GetLastErrorCE();
			[DllImport("Kernel32.dll", EntryPoint="SetLastError")] internal static extern void SetLastError(int errcode);
			[DllImport("coredll.dll", EntryPoint="SetLastError")] internal static extern void SetLastErrorCE(int errcode);
			[DllImport("Kernel32.dll", EntryPoint="FormatMessage", CharSet=CharSet.Auto)] 
			internal static extern int FormatMessage(int flags, IntPtr source, int messageId, int languageId, ref IntPtr buffer, int size, IntPtr arguments);
			[DllImport("coredll.dll", EntryPoint="FormatMessage", CharSet=CharSet.Auto)] 
			internal static extern int FormatMessageCE(int flags, IntPtr source, int messageId, int languageId, ref IntPtr buffer, int size, IntPtr arguments);
			[DllImport("Kernel32.dll", EntryPoint="LocalFree")] internal static extern IntPtr LocalFree(IntPtr mem);
			[DllImport("coredll.dll", EntryPoint="LocalFree")] internal static extern IntPtr LocalFreeCE(IntPtr mem);
		}
		/// <summary>
		/// Returns the native last-error value for the calling thread. Win32Windows, Unix and
		/// similar platforms fall to the default branch and throw rather than returning 0.
		/// </summary>
		internal static int GetLastError() {
			switch (System.Environment.OSVersion.Platform) {
				case System.PlatformID.Win32NT:
					return Unsafe.GetLastError();
				case System.PlatformID.WinCE:
					return Unsafe.GetLastErrorCE();
				default:
					string msg = String.Format("GetLastError not supported on current operating system ({0}).", System.Environment.OSVersion.ToString());
					throw new SystemException(msg);
			}
		}
		internal static void SetLastError(int errorCode) {
			switch (System.Environment.OSVersion.Platform) {
				case System.PlatformID.Win32NT:
					Unsafe.SetLastError(errorCode);
					break;
				case System.PlatformID.WinCE:
					Unsafe.SetLastErrorCE(errorCode);
					break;
				default:
					string msg = String.Format("SetLastError not supported on current operating system ({0}).", System.Environment.OSVersion.ToString());
					throw new SystemException(msg);
			}
		}
		/// <summary>
		/// Reads the value first and writes only when it is nonzero. On an unsupported platform the
		/// GetLastError call throws before any write happens.
		/// </summary>
		internal static void ResetLastError() {
			if (GetLastError() != 0) SetLastError(0);
		}
		/// <summary>
		/// Passes all arguments straight to the platform's FormatMessage. With CharSet.Auto the
		/// desktop binding resolves to the Unicode variant, which is what GetErrorString expects
		/// when it reads the buffer.
		/// </summary>
		internal static int FormatMessage(int flags, IntPtr source, int messageId, int languageId, ref IntPtr buffer, int size, IntPtr arguments) {
			switch (System.Environment.OSVersion.Platform) {
				case System.PlatformID.Win32NT:
					return Unsafe.FormatMessage(flags, source, messageId, languageId, ref buffer, size, arguments);
				case System.PlatformID.WinCE:
					return Unsafe.FormatMessageCE(flags, source, messageId, languageId, ref buffer, size, arguments);
				default:
					string msg = String.Format("FormatMessage not supported on current operating system ({0}).", System.Environment.OSVersion.ToString());
					throw new SystemException(msg);
			}
		}
		/// <summary>
		/// Shortcut that formats the current thread's last error. It must run before any other
		/// native call that could overwrite that value.
		/// </summary>
		internal static string GetLastErrorString() {
			return GetErrorString(GetLastError());
		}
		/// <summary>
		/// Asks the system message table for the text of errorCode and appends the code in hex. It
		/// falls back to "Unknown error." when no text comes back.
		/// </summary>
		internal static string GetErrorString(int errorCode) {
			int FORMAT_MESSAGE_ALLOCATE_BUFFER = 0x100;
			int FORMAT_MESSAGE_IGNORE_INSERTS = 0x200;
			int FORMAT_MESSAGE_FROM_SYSTEM = 0x1000;

			// ALLOCATE_BUFFER makes the system allocate the output and store its address in
			// allocated, so size 0 is accepted. IGNORE_INSERTS leaves %1-style placeholders
			// unexpanded because no arguments are passed.
			int flags = FORMAT_MESSAGE_ALLOCATE_BUFFER | FORMAT_MESSAGE_FROM_SYSTEM | FORMAT_MESSAGE_IGNORE_INSERTS;
			IntPtr allocated = IntPtr.Zero;
			// Language 0 lets the system choose its default lookup order. The return value counts
			// the characters written without the terminator, and it is 0 on failure.
			int retSize = FormatMessage(flags, System.IntPtr.Zero, errorCode, 0, ref allocated, 0, System.IntPtr.Zero);
			string buffer = null;
			if (allocated != IntPtr.Zero) {
				// Copies exactly retSize UTF-16 characters into a managed string. The native block
				// is then released with the LocalFree that matches the platform, because the
				// system allocated it.
				buffer = Marshal.PtrToStringUni(allocated, retSize);
				if (System.Environment.OSVersion.Platform == System.PlatformID.WinCE) Unsafe.LocalFreeCE(allocated); else Unsafe.LocalFree(allocated);
			}

			// System messages normally end in a line break. For example, "Access is denied.\r\n"
			// gives retSize 19; the loop drops two characters, leaving 17, and Substring keeps
			// "Access is denied.".
			if (buffer != null && retSize > 0) {
				while (buffer[retSize-1] == '\r' || buffer[retSize-1] == '\n') retSize--;
				buffer = buffer.Substring(0, retSize);
			}
			else {
				// Reached when FormatMessage returned 0 or allocated nothing, as happens for codes
				// with no system message.
				buffer = "Unknown error.";
			}

			// The code prints as unsigned-looking hex without a 0x prefix. For example, 5 gives
			// "Access is denied. (5)", and a negative HRESULT such as -2146893048 prints as
			// 80090308.
			return String.Format("{0} ({1:X})", buffer, errorCode);
		}
	}

	/// <summary>
	/// Raw P/Invoke declarations for SSPI contexts, CryptoAPI providers and keys, and crypt32
	/// certificate functions. Where the same routine lives in several libraries, each library gets
	/// its own C# name with a numeric or CE suffix, and the caller picks one explicitly.
	/// </summary>
	internal class CryptoNativeMethods : nsoftware.Sys.Internal.Public.ibp41q {
		[DllImport("security.dll", EntryPoint="DeleteSecurityContext")] 
		internal static extern int DeleteSecurityContext(ibp41a ctx);
		[DllImport("secur32.dll", EntryPoint="DeleteSecurityContext")] 
		internal static extern int DeleteSecurityContext1(ibp41a ctx);
		[DllImport("schannel.dll", EntryPoint="DeleteSecurityContext")] 
		internal static extern int DeleteSecurityContext2(ibp41a ctx);
		/// <summary>
		/// The three message-decryption imports share one signature: DecryptMessage from
		/// security.dll, and UnsealMessage from secur32.dll and from schannel.dll. The message
		/// pointer and sequence output are raw pointers, so callers must pin or stack-allocate
		/// them.
		/// </summary>
		[DllImport("security.dll", EntryPoint="DecryptMessage")]
		internal unsafe static extern int DecryptMessage(ibp41a ph, void* pm, uint index, int* seq);
		[DllImport("secur32.dll", EntryPoint="UnsealMessage")]
		internal unsafe static extern int UnsealMessage(ibp41a ph, void* pm, uint index, int* seq);
		[DllImport("schannel.dll", EntryPoint="UnsealMessage")]
		internal unsafe static extern int UnsealMessage2(ibp41a ph, void* pm, uint index, int* seq);
		[DllImport("security.dll", EntryPoint="EncryptMessage")]
		internal unsafe static extern int EncryptMessage(ibp41a ph, uint index, void* pm, uint seq);
		[DllImport("secur32.dll", EntryPoint="SealMessage")]
		internal unsafe static extern int SealMessage(ibp41a ph, uint index, void* pm, uint seq);
		[DllImport("schannel.dll", EntryPoint="SealMessage")]
		internal unsafe static extern int SealMessage2(ibp41a ph, uint index, void* pm, uint seq);
		[DllImport("security.dll", EntryPoint="ApplyControlToken")]
		internal static extern int ApplyControlToken(ibp41a ctx, ref ibp41c input);
		[DllImport("secur32.dll", EntryPoint="ApplyControlToken")]
		internal static extern int ApplyControlToken1(ibp41a ctx, ref ibp41c input);
		[DllImport("schannel.dll", EntryPoint="ApplyControlToken")]
		internal static extern int ApplyControlToken2(ibp41a ctx, ref ibp41c input);
		/// <summary>
		/// CharSet.Auto marshals the container and provider names as Unicode on NT. The provider
		/// handle comes back through the ref IntPtr and stays open until CryptReleaseContext is
		/// called.
		/// </summary>
		[DllImport("advapi32.dll", EntryPoint="CryptAcquireContext", CharSet=CharSet.Auto)] 
		internal static extern bool CryptAcquireContext(ref IntPtr a, String name, String provider, uint provType, uint flags);
		[DllImport("coredll.dll", EntryPoint="CryptAcquireContext", CharSet=CharSet.Auto)] 
		internal static extern bool CryptAcquireContextCE(ref IntPtr a, String name, String provider, uint provType, uint flags);
		[DllImport("advapi32.dll", EntryPoint="CryptReleaseContext", CharSet=CharSet.Auto)] 
		internal static extern bool CryptReleaseContext(IntPtr a, uint flags);
		[DllImport("coredll.dll", EntryPoint="CryptReleaseContext", CharSet=CharSet.Auto)] 
		internal static extern bool CryptReleaseContextCE(IntPtr a, uint flags);
		[DllImport("advapi32.dll", EntryPoint="CryptGenKey")] 
		internal static extern bool CryptGenKey(IntPtr prov, int algId, uint flags, ref IntPtr key);
		[DllImport("coredll.dll", EntryPoint="CryptGenKey")] 
		internal static extern bool CryptGenKeyCE(IntPtr prov, int algId, uint flags, ref IntPtr key);
		[DllImport("advapi32.dll", EntryPoint="CryptDestroyKey")] 
		internal static extern bool CryptDestroyKey(IntPtr key);
		[DllImport("coredll.dll", EntryPoint="CryptDestroyKey")] 
		internal static extern bool CryptDestroyKeyCE(IntPtr key);
		/// <summary>
		/// Both parameter getters follow the usual two-call pattern. Passing a null array with
		/// length 0 returns the required size in length, and a second call with an array of that
		/// size fills it.
		/// </summary>
		[DllImport("advapi32.dll", EntryPoint="CryptGetProvParam")] 
		internal static extern bool CryptGetProvParam(IntPtr prov, uint param, byte[] info, ref int length, uint flags);
		[DllImport("coredll.dll", EntryPoint="CryptGetProvParam")] 
		internal static extern bool CryptGetProvParamCE(IntPtr prov, uint param, byte[] info, ref int length, uint flags);
		[DllImport("advapi32.dll", EntryPoint="CryptGetKeyParam")] 
		internal static extern bool CryptGetKeyParam(IntPtr key, uint param, byte[] info, ref int length, uint flags);
		[DllImport("coredll.dll", EntryPoint="CryptGetKeyParam")] 
		internal static extern bool CryptGetKeyParamCE(IntPtr key, uint param, byte[] info, ref int length, uint flags);
		[DllImport("advapi32.dll", EntryPoint="CryptGetUserKey")] 
		internal static extern bool CryptGetUserKey(IntPtr prov, int keySpec, ref IntPtr key);
		[DllImport("coredll.dll", EntryPoint="CryptGetUserKey")] 
		internal static extern bool CryptGetUserKeyCE(IntPtr prov, int keySpec, ref IntPtr key);
		[DllImport("advapi32.dll", EntryPoint="CryptExportKey")] 
		internal static extern bool CryptExportKey(IntPtr key, IntPtr exporterKey, int blobType, int exportFlags, byte[] bytes, ref int bytesLength);
		[DllImport("coredll.dll", EntryPoint="CryptExportKey")] 
		internal static extern bool CryptExportKeyCE(IntPtr key, IntPtr exporterKey, int blobType, int exportFlags, byte[] bytes, ref int bytesLength);
		[DllImport("advapi32.dll", EntryPoint="CryptImportKey")] 
		internal static extern bool CryptImportKey(IntPtr prov, byte[] bytes, int bytesLength, IntPtr exporterKey, uint flags, ref IntPtr key);
		[DllImport("coredll.dll", EntryPoint="CryptImportKey")] 
		internal static extern bool CryptImportKeyCE(IntPtr prov, byte[] bytes, int bytesLength, IntPtr exporterKey, uint flags, ref IntPtr key);
		/// <summary>
		/// Certificate contexts travel as raw ibp41x pointers. Every context returned by the
		/// duplicate, find or add calls is a separate reference that needs its own
		/// CertFreeCertificateContext.
		/// </summary>
		[DllImport("crypt32.dll", EntryPoint="CertDuplicateCertificateContext")]
		unsafe internal static extern ibp41x* CertDuplicateCertificateContext(ibp41x* pCertContext);
		[DllImport("crypt32.dll", EntryPoint="CertFreeCertificateContext")]
		unsafe internal static extern int CertFreeCertificateContext(ibp41x* pCertContext);
		[DllImport("crypt32.dll", EntryPoint="CertCloseStore")]
		internal static extern bool CertCloseStore(IntPtr hCertStore, int dwFlags);
		[DllImport("crypt32.dll", EntryPoint="CertNameToStr", CharSet=CharSet.Auto)]
		unsafe internal static extern int CertNameToStr(int dwCertEncodingType, ref ibp41h pName, uint dwStrType, char* psz, int csz);
		[DllImport("crypt32.dll", EntryPoint="CertFindCertificateInStore")]
		unsafe internal static extern ibp41x* CertFindCertificateInStore(IntPtr hCertStore, int dwCertEncodingType, int dwFindFlags, int dwFindType, IntPtr pvFindPara, ibp41x* pPrevCertContext);
		[DllImport("crypt32.dll", EntryPoint="CertStrToName", CharSet=CharSet.Auto)]
		unsafe internal static extern bool CertStrToName(int dwCertEncodingType, string pszX500, int dwStrType, IntPtr pvReserved, IntPtr pbEncoded, ref int pcbEncoded, IntPtr ppszError);
		[DllImport("crypt32.dll", EntryPoint="CertOpenStore", CharSet=CharSet.Auto)]
		internal static extern IntPtr CertOpenStore(int lpszStoreProvider, int dwEncodingType, IntPtr hCryptProv, int dwFlags, String pvPara);
		[DllImport("crypt32.dll", EntryPoint="PFXImportCertStore", CharSet=CharSet.Auto)]
		unsafe internal static extern IntPtr PFXImportCertStore(ibp41h* pPFX, string szPassword, uint dwFlags);
		[DllImport("crypt32.dll", EntryPoint="PFXExportCertStore", CharSet=CharSet.Auto)]
		unsafe internal static extern bool PFXExportCertStore(IntPtr hStore, void* pPFX, string szPassword, uint dwFlags);
		[DllImport("crypt32.dll", EntryPoint="CertVerifyCertificateChainPolicy")]
		unsafe internal static extern bool CertVerifyCertificateChainPolicy(void* pszPolicy, void* pChainContext, void* pPolicyPara, void* pPolicyStatus);
		[DllImport("crypt32.dll", EntryPoint="CertDeleteCertificateFromStore")]
		unsafe internal static extern bool CertDeleteCertificateFromStore(ibp41x* pCertContext);
		[DllImport("crypt32.dll", EntryPoint="CertGetCertificateChain")]
		unsafe internal static extern int CertGetCertificateChain(IntPtr hChainEngine, ibp41x* pCertContext, IntPtr pTime, void* hAdditionalStore, void* pChainPara, int dwFlags, IntPtr pvReserved, ref ibp41g* ppChainContext);
		[DllImport("crypt32.dll", EntryPoint="CertFreeCertificateChain")]
		internal static extern void CertFreeCertificateChain(IntPtr pChainContext);
		[DllImport("crypt32.dll", EntryPoint="CertEnumSystemStore")]
		internal static extern bool CertEnumSystemStore(int dwFlags, IntPtr pvSystemStoreLocationPara, IntPtr pvReserved, ibp41i.l pfnCertEnumSystemStore);
		[DllImport("crypt32.dll", EntryPoint="CertGetPublicKeyLength")]
		internal static extern int CertGetPublicKeyLength(int dwCertEncodingType, IntPtr pPublicKey);
		[DllImport("crypt32.dll", EntryPoint="CertCreateCertificateContext")]
		internal static extern IntPtr CertCreateCertificateContext(int dwCertEncodingType, byte[] pbCertEncoded, int cbCertEncoded);
		[DllImport("crypt32.dll", EntryPoint="CertGetCertificateContextProperty")]
		unsafe internal static extern bool CertGetCertificateContextProperty(ibp41x* pCertContext, int dwPropId, IntPtr pvData, ref int pcbData);
		/// <summary>
		/// A second overload of the same export types the output as an ibp41n pointer instead of
		/// IntPtr, so the property can be read straight into a struct.
		/// </summary>
		[DllImport("crypt32.dll", EntryPoint="CertGetCertificateContextProperty")]
		unsafe internal static extern bool CertGetCertificateContextProperty(ibp41x* pCertContext, int dwPropId, ibp41n* pvData, ref int pcbData);
		[DllImport("crypt32.dll", EntryPoint="CryptAcquireCertificatePrivateKey")]
		unsafe internal static extern bool CryptAcquireCertificatePrivateKey(ibp41x* pCert, int dwFlags, void* pvReserved, ref IntPtr phCryptProvOrNCryptKey, ref int pdwKeySpec, ref bool pfCallerFreeProvOrNCryptKey);
		[DllImport("crypt32.dll", EntryPoint="CertAddCertificateContextToStore")]
		unsafe internal static extern bool CertAddCertificateContextToStore(IntPtr hStore, ibp41x* pCert, int dwAdd, ibp41x** ppStoreContext);
		[DllImport("crypt32.dll", EntryPoint="CertSetCertificateContextProperty")]
		unsafe internal static extern bool CertSetCertificateContextProperty(ibp41x* pCertContext, int dwPropID, int dwFlags, void* pvData);
		/// <summary>
		/// Attaches key-provider information to a certificate context under property id 2. It
		/// builds an ibp41n with provType in c, keySpec in d, 1 in g, null in b, and the container
		/// name pointer in a.
		/// </summary>
		internal unsafe static bool SetCertKeyName(IntPtr pCert, uint provType, uint keySpec, char[] charArray) {
			const int CERT_KEY_PROV_INFO_PROP_ID = 2;
			ibp41n prov = default(ibp41n);
			prov.b = null;
			prov.c = provType;
			prov.d = keySpec;
			prov.g = 1;

			// The container name is passed as a bare pointer with no length, so the native side
			// sees the characters up to a terminating null. The pointer is valid only inside this
			// fixed block, which is why the native call is made here.
			fixed (char* pszContainerName = charArray) {
				prov.a = pszContainerName;
				return CertSetCertificateContextProperty((ibp41x*)pCert, CERT_KEY_PROV_INFO_PROP_ID, 0, &prov);
			}
		}
	}

	/// <summary>
	/// Holds an ibp41h whose b field points at a pinned managed byte array and whose a field holds
	/// that array's length. This lets native code write into managed memory without copying.
	/// </summary>
	internal class DataBlobBuffer {
		ibp41h data;
		byte[] buffer = new byte[0];
		GCHandle pin;

		/// <summary>
		/// Starts empty, with a zero pointer and zero length, until init is called.
		/// </summary>
		internal DataBlobBuffer() {
			data = new ibp41h();
			data.b = IntPtr.Zero;
			data.a = 0;
		}

		/// <summary>
		/// Releases any earlier pin first so the previous array is no longer held in place, then
		/// pins a fresh zeroed array of byteSize bytes and records its address and size.
		/// </summary>
		internal unsafe void init(int byteSize) {
			if (pin.IsAllocated) pin.Free();
			buffer = new byte[byteSize];
			pin = GCHandle.Alloc(buffer, GCHandleType.Pinned);
			data.b = pin.AddrOfPinnedObject();
			data.a = byteSize;
		}
		/// <summary>
		/// The finalizer releases the pin if nothing else did, so the array can move and be
		/// collected.
		/// </summary>
		~DataBlobBuffer() {
			if (pin.IsAllocated) pin.Free();
		}
		/// <summary>
		/// The returned value points into the pinned array. It is usable only while this object is
		/// alive and until the next init replaces the buffer.
		/// </summary>
		internal ibp41h getStruct() {
			return data;
		}
	}
}
namespace nsoftware.IBizPay {
	/// <summary>
	/// Public error type for the library. Code stays -1 unless the exception was built from a
	/// LibraryException, in which case it carries that exception's code.
	/// </summary>
	[Serializable]
	public class IBizPayException : SystemException {
		int code = -1;
	
		/// <summary>
		/// Deserialization constructor. It reads the "code" entry written by GetObjectData, so both
		/// sides must use the same key.
		/// </summary>
		protected IBizPayException(SerializationInfo si, StreamingContext sc) : base(si, sc) {
			code = (int)si.GetValue("code", typeof(int));
		}
		[SecurityPermissionAttribute(SecurityAction.Demand,SerializationFormatter=true)]
		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			base.GetObjectData(info, context);
			info.AddValue("code", code);
		}
		// unwrap chained exceptions
		static Exception GetOriginalException(Exception e) {
			// Walks down InnerException while the current exception is a LibraryException. It
			// returns the first other exception, or null if the chain ends; for example, a
			// LibraryException wrapping an IOException yields the IOException.
			for (;(e != null) && (e is LibraryException); e = e.InnerException);
			return e;
		}

		/// <summary>Initializes a new instance of <c>IBizPayException</c>.</summary>
		public IBizPayException() {}

		/// <summary>Initializes a new instance of <c>IBizPayException</c> with
		/// the specified message.</summary>
		/// <param name ="msg">The message describing the exception.</param>
		public IBizPayException(string msg) : this(msg, null) { }

		/// <summary>Initializes a new instance of <c>IBizPayException</c>.</summary>
		internal IBizPayException(LibraryException e) : this(e.a(), e) {}

		/// <summary>Initializes a new instance of <c>IBizPayException</c> with
		/// the specified message and exception.</summary>
		/// <param name ="msg">The message describing the exception.</param>
		/// <param name ="e">An inner exception that led to this exception.</param>	
		public IBizPayException(string msg, Exception e) : base(msg, GetOriginalException(e)) {
			// The code comes from the exception passed in, not from the unwrapped inner one, so it
			// survives even though the LibraryException itself is dropped from the chain.
			if (e != null && e is LibraryException)
				code = ((LibraryException)e).b();
		}

		/// <summary>Returns the error code.</summary>
		public int Code { get { return code; } }
	}
	/// <summary>
	/// Base for property-grid editors that edit a value through a modal dialog. Subclasses supply
	/// only the form factory and the way to read the result.
	/// </summary>
	internal abstract class ModalUITypeEditor : UITypeEditor {
		protected abstract Form CreateForm(object value);
		protected abstract object GetValue(Form form);

		[SecurityPermissionAttribute(SecurityAction.LinkDemand)]
		public override UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context) {
			// The dialog button appears only when an actual component instance is being edited;
			// otherwise the base style applies.
			if (context != null && context.Instance != null)
				return UITypeEditorEditStyle.Modal;

			return base.GetEditStyle(context);
		}

		[SecurityPermissionAttribute(SecurityAction.LinkDemand)]
		public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, 
			IServiceProvider provider, object value) {
			// Without a context, an instance or a provider, the value is returned unchanged.
			// CreateForm runs even if the editor service turns out to be missing, in which case
			// the form is simply not shown.
			if (context != null && context.Instance != null && provider != null) {
				IWindowsFormsEditorService svc = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
				Form form = CreateForm(value);
	
				if (svc != null && form != null) {
					// Only an OK result replaces the value; cancelling or closing the dialog
					// returns the original object.
					if (svc.ShowDialog(form) == DialogResult.OK)
						value = GetValue(form);
				}
			}
			return value;
		}
	}

	internal class CertificateUITypeEditor : ModalUITypeEditor {
		protected override Form CreateForm(object value) {
			// A null value casts cleanly and opens the selector with no certificate, while a value
			// of another type throws InvalidCastException.
			return new CertificateSelectorForm((Certificate)value);
		}

		protected override object GetValue(Form form) {
			return ((CertificateSelectorForm)form).Cert;
		}
	}

	/// <summary>
	/// Certificate picker dialog. It converts between the public Certificate type and the ibp41km
	/// object the base form works with.
	/// </summary>
	internal class CertificateSelectorForm : ibp41f3 {
		public CertificateSelectorForm(Certificate certificate) {
			Cert = certificate;
		}

		public Certificate Cert {
			// Each read builds a new Certificate wrapper around the base form's current selection,
			// or returns null when nothing is selected.
			get { ibp41km cert = c(); return cert != null ? new Certificate(cert) : null; }
			set { d(value != null ? value.Unwrap() : null); }
		}
	}
}
