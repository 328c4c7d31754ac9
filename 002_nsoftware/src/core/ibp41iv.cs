using System;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace nsoftware.core
{
	// The user (store type 0) and machine (store type 1) certificate stores when the CryptoAPI is not used:
	// the framework's X509Store. Its certificates are listed by thumbprint; search, chain and public key
	// come from ibp41kq, the private key from the framework certificate.
	internal class ibp41iv : ibp41kq
	{
		private X509Certificate2Collection certificates = new X509Certificate2Collection();

		internal ibp41iv() : base()
		{
		}

		public override void c8(int type, byte[] data, string storePassword)
		{
			string name = TextUtil.b(data);
			StoreLocation location = type == 1 ? StoreLocation.LocalMachine : StoreLocation.CurrentUser;
			StoreName known;
			if (name == null || name.Length == 0)
				name = "MY";
			// the system store names ("MY", "ROOT"...) in the framework's spelling
			X509Store store = Enum.TryParse<StoreName>(name, true, out known) && Enum.IsDefined(typeof(StoreName), known) ? new X509Store(known, location) : new X509Store(name, location);
			try
			{
				store.Open(OpenFlags.ReadOnly | OpenFlags.OpenExistingOnly);
				certificates = new X509Certificate2Collection(store.Certificates);
			}
			catch (Exception ex)
			{
				throw new LibraryException(271, "Cannot open certificate store: " + ex.Message);
			}
			finally
			{
				store.Close();
			}
			foreach (X509Certificate2 certificate in certificates)
			{
				ibp41bt entry = new ibp41bt();
				entry.a = certificate.Thumbprint;
				entry.b = new ExtendedCertificateOrCertificate();
				entry.b.a(certificate.RawData);
				wl.Add(entry);
			}
		}

		private X509Certificate2 Find(string thumbprint)
		{
			foreach (X509Certificate2 certificate in certificates)
			{
				if (certificate.Thumbprint.Equals(thumbprint))
					return certificate;
			}
			return null;
		}

		public override ibp41j6 da(string thumbprint, string keyPassword)
		{
			X509Certificate2 certificate = Find(thumbprint);
			if (certificate == null || !certificate.HasPrivateKey)
				return null;
			AsymmetricAlgorithm key = certificate.PrivateKey;
			if (key is RSA)
			{
				RSAParameters p = ((RSA)key).ExportParameters(true);
				return ibp41jl.a("RSA").d(new ibp41fl(new ibp41fs(1, p.Modulus), new ibp41fs(1, p.Exponent), new ibp41fs(1, p.D), new ibp41fs(1, p.P), new ibp41fs(1, p.Q), new ibp41fs(1, p.DP), new ibp41fs(1, p.DQ), new ibp41fs(1, p.InverseQ)));
			}
			if (key is DSA)
			{
				DSAParameters p = ((DSA)key).ExportParameters(true);
				return ibp41jl.a("DSA").d(new ibp41dz(new ibp41fs(1, p.X), new ibp41fs(1, p.P), new ibp41fs(1, p.Q), new ibp41fs(1, p.G)));
			}
			return null;
		}

		public override string dd(string thumbprint, string keyPassword)
		{
			try
			{
				ibp41j6 key = da(thumbprint, keyPassword);
				if (key != null)
					return TextUtil.b(TextUtil.c(key.c2(), key is IExtendedValueSource ? "RSA PRIVATE KEY" : "DSA PRIVATE KEY"));
			}
			catch (Exception)
			{
			}
			return null;
		}

		public override bool de(string thumbprint)
		{
			X509Certificate2 certificate = Find(thumbprint);
			return certificate != null && certificate.HasPrivateKey;
		}

		// the key container of the certificate's private key
		public override string df(string thumbprint)
		{
			X509Certificate2 certificate = Find(thumbprint);
			if (certificate != null && certificate.HasPrivateKey && certificate.PrivateKey is ICspAsymmetricAlgorithm)
				return ((ICspAsymmetricAlgorithm)certificate.PrivateKey).CspKeyContainerInfo.KeyContainerName;
			return ibp41d4.hx;
		}
	}
}
