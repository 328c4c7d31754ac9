/*
 * Verifies a signed 3-D Secure message read through a SignedInfoXmlParser, then checks the signing
 * certificate against caller-supplied root certificates. Verify compares the reference DigestValue
 * with HashHelper.a over the bytes taken at the PARes element, checks the namespace and algorithm
 * attributes of the SignedInfo elements, and hashes the SignedInfo bytes. Each X509Certificate
 * under KeyInfo/X509Data is tried through VerifySignature until one's RSA key yields that hash,
 * and its bytes go back through the ref parameter. The validity period is then checked unless
 * skipped, and VerifyCertificate must accept it against some root. Failures detected in Verify
 * throw LibraryException 535.
 */
namespace nsoftware.core {
	using System;
	using System.Security.Cryptography;

	internal class ThreeDSecureSignatureVerifier {
		/// <summary>
		/// True when the RSA-decrypted signature, read as a DigestInfo, carries exactly the
		/// expected digest. Null inputs and any LibraryException give false; other exception types
		/// are not caught here.
		/// </summary>
		private static bool VerifySignature(Certificate certificate, byte[] signatureValue, byte[] digest) {
			if ((certificate == null) || (signatureValue == null) || (digest == null))
				return false;

			try {
				RsaPublicKey publicKey = (RsaPublicKey)(object)(certificate.a.g.c);
				byte[] decrypted = RsaDecryptor.a(signatureValue, publicKey.a.a, publicKey.b.a);
				DigestInfo digestInfo = new DigestInfo();
				digestInfo.a(decrypted);
				byte[] signedDigest = digestInfo.b.a;

				return ByteArrays.a(digest, signedDigest);
			} catch (LibraryException) {
				return false;
			}
		}
		/// <summary>
		/// The certificate's signature-algorithm OID picks MD5, MD2 or SHA-1, and any other OID
		/// returns false. The digest decrypted with the issuer's RSA key must equal that hash of
		/// certificate.a.a(). Null arguments and LibraryException give false.
		/// </summary>
		private static bool VerifyCertificate(Certificate certificate, Certificate issuer) {
			if ((certificate == null) || (issuer == null))
				return false;

			try {
				string keyAlgorithm = "";
				string hashAlgorithm = "";

				if (certificate.b.a.a.Equals(Oids.Md5WithRsa)) {
					keyAlgorithm = "rsa";
					hashAlgorithm = "md5";
				} else if (certificate.b.a.a.Equals(Oids.Md2WithRsa)) {
					keyAlgorithm = "rsa";
					hashAlgorithm = "md2";
				} else if (certificate.b.a.a.Equals(Oids.Sha1WithRsa)) {
					keyAlgorithm = "rsa";
					hashAlgorithm = "sha1";
				} else
					return false;

				RsaPublicKey issuerKey = (RsaPublicKey)(object)(issuer.a.g.c);
				byte[] decrypted = null;
				byte[] computedDigest = null;

				if (keyAlgorithm.Equals("rsa")) {
					decrypted = RsaDecryptor.a(certificate.c.a, issuerKey.a.a, issuerKey.b.a);
				}

				if (hashAlgorithm.Equals("md5")) {
					computedDigest = HashHelper.c(certificate.a.a());
				} else if (hashAlgorithm.Equals("md2")) {
					computedDigest = HashHelper.b(certificate.a.a());
				} else if (hashAlgorithm.Equals("sha1")) {
					computedDigest = HashHelper.a(certificate.a.a());
				}

				DigestInfo digestInfo = new DigestInfo();
				digestInfo.a(decrypted);
				byte[] signedDigest = digestInfo.b.a;

				return ByteArrays.a(computedDigest, signedDigest);
			} catch (LibraryException) {
				return false;
			}
		}
		public static void Verify(SignedInfoXmlParser parser, nsoftware.core.j2cs.ibp41d rootCertificates, ref byte[] signingCertificate, bool skipDateCheck) {
			byte[] signatureValue;
			byte[] messageDigest;
			byte[] computedDigest;
			byte[] signedInfoBytes;
			byte[] signedInfoDigest;
			Certificate certificate = null;
			string xmldsigNamespace = "http://www.w3.org/2000/09/xmldsig#";

			try {
				parser.j("/ThreeDSecure/Message/Signature/SignatureValue");
				signatureValue = TextUtil.g(TextUtil.f(parser.t()));
			} catch (LibraryException) {
				throw new LibraryException(535, "cannot find signature value");
			}

			try {
				parser.j("/ThreeDSecure/Message/Signature/SignedInfo/Reference/DigestValue");
				messageDigest = TextUtil.g(TextUtil.f(parser.t()));
			} catch (LibraryException) {
				throw new LibraryException(535, "cannot find message digest");
			}

			try {
				parser.j("/ThreeDSecure/Message/PARes");
			} catch (LibraryException) {
				throw new LibraryException(535, "cannot find PARes element.");
			}

			byte[] paresBytes = TextUtil.f(parser.p());

			// HashHelper.a is the routine VerifyCertificate uses for SHA-1, matching the sha1
			// DigestMethod required below.
			try {
				computedDigest = HashHelper.a(paresBytes);
			} catch (Exception) {
				throw new LibraryException(535, "cannot compute hash");
			}

			// The reference digest must match this hash in length and every byte before any
			// signature work starts.
			if (computedDigest.Length != messageDigest.Length)
				throw new LibraryException(535, "digest length mismatch");

			for (int index = 0; index < computedDigest.Length; index++) {
				if (computedDigest[index] != messageDigest[index])
					throw new LibraryException(535, "digest value mismatch");
			}

			try {
				parser.j("/ThreeDSecure/Message/Signature");
			} catch (LibraryException) {
				throw new LibraryException(535, "cannot find Signature");
			}

			if ((parser.o() == null) || (parser.o().Length == 0))
				throw new LibraryException(535, "cannot find Signature namespace");

			if (!parser.o().Equals(xmldsigNamespace))
				throw new LibraryException(535, "unknown Signature namespace");

			try {
				parser.j("/ThreeDSecure/Message/Signature/SignedInfo");
			} catch (LibraryException) {
				throw new LibraryException(535, "cannot find SignedInfo");
			}

			if ((parser.o() == null) || (parser.o().Length == 0))
				throw new LibraryException(535, "cannot find SignedInfo namespace");

			if (!parser.o().Equals(xmldsigNamespace))
				throw new LibraryException(535, "invalid SignedInfo namespace");

			// Read right after SignedInfo is located and its namespace accepted; the hash of these
			// bytes is what the signature must carry.
			signedInfoBytes = parser.signedInfoText.c();

			try {
				parser.j("/ThreeDSecure/Message/Signature/SignedInfo/CanonicalizationMethod");
			} catch (LibraryException) {
				throw new LibraryException(535, "cannot find CanonicalizationMethod");
			}

			// Each of the next four elements must be in the xmldsig namespace with exactly one
			// attribute of the required name, and CanonicalizationMethod, SignatureMethod and
			// DigestMethod must name the exact URIs tested, so only rsa-sha1 signatures with sha1
			// digests pass.
			if (!parser.o().Equals(xmldsigNamespace))
				throw new LibraryException(535, "invalid CanonicalizationMethod namespace");

			if (parser.AttributeCount() != 1)
				throw new LibraryException(535, "invalid CanonicalizationMethod syntax");

			if (!parser.AttributeName(0).Equals("Algorithm"))
				throw new LibraryException(535, "missing CanonicalizationMethod Algorithm");

			if (!parser.AttributeValue(0).Equals("http://www.w3.org/TR/2001/REC-xml-c14n-20010315"))
				throw new LibraryException(535, "bad CanonicalizationMethod Algorithm");

			try {
				parser.j("/ThreeDSecure/Message/Signature/SignedInfo/SignatureMethod");
			} catch (LibraryException) {
				throw new LibraryException(535, "cannot find SignatureMethod");
			}

			if (!parser.o().Equals(xmldsigNamespace))
				throw new LibraryException(535, "invalid SignatureMethod namespace");

			if (parser.AttributeCount() != 1)
				throw new LibraryException(535, "invalid SignatureMethod syntax");

			if (!parser.AttributeName(0).Equals("Algorithm"))
				throw new LibraryException(535, "missing SignatureMethod Algorithm");

			if (!parser.AttributeValue(0).Equals("http://www.w3.org/2000/09/xmldsig#rsa-sha1"))
				throw new LibraryException(535, "bad SignatureMethod Algorithm");

			try {
				parser.j("/ThreeDSecure/Message/Signature/SignedInfo/Reference");
			} catch (LibraryException) {
				throw new LibraryException(535, "cannot find SignedInfo Reference");
			}

			if (!parser.o().Equals(xmldsigNamespace))
				throw new LibraryException(535, "invalid Reference namespace");

			if (parser.AttributeCount() != 1)
				throw new LibraryException(535, "invalid SignedInfo Reference syntax");

			if (!parser.AttributeName(0).Equals("URI"))
				throw new LibraryException(535, "missing Reference URI");

			try {
				parser.j("/ThreeDSecure/Message/Signature/SignedInfo/Reference/DigestMethod");
			} catch (LibraryException) {
				throw new LibraryException(535, "cannot find Digest Method");
			}

			if (!parser.o().Equals(xmldsigNamespace))
				throw new LibraryException(535, "invalid DigestMethod namespace");

			if (parser.AttributeCount() != 1)
				throw new LibraryException(535, "invalid DigestMethod syntax");

			if (!parser.AttributeName(0).Equals("Algorithm"))
				throw new LibraryException(535, "missing DigestMethod Algorithm");

			if (!parser.AttributeValue(0).Equals("http://www.w3.org/2000/09/xmldsig#sha1"))
				throw new LibraryException(535, "bad SignatureMethod Algorithm");

			try {
				parser.j("/ThreeDSecure/Message/Signature/SignedInfo/Reference/DigestValue");
			} catch (LibraryException) {
				throw new LibraryException(535, "cannot find SignedInfo DigestValue");
			}

			if (!parser.o().Equals(xmldsigNamespace))
				throw new LibraryException(535, "invalid DigestValue namespace");

			// DigestValue must carry no attributes.
			if (parser.AttributeCount() != 0)
				throw new LibraryException(535, "invalid SignedInfo DigestValue syntax");

			try {
				signedInfoDigest = HashHelper.a(signedInfoBytes);
			} catch (Exception) {
				throw new LibraryException(535, "cannot compute hash [2]");
			}

			try {
				parser.j("/ThreeDSecure/Message/Signature/KeyInfo/X509Data");
			} catch (LibraryException) {
				throw new LibraryException(535, "cannot find signing x509 data");
			}

			// Child positions in the path are 1-based; children not named X509Certificate are
			// skipped, and the first certificate whose key verifies the signature ends the loop.
			// signingCertificate holds the whitespace-stripped bytes of the last certificate
			// examined, so on success it is the one that verified.
			int childCount = parser.m();
			bool verified = false;

			for (int index = 1; index <= childCount; index++) {
				try {
					parser.j("/ThreeDSecure/Message/Signature/KeyInfo/X509Data/[" + index + "]");
				} catch (LibraryException) {
					throw new LibraryException(535, "cannot find signing certificate");
				}

				if (!parser.u().Equals("X509Certificate"))
					continue;

				signingCertificate = StripWhitespace(TextUtil.e(parser.t()));
				certificate = new Certificate();

				try {
					certificate.a(TextUtil.d(TextUtil.g(signingCertificate)));
				} catch (Exception) {
					throw new LibraryException(535, "cannot decode signing certificate");
				}

				if (VerifySignature(certificate, signatureValue, signedInfoDigest)) {
					verified = true;
					break;
				}
			}

			if (!verified) {
				throw new LibraryException(535, "invalid signature");
			}

			// The verified bytes are wrapped in ibp41km and passed to ibp41d9 for the validity
			// test: a positive aa() result is reported as expired, a negative one as not yet
			// valid.
			ibp41d9 certificateStore = new ibp41d9(null, new Object());
			certificateStore.a(new ibp41km(TextUtil.d(TextUtil.g(signingCertificate))));

			if (!skipDateCheck) {
				int validity = certificateStore.j().aa();

				if (validity > 0)
					throw new LibraryException(535, "the signing certificate has expired");

				if (validity < 0)
					throw new LibraryException(535, "the signing certificate is not yet valid");
			}

			// At least one root is required, and its first entry must be non-null.
			if ((rootCertificates == null) || (rootCertificates.c() == 0) || (rootCertificates.b(0) == null)) {
				throw new LibraryException(535, "no CA certificate(s) specified (RootCertificate property)");
			}

			// Roots are tried in order; the loop stops at the first null or empty entry, a root
			// that throws while loading or checking is skipped, and the first root
			// VerifyCertificate accepts returns normally.
			for (int index = 0; index < rootCertificates.c(); index++) {
				byte[] rootCertificate = (byte[])(rootCertificates.b(index));

				if ((rootCertificate == null) || (rootCertificate.Length == 0))
					break;

				Certificate root = new Certificate();

				try {
					root.a(TextUtil.d(TextUtil.g(rootCertificate)));

					if (VerifyCertificate(certificate, root))
						return;
				} catch (Exception) {
					// an unreadable root certificate is skipped
				}
			}

			throw new LibraryException(535, "the signing certificate could not be verified");
		}
		/// <summary>
		/// Removes space, line feed, carriage return and tab bytes, so text wrapped across lines
		/// becomes one unbroken run; other bytes keep their order.
		/// </summary>
		public static byte[] StripWhitespace(byte[] data) {
			ByteBuffer result = new ByteBuffer();

			for (int index = 0; index < data.Length; index++) {
				if ((data[index] != 32) && (data[index] != 10) && (data[index] != 13) && (data[index] != 9))
					result.a(data[index]);
			}

			return result.f();
		}
	}
}
