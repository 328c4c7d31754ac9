using System;
using System.Runtime.InteropServices;
using nsoftware.Sys.Internal.Public;

namespace nsoftware.Sys.Internal.Signatures
{
	// Layouts of the CryptoAPI and Schannel structures read or filled by the interop helpers.

	// CRYPT_ALGORITHM_IDENTIFIER
	[StructLayout(LayoutKind.Sequential)]
	internal struct CryptAlgorithm
	{
		public IntPtr ObjectId;   // pszObjId
		public ibp41h Parameters;
	}

	// CRYPT_BIT_BLOB
	[StructLayout(LayoutKind.Sequential)]
	internal struct BitBlob
	{
		public int Length;        // cbData
		public IntPtr Data;       // pbData
		public int UnusedBits;    // cUnusedBits
	}

	// CERT_INFO
	[StructLayout(LayoutKind.Sequential)]
	internal struct CertInfo
	{
		public int Version;
		public ibp41h SerialNumber;
		public CryptAlgorithm SignatureAlgorithm;
		public ibp41h Issuer;
		public ibp41n NotBefore;
		public ibp41n NotAfter;
		public ibp41h Subject;
		public ibp41w SubjectPublicKeyInfo;
		public BitBlob IssuerUniqueId;
		public BitBlob SubjectUniqueId;
		public int ExtensionCount;
		public IntPtr Extensions; // CERT_EXTENSION[]
	}

	// CERT_EXTENSION
	[StructLayout(LayoutKind.Sequential)]
	internal struct CertExtension
	{
		public IntPtr ObjectId;   // pszObjId
		public int Critical;      // fCritical
		public ibp41h Value;
	}

	// CERT_CHAIN_PARA (with its CERT_USAGE_MATCH)
	[StructLayout(LayoutKind.Sequential)]
	internal struct CertChainParameters
	{
		public int Size;             // cbSize
		public int UsageType;        // RequestedUsage.dwType
		public int UsageCount;       // RequestedUsage.Usage.cUsageIdentifier
		public IntPtr Usages;        // RequestedUsage.Usage.rgpszUsageIdentifier
	}

	// CERT_SIMPLE_CHAIN
	[StructLayout(LayoutKind.Sequential)]
	internal struct CertSimpleChain
	{
		public int Size;
		public ibp41y TrustStatus;
		public int ElementCount;     // cElement
		public IntPtr Elements;      // PCERT_CHAIN_ELEMENT*
		public IntPtr TrustListInfo;
		public int HasRevocationFreshnessTime;
		public int RevocationFreshnessTime;
	}

	// CERT_CHAIN_ELEMENT
	[StructLayout(LayoutKind.Sequential)]
	internal struct CertChainElement
	{
		public int Size;
		public IntPtr CertContext;   // PCCERT_CONTEXT
		public ibp41y TrustStatus;
		public IntPtr RevocationInfo;
		public IntPtr IssuanceUsage;
		public IntPtr ApplicationUsage;
		public IntPtr ExtendedErrorInfo;
	}

	// SCHANNEL_CRED
	[StructLayout(LayoutKind.Sequential)]
	internal struct SchannelCredential
	{
		public int Version;                // dwVersion
		public int CredentialCount;        // cCreds
		public IntPtr Credentials;         // PCCERT_CONTEXT*
		public IntPtr RootStore;           // hRootStore
		public int MapperCount;            // cMappers
		public IntPtr Mappers;             // aphMappers
		public int SupportedAlgorithmCount;
		public IntPtr SupportedAlgorithms;
		public int EnabledProtocols;       // grbitEnabledProtocols
		public int MinimumCipherStrength;
		public int MaximumCipherStrength;
		public int SessionLifespan;
		public int Flags;                  // dwFlags
		public int CredentialFormat;       // dwCredFormat
	}
}
