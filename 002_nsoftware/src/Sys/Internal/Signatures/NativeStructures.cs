using System;
using System.Runtime.InteropServices;
using nsoftware.Sys.Internal.Public;

namespace nsoftware.Sys.Internal.Signatures
{
	// Layouts of the CryptoAPI and Schannel structures read or filled by the interop helpers.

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
