using System;
using System.Collections;
using System.Runtime.InteropServices;
using nsoftware.Sys.Internal.Private;
using nsoftware.Sys.Internal.Signatures;

namespace nsoftware.Sys.Internal.Public
{
	// Schannel credentials and the fields of certificate contexts (CERT_CONTEXT, CERT_INFO), PFX stores.
	internal unsafe class ibp41l
	{
		private const int EncodingTypes = 0x10001; // X509_ASN_ENCODING | PKCS_7_ASN_ENCODING

		[DllImport("crypt32.dll", EntryPoint="CryptFindOIDInfo")]
		private static extern IntPtr CryptFindOIDInfo(int keyType, IntPtr key, int groupId);

		// Acquires Schannel credentials, releasing the ones given.
		internal static ibp41a a(int protocols, bool client, bool authenticatePeer, bool useDefaultCredentials, int cipherStrength, string principal, string package, IntPtr certificate, ibp41a credentials)
		{
			if (credentials != null) SspiNative.h(credentials);
			credentials = new ibp41a();

			SchannelCredential credential = new SchannelCredential();
			credential.Version = 4; // SCHANNEL_CRED_VERSION
			credential.EnabledProtocols = protocols;
			credential.MinimumCipherStrength = cipherStrength;
			// client: SCH_CRED_USE_DEFAULT_CREDS or SCH_CRED_NO_DEFAULT_CREDS; SCH_CRED_MANUAL_CRED_VALIDATION: the caller verifies the peer.
			if (client) credential.Flags = (useDefaultCredentials ? 0x40 : 0x10) | 0x8;
			IntPtr* certificates = stackalloc IntPtr[1];
			certificates[0] = certificate;
			if (certificate != IntPtr.Zero)
			{
				credential.CredentialCount = 1;
				credential.Credentials = (IntPtr)certificates;
			}
			if (package == null || package.Length == 0) package = "Microsoft Unified Security Protocol Provider";

			long expiry = 0;
			int status = SspiNative.AcquireCredentialsHandle(principal, package, client ? 2 : 1, null, &credential, 0, 0, credentials, &expiry);
			if (status != 0)
			{
				throw new ibp41f(String.Format("Could not acquire security credentials ({0:X8}): {1}", status, ibp41v.a(status)));
			}
			return credentials;
		}

		private static NativePropertySet* Info(IntPtr context) // CERT_INFO
		{
			return ((ibp41x*)context)->PropertySets;
		}

		private static byte[] Bytes(IntPtr data, int length)
		{
			byte[] result = new byte[length];
			if (length > 0) Marshal.Copy(data, result, 0, length);
			return result;
		}

		private static string NameToString(ibp41h name)
		{
			const uint CERT_X500_NAME_STR = 3;
			int size = CryptoNativeMethods.CertNameToStr(1, ref name, CERT_X500_NAME_STR, null, 0);
			char[] buffer = new char[size];
			fixed (char* text = buffer)
			{
				size = CryptoNativeMethods.CertNameToStr(1, ref name, CERT_X500_NAME_STR, text, size);
			}
			return size > 1 ? new string(buffer, 0, size - 1) : "";
		}

		// subject
		internal static string c(IntPtr context)
		{
			return NameToString(Info(context)->Signature); // Subject
		}

		// issuer
		internal static string i(IntPtr context)
		{
			return NameToString(Info(context)->Extra); // Issuer
		}

		// distinguished name of the issuer
		internal static string h(IntPtr context)
		{
			return i(context);
		}

		// serial number (hexadecimal, most significant byte first)
		internal static string d(IntPtr context)
		{
			byte[] serial = Bytes(Info(context)->Id.b, Info(context)->Id.a); // SerialNumber
			Array.Reverse(serial);
			return BitConverter.ToString(serial).Replace("-", "");
		}

		// encoded certificate
		internal static byte[] o(IntPtr context)
		{
			ibp41x* certificate = (ibp41x*)context;
			return Bytes((IntPtr)certificate->Name, (int)certificate->PropertySetCount); // pbCertEncoded, cbCertEncoded
		}

		private const string DateFormat = "{0:00}-{1}-{2:0000} {3:00}:{4:00}:{5:00}"; // dd-MMM-yyyy HH:mm:ss

		// effective date
		internal static string n(IntPtr context)
		{
			return Win32Native.FormatFileTime(Info(context)->ValidFrom, DateFormat);
		}

		// expiration date
		internal static string m(IntPtr context)
		{
			return Win32Native.FormatFileTime(Info(context)->ValidTo, DateFormat);
		}

		// public key algorithm
		internal static string f(IntPtr context)
		{
			string oid = Marshal.PtrToStringAnsi((IntPtr)Info(context)->Base.Data.Bytes); // SubjectPublicKeyInfo.Algorithm.pszObjId
			if (oid == "1.2.840.113549.1.1.1") return "RSA_RSA";
			if (oid == "1.2.840.10040.4.1") return "X957_DSA";
			return oid;
		}

		// public key length in bits
		internal static int g(IntPtr context)
		{
			int bits = CryptoNativeMethods.CertGetPublicKeyLength(EncodingTypes, (IntPtr)(&Info(context)->Base));
			return (bits + 7) / 8 * 8;
		}

		// signature algorithm (its CryptoAPI name when there is one)
		internal static string e(IntPtr context)
		{
			IntPtr oid = (IntPtr)Info(context)->Content.Bytes; // SignatureAlgorithm.pszObjId
			IntPtr info = CryptFindOIDInfo(1, oid, 0); // CRYPT_OID_INFO_OID_KEY
			if (info != IntPtr.Zero)
			{
				IntPtr name = Marshal.ReadIntPtr(info, 2 * IntPtr.Size); // CRYPT_OID_INFO.pwszName
				if (name != IntPtr.Zero) return Marshal.PtrToStringUni(name);
			}
			return Marshal.PtrToStringAnsi(oid);
		}

		// version
		internal static string a(IntPtr context)
		{
			switch (Info(context)->Version)
			{
				case 0: return "V1";
				case 1: return "V2";
				case 2: return "V3";
				default: return "";
			}
		}

		internal static ibp41w b(IntPtr context)
		{
			return Info(context)->Base;
		}

		// public key
		internal static byte[] a(ibp41w keyInfo)
		{
			return Bytes((IntPtr)keyInfo.Name.Text, keyInfo.Name.Length); // PublicKey
		}

		// public key algorithm parameters
		internal static byte[] b(ibp41w keyInfo)
		{
			return Bytes(keyInfo.Data.Data.b, keyInfo.Data.Data.a); // Algorithm.Parameters
		}

		// extension count
		internal static int l(IntPtr context)
		{
			return (int)Info(context)->PropertyCount;
		}

		// the extension after the given one (the first one for IntPtr.Zero)
		internal static IntPtr a(IntPtr context, IntPtr extension)
		{
			if (extension == IntPtr.Zero) return (IntPtr)Info(context)->Properties;
			return (IntPtr)((long)extension + sizeof(NativeProperty));
		}

		// extension OID
		internal static string k(IntPtr extension)
		{
			return Marshal.PtrToStringAnsi((IntPtr)((NativeProperty*)extension)->Name);
		}

		// extension value
		internal static byte[] j(IntPtr extension)
		{
			NativeProperty* value = (NativeProperty*)extension;
			return Bytes(value->Value.b, value->Value.a);
		}

		// subjects of the certificates of the chain
		internal static ArrayList p(IntPtr context)
		{
			ArrayList subjects = new ArrayList();
			IntPtr chain = ibp41ab.i(context);
			try
			{
				if (ibp41ab.g(chain) > 0)
				{
					IntPtr group = ibp41ab.h(chain);
					IntPtr item = ibp41ab.e(group);
					int count = ibp41ab.d(group);
					for (int index = 0; index < count && ibp41ab.c(item) != IntPtr.Zero; index++)
					{
						subjects.Add(c(ibp41ab.c(item)));
						item = ibp41ab.b(item);
					}
				}
			}
			finally
			{
				ibp41i.b(chain);
			}
			return subjects;
		}

		// opens a PFX (PKCS#12) store; keys are imported exportable
		internal static IntPtr a(ibp41h pfx, string password)
		{
			IntPtr store = CryptoNativeMethods.PFXImportCertStore(&pfx, password, 1); // CRYPT_EXPORTABLE
			if (store == IntPtr.Zero)
			{
				throw new ibp41f("Cannot open the PFX store: " + ibp41v.b());
			}
			return store;
		}

		internal static IntPtr a(byte[] pfx, string password)
		{
			fixed (byte* data = pfx)
			{
				ibp41h blob = new ibp41h();
				blob.a = pfx.Length;
				blob.b = (IntPtr)data;
				return a(blob, password);
			}
		}

		// the certificate of the store matching the subject ("*" for any) or the encoded certificate;
		// the caller frees the context returned
		internal static IntPtr a(IntPtr store, string subject, byte[] encoded)
		{
			IntPtr found = IntPtr.Zero;
			IntPtr current = IntPtr.Zero;
			while ((current = ibp41i.a(store, EncodingTypes, 0, 0, IntPtr.Zero, current)) != IntPtr.Zero) // CERT_FIND_ANY
			{
				bool match = false;
				if (subject != null)
				{
					string candidate = c(current);
					if (subject.Equals("*") || String.Compare(candidate, subject, true) == 0)
						match = true;
					else if (found == IntPtr.Zero && candidate.ToLower().IndexOf(subject.ToLower()) > -1)
						match = true;
				}
				if (encoded != null && encoded.Length > 0)
				{
					byte[] candidateEncoded = o(current);
					if (candidateEncoded.Length == encoded.Length)
					{
						match = true;
						for (int index = 0; index < encoded.Length && match; index++)
							match = (encoded[index] == candidateEncoded[index]);
					}
				}
				if (match)
				{
					if (found != IntPtr.Zero) ibp41i.a(found);
					found = ibp41i.c(current);
				}
			}
			return found;
		}

		// deletes the key containers that opening a PFX store created
		internal static void q(IntPtr store)
		{
			const int CERT_KEY_PROV_INFO_PROP_ID = 2;
			IntPtr current = IntPtr.Zero;
			while ((current = ibp41i.a(store, EncodingTypes, 0, 0, IntPtr.Zero, current)) != IntPtr.Zero)
			{
				int length = 0;
				if (!ibp41i.a(current, CERT_KEY_PROV_INFO_PROP_ID, IntPtr.Zero, ref length) || length == 0) continue;
				byte[] buffer = new byte[length];
				fixed (byte* data = buffer)
				{
					Private.ibp41n* info = (Private.ibp41n*)data;
					if (CryptoNativeMethods.CertGetCertificateContextProperty((ibp41x*)current, CERT_KEY_PROV_INFO_PROP_ID, info, ref length))
					{
						IntPtr provider = IntPtr.Zero;
						// CRYPT_DELETEKEYSET, keeping CRYPT_MACHINE_KEYSET
						ibp41i.amt(ref provider, new string(info->a), info->b == null ? null : new string(info->b), info->c, 0x10 | (info->d & 0x20));
					}
				}
			}
		}
	}
}
