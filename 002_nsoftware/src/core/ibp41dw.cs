/*
 * Wraps a byte stream in an SSL/TLS session, using the Windows SSPI request flags, status codes
 * and algorithm identifiers declared below. The small methods before o store names, credentials, a
 * certificate provider and an event sink. o then acquires credentials and, on the client, sends
 * the first handshake token. Incoming bytes enter through p into one receive buffer, and
 * ProcessReceived passes them to ContinueHandshake while handshaking or to DecryptData once the
 * session is open, then hands ready bytes to the consumer. Outgoing data goes through q, which
 * encrypts it in chunks no larger than the negotiated message size; separate locks guard the
 * receive and send paths.
 */
using System;
using nsoftware.Sys.Internal.Public;

namespace nsoftware.core {
	/// <summary>
	///  Messaging protocol layer which encapsulates byte streams.
	/// </summary>
	///
	internal class ibp41dw : TimedComponent, IRequestChannel {
		/// <summary>
		/// Runs once per process; isWindowsXP is true only on OS version 5.1, and DecryptData uses
		/// it to apply an extra end-of-session check.
		/// </summary>
		static ibp41dw() {
			isWindowsXP = false;
			alwaysCheckCloseNotify = false;

			Version osVersion = System.Environment.OSVersion.Version;
			isWindowsXP = (osVersion.Major == 5 && osVersion.Minor == 1);
		}
		/// <summary>
		/// Releases the security context if it is still held; any exception is swallowed because a
		/// finalizer must not throw.
		/// </summary>
		~ibp41dw() {
			try {
				ReleaseContext();
			} catch {
			}
		}
		/// <summary>
		/// Read only by DecryptData, together with alwaysCheckCloseNotify, which the static
		/// constructor sets to false.
		/// </summary>
		private static bool isWindowsXP;
		private static bool alwaysCheckCloseNotify;

		/// <summary>
		/// SSPI context request flags; the handshake and shutdown paths OR the same six of them
		/// together, and ContinueHandshake adds mutual authentication on the server side.
		/// </summary>
		private const uint ISC_REQ_MUTUAL_AUTH = 0x2;
		private const uint ISC_REQ_REPLAY_DETECT = 0x4;
		private const uint ISC_REQ_SEQUENCE_DETECT = 0x8;
		private const uint ISC_REQ_CONFIDENTIALITY = 0x10;
		private const uint ISC_REQ_ALLOCATE_MEMORY = 0x100;
		private const uint ISC_REQ_EXTENDED_ERROR = 0x4000;
		private const uint ISC_REQ_STREAM = 0x8000;
		private const uint ISC_RET_EXTENDED_ERROR = 0x4000;

		/// <summary>
		/// SSPI status codes compared against the int results of the handshake and decrypt calls;
		/// the error code needs unchecked because its high bit is set.
		/// </summary>
		private const int SEC_I_CONTINUE_NEEDED = 0x00090312;
		private const int SEC_I_CONTEXT_EXPIRED = 0x00090317;
		private const int SEC_I_INCOMPLETE_CREDENTIALS = 0x00090320;
		private const int SEC_I_RENEGOTIATE = 0x00090321;
		private const int SEC_E_INCOMPLETE_MESSAGE = unchecked((int)0x80090318);

		private const uint SECBUFFER_DATA = 1;

		/// <summary>
		/// Chain-verification status codes that VerifyCertificate maps to readable text.
		/// </summary>
		private const uint CERT_E_EXPIRED = 0x800B0101;
		private const uint CERT_E_VALIDITYPERIODNESTING = 0x800B0102;
		private const uint CERT_E_ROLE = 0x800B0103;
		private const uint CERT_E_PURPOSE = 0x800B0106;
		private const uint CERT_E_UNTRUSTEDROOT = 0x800B0109;
		private const uint CERT_E_CHAINING = 0x800B010A;
		private const uint CERT_E_REVOKED = 0x800B010C;
		private const uint CERT_E_UNTRUSTEDTESTROOT = 0x800B010D;
		private const uint CERT_E_REVOCATION_FAILURE = 0x800B010E;
		private const uint CERT_E_CN_NO_MATCH = 0x800B010F;
		private const uint CERT_E_WRONG_USAGE = 0x800B0110;
		private const uint TRUST_E_CERT_SIGNATURE = 0x80096004;
		private const uint TRUST_E_BASIC_CONSTRAINTS = 0x80096019;
		private const uint CRYPT_E_REVOKED = 0x80092010;
		private const uint CRYPT_E_REVOCATION_OFFLINE = 0x80092013;

		/// <summary>
		/// Protocol bits that DescribeConnection maps to names; client and server bits of one
		/// protocol give the same name.
		/// </summary>
		private const uint SP_PROT_PCT1_SERVER = 0x1;
		private const uint SP_PROT_PCT1_CLIENT = 0x2;
		private const uint SP_PROT_SSL2_SERVER = 0x4;
		private const uint SP_PROT_SSL2_CLIENT = 0x8;
		private const uint SP_PROT_SSL3_SERVER = 0x10;
		private const uint SP_PROT_SSL3_CLIENT = 0x20;
		private const uint SP_PROT_TLS1_SERVER = 0x40;
		private const uint SP_PROT_TLS1_CLIENT = 0x80;

		/// <summary>
		/// Algorithm identifiers that DescribeConnection maps to cipher, hash and key-exchange
		/// names.
		/// </summary>
		private const ushort CALG_DES = 0x6601;
		private const ushort CALG_RC2 = 0x6602;
		private const ushort CALG_3DES = 0x6603;
		private const ushort CALG_SKIPJACK = 0x660A;
		private const ushort CALG_CYLINK_MEK = 0x660C;
		private const ushort CALG_RC4 = 0x6801;
		private const ushort CALG_MD5 = 0x8003;
		private const ushort CALG_SHA1 = 0x8004;
		private const ushort CALG_RSA_SIGN = 0x2400;
		private const ushort CALG_RSA_KEYX = 0xA400;
		private const ushort CALG_DH_EPHEM = 0xAA02;
		private const ushort CALG_KEA_KEYX = 0xAA04;

		/// <summary>
		/// Only stores its arguments; credentials are not acquired and no handshake starts until o
		/// is called.
		/// </summary>
		public ibp41dw(bool client, bool flag, int options, string source, int verifyFlags, bool reuse, int engineOptions) : base(new object()) {
			isClient = client;
			credentialFlag = flag;
			credentialOptions = options;
			credentialSource = source;
			chainFlags = verifyFlags;
			reuseCredentials = reuse;
			chainOptions = engineOptions;
		}
		/// <summary>
		/// handshaking and sessionOpen select how received bytes are handled, and renegotiate is
		/// set by DecryptData and cleared in ProcessReceived after the handshake restarts.
		/// </summary>
		bool sessionOpen = false, handshaking = false, isClient = true, renegotiate = false, reuseCredentials = false, authenticatePeer = true,
			credentialFlag = false;
		/// <summary>
		/// In receiveBuffer, bytes [0, plainLength) are decrypted data waiting for the consumer and
		/// bytes [plainLength, bufferLength) are received data not yet processed. headerSize,
		/// maxMessageSize and trailerSize come from ReadStreamSizes.
		/// </summary>
		int
			credentialOptions = 0, credentialKind = 0, chainFlags = 0,
			plainLength = 0, bufferLength = 0, headerSize = 0, maxMessageSize = 0,
			trailerSize = 0, chainOptions = 0;
		string credentialName = ibp41d4.hx, targetName = ibp41d4.hx, credentialSource = ibp41d4.hx;

		/// <summary>
		/// receiveBuffer is allocated in o, and sendBuffer in ReadStreamSizes once the stream sizes
		/// are known.
		/// </summary>
		byte[] receiveBuffer = null;
		byte[] sendBuffer = null;

		/// <summary>
		/// sendLock serializes q and receiveLock serializes p, so sending and receiving can run at
		/// the same time on different threads.
		/// </summary>
		Object
			sendLock = new Object(),
			receiveLock = new Object();
		ibp41a
			credentials = null, context = null;
		ibp41km
			certificateProvider = null;
		IDataReceiver
			channel = null;
		ISecureEvents
			events = null;

		// The following are methods the base class must be fed.
		// These functions are used to deliver input/handle events,
		//  decouple the layer from its producer/consumer, and
		//  serve the needed parameters.
		public void f(string name) {
			// These setters have to run before o, which reads the stored names, flags, provider
			// and credentials when it acquires credentials and starts the handshake.
			credentialName = name;
		}
		public void g(string name) {
			targetName = name;
		}
		public void h(bool value) {
			authenticatePeer = value;
		}
		public void i(ibp41km provider) {
			certificateProvider = provider;
		}
		public object j() {
			// Returns the current credentials so they can be passed to another instance through k,
			// where o reuses them if reuse was requested.
			return credentials;
		}
		public void k(object value) {
			credentials = (ibp41a)value;
		}
		public void l(int kind) {
			credentialKind = kind;
		}
		public void m(SessionCache value) {
		}
		/// <summary>
		/// The handler must be set before o on a client, because o and the handshake path call
		/// events.a9 without a null check.
		/// </summary>
		public void n(ISecureEvents handler) {
			events = handler;
		}
		public void o(IDataReceiver consumer) {
			// Starts the layer: stores the consumer, allocates a fixed 65536-byte receive buffer
			// and marks the layer as handshaking. p appends without growing this buffer, so
			// buffered and incoming bytes together must fit in it.
			channel = consumer;
			// Initialize read buffer
			receiveBuffer = new byte[65536];

			handshaking = true;
			try {
				// Credentials are acquired unless reuse was requested and some are already set. A
				// failure becomes LibraryException 273, and the outer catch wraps that exception
				// once more.
				if (!reuseCredentials || credentials == null) {
					try {
						credentials = ibp41l.a(credentialKind, isClient, authenticatePeer, credentialFlag, credentialOptions, credentialName, credentialSource, certificateProvider == null ? IntPtr.Zero : certificateProvider.h(), credentials);
					} catch (Sys.Internal.Public.ibp41f ex) {
						throw new LibraryException(ex, 273, ex.Message);
					}
				}
				// Only the client sends the first token; a server stays in the handshaking state
				// until the client's data arrives through p.
				if (isClient) {
					events.a9("Starting secure channel handshake.");
					StartHandshake();
				}
				// Makes both counters agree, so no bytes are yet counted as decrypted.
				plainLength = bufferLength;
			}

			catch (Exception ex1) {
				throw new LibraryException(ex1);
			}
		}
		public void p(byte[] data, int offset, int count) {
			// Appends the new bytes after any unprocessed data that is already buffered, then
			// processes them while still holding the receive lock.
			lock (receiveLock) {
				Array.Copy(data, offset, receiveBuffer, bufferLength, count);
				ProcessReceived(count);
			}
		}
		private void ProcessReceived(int count) {
			// A zero count means the remote end closed. If this happens during the handshake, the
			// handshake state is cleared so the bytes that remain go to the consumer as they are.
			if (count == 0) {
				if (handshaking) {
					string message = "Remote end disconnected during SSL handshake.";
					events.a9(message);
					handshaking = false;
				}
			} else {
				bufferLength += count;

				if (handshaking) {
					events.a9("Receiving " + count + " bytes of handshake data.");
				}

				// Each step reports whether unprocessed bytes remain, so a buffer holding several
				// records or handshake messages is fully worked through before the consumer is
				// called.
				bool more = (sessionOpen || handshaking);
				while (more) {
					if (handshaking) {
						more = ContinueHandshake();
					} else if (sessionOpen) {
						more = DecryptData();
					}
				}
			}
			// Set by DecryptData when the peer asks for renegotiation. The client starts a new
			// handshake, while the server only goes back to handshaking and waits for the peer.
			if (renegotiate) {
				if (isClient) {
					StartHandshake();
				}
				handshaking = true;
				renegotiate = false;
			}

			// Gives the consumer the decrypted bytes when the session is open, or the raw bytes
			// otherwise. For example, with plainLength 100, bufferLength 150 and 60 bytes
			// consumed, plainLength becomes 40, bufferLength becomes 90, and the 90 remaining
			// bytes move to the start of the buffer.
			if (!handshaking) {
				dh();
				int available = sessionOpen ? plainLength : bufferLength;
				int consumed;
				consumed = channel.cp(receiveBuffer, 0, available);
				if (sessionOpen) {
					plainLength -= consumed;
				}

				bufferLength -= consumed;
				Array.Copy(receiveBuffer, consumed, receiveBuffer, 0, bufferLength);
			}
		}

		public void q(byte[] data, int offset, int count, int mode) {
			lock (sendLock) {
				dh();

				// Sending is refused while a handshake is in progress; the caller gets a
				// SocketException and must try again later.
				if (handshaking) {
					throw new System.Net.Sockets.SocketException(10035);
				}

				if (sessionOpen) {
					// Splits the data into chunks of at most maxMessageSize bytes. For example,
					// 40000 bytes with a limit of 16384 go out as 16384, 16384 and 7232 bytes.
					// Each chunk is copied after the header space in sendBuffer and encrypted in
					// place.
					while (count > 0) {
						int chunk = Math.Min(count, maxMessageSize);

						Array.Copy(data, offset, sendBuffer, headerSize, chunk);
						int encrypted = 0;

						try {
							encrypted = ibp41k.a(sendBuffer, headerSize, trailerSize, chunk, context);
						} catch (Sys.Internal.Public.ibp41f ex) {
							throw new LibraryException(ex, 283, ex.Message);
						}
						// Encrypted output is always forwarded with mode 1 along with the
						// plaintext chunk length. Mode 2 also passes a private copy of that
						// plaintext to channel.cr, and mode 3 passes null.
						channel.cq(sendBuffer, 0, encrypted, 1, chunk);
						if (mode == 2) {
							byte[] copy = new byte[chunk];
							Array.Copy(data, offset, copy, 0, chunk);
							channel.cr(copy);
						} else if (mode == 3) {
							channel.cr(null);
						}

						count -= chunk;
						offset += chunk;
					}
				} else {
					// Without an open session the data is forwarded unencrypted and keeps the
					// caller's mode.
					channel.cq(data, offset, count, mode, count);
				}
			}
		}
		/// <summary>
		/// Creates the client context. handshaking is set only when the call asks to continue and
		/// produced a non-empty token, and that token is freed in finally even if sending it fails.
		/// </summary>
		private void StartHandshake() {
			ibp41r token = new ibp41r();
			uint flags;
			uint contextAttributes = 0;
			ulong expiry = 0;
			flags = ISC_REQ_REPLAY_DETECT | ISC_REQ_SEQUENCE_DETECT | ISC_REQ_CONFIDENTIALITY | ISC_REQ_ALLOCATE_MEMORY | ISC_REQ_EXTENDED_ERROR | ISC_REQ_STREAM;

			int status = ibp41k.a(credentials, targetName, flags, ref contextAttributes, ref expiry, ref context, ref token);
			if (status == SEC_I_CONTINUE_NEEDED && token.a != 0 && ibp41k.c(token) != IntPtr.Zero) {
				try {
					if (events != null)
						events.a9("Sending " + token.a + " bytes of handshake data.");
					SendToken(token);
					handshaking = true;
				} finally {
					ibp41k.b(token);
				}
			}
		}
		private bool ContinueHandshake() {
			ibp41r[] inputBuffers = new ibp41r[2];
			ibp41r outputToken = new ibp41r();
			uint flags;
			uint contextAttributes = 0;
			ulong expiry = 0;
			int status = 0;
			string message;

			flags = ISC_REQ_REPLAY_DETECT | ISC_REQ_SEQUENCE_DETECT | ISC_REQ_CONFIDENTIALITY
				| ISC_REQ_ALLOCATE_MEMORY | ISC_REQ_EXTENDED_ERROR | ISC_REQ_STREAM;

			// verifyingClient is true on the server side, where the peer is a client. Mutual
			// authentication is requested only there, and only if peer authentication is enabled.
			bool verifyingClient = !isClient;
			string peerRole = verifyingClient ? "client" : "server";
			if (verifyingClient && authenticatePeer)
				flags |= ISC_REQ_MUTUAL_AUTH;

			status = ibp41k.a(receiveBuffer, inputBuffers, flags, credentials, verifyingClient, bufferLength, plainLength, ref outputToken, ref context, ref contextAttributes, ref expiry);
			// The output token is sent on success, on continue, and also on failure when the
			// context reports extended error, so a token produced for a failure still reaches the
			// peer.
			if (status == 0 || status == SEC_I_CONTINUE_NEEDED || (status < 0 && (contextAttributes & ISC_RET_EXTENDED_ERROR) != 0)) {
				if (outputToken.a != 0 && ibp41k.c(outputToken) != IntPtr.Zero) {
					try {
						events.a9("Sending " + outputToken.a + " bytes of handshake data.");
						SendToken(outputToken);
					} finally {
						ibp41k.b(outputToken);
					}
				}
			}
			// Not enough bytes for a complete handshake message yet; returning false stops the
			// loop until p delivers more.
			if (status == SEC_E_INCOMPLETE_MESSAGE) {
				return false;
			}

			if (status < 0) {
				message = String.Format("Error during handshake: {0}", ibp41v.a(status));
				handshaking = false;
				AbortHandshake();
				CompleteHandshake(new LibraryException(276, message));
			}
			// Drops the processed handshake bytes by resetting bufferLength to plainLength, then
			// passes it by reference so the helper can set the count of leftover input. The final
			// return compares it with plainLength.
			bufferLength = plainLength;
			ibp41k.a(receiveBuffer, inputBuffers, ref bufferLength);
			if (status == 0) {
				// The client always checks the server certificate, while the server checks the
				// client certificate only when peer authentication is on. The certificate handle
				// is freed in finally on every path.
				if (!verifyingClient || authenticatePeer) {
					IntPtr certificate = IntPtr.Zero;
					string certificateStatus = null, subjectName = null, issuerName = null;
					try {
						int result;
						result = ibp41k.a(context, ref certificate);
						if (result != 0) {
							message = "Can't find " + peerRole + " certificate. Error " + result.ToString("X8");
							events.a9(message);
							ReportError(new LibraryException(280, message));
						} else {
							// The server certificate is checked against targetName with role 2,
							// and a client certificate against an empty name with role 1. A
							// nonzero result is reported but does not stop the code here.
							result = VerifyCertificate(certificate, verifyingClient ? "" : targetName, verifyingClient ? (uint) 1 : (uint) 2, ref certificateStatus, ref subjectName, ref issuerName);
							if(result != 0) {
								message = "Error verifying " + peerRole + " certificate: " + result.ToString("X8");
								events.a9(message);
								ReportError(new LibraryException(280, message));
							}
						}

						// An array so that events.ba can change the verdict; it is read again
						// after that call to decide whether to abort.
						bool[] chainValid = {	result == 0 };

						byte[] encoded = ibp41l.o(certificate);
						if (encoded == null || encoded.Length == 0) {
							throw new Exception();
						} else {
							encoded = TextUtil.c(TextUtil.h(encoded), "CERTIFICATE");
							events.ba(encoded, subjectName, issuerName, certificateStatus, chainValid);
						}

						if (!chainValid[0]) {
							events.a9(peerRole + " certificate verification failed. Aborting connection...");
							SystemException badCertificate = new SystemException(peerRole + " certificate verification failed. Connection aborted.");
							CompleteHandshake(badCertificate);
							return false;
						}
					} finally {
						if (certificate != IntPtr.Zero) {
							nsoftware.Sys.Internal.Public.ibp41i.a(certificate);
						}
					}
				}
				// Only at full success does the state switch to an open session. The stream sizes
				// are read before CompleteHandshake, so that q has a send buffer.
				handshaking = false;
				sessionOpen = true;
				events.a9(DescribeConnection());
				ReadStreamSizes();
				CompleteHandshake(null);
			} else if (status == SEC_I_INCOMPLETE_CREDENTIALS) {
				events.a9("Client certificate requested from server.");
				return true;
			}

			return bufferLength > plainLength;
		}
		private bool DecryptData() {
			ibp41r[] buffers = new ibp41r[4];

			// Decrypts the bytes after plainLength. An incomplete record returns false and waits
			// for more data.
			int status = ibp41k.a(buffers, context, receiveBuffer, plainLength, bufferLength);
			if (status == SEC_E_INCOMPLETE_MESSAGE) {
				return false;
			}

			// When a data buffer after the first comes back with a zero a field and the first
			// undecrypted byte is 0x15, a successful result is treated as context expired. This
			// check runs only on OS version 5.1 or when alwaysCheckCloseNotify is set.
			if (isWindowsXP || alwaysCheckCloseNotify) {
				if (status == 0) {
					for (int index = 1; index < buffers.Length; index++) {
						if (buffers[index].b == SECBUFFER_DATA && buffers[index].a == 0) {
							if (receiveBuffer[plainLength] == 0x15) {
								status = SEC_I_CONTEXT_EXPIRED;
							}
							break;
						}
					}
				}
			}

			// On close, the undecrypted bytes are discarded, so only the already decrypted bytes
			// remain for the consumer.
			if (status == SEC_I_CONTEXT_EXPIRED) {
				// Received a close message
				bufferLength = plainLength;
				sessionOpen = false;
				events.a9("Remote end signaled end of session.");
				return false;
			} else if (status == SEC_I_RENEGOTIATE) {
				renegotiate = true;
			} else if (status != 0) {
				string message = "Error decrypting data: " + ibp41v.a(status);
				throw new LibraryException(284, message);
			}

			// The helper moves the decrypted bytes and updates both counters. A true result makes
			// ProcessReceived decrypt again.
			ibp41k.a(receiveBuffer, buffers, ref plainLength, ref bufferLength);
			return (bufferLength > plainLength);
		}
		/// <summary>
		/// Returns 0 on success, or a nonzero code that is either 274, 275 or the chain status
		/// code. statusText becomes "OK" or the target and status in hex followed by a description,
		/// and the chain handle is freed in finally.
		/// </summary>
		private int VerifyCertificate(IntPtr certificate, string target, uint role, ref string statusText, ref string subjectName, ref string issuerName) {
			IntPtr chain = IntPtr.Zero;
			int result = 0;
			subjectName = ibp41l.c(certificate);
			issuerName = ibp41l.i(certificate);

			try {
				try {
					chain = Sys.Internal.Public.ibp41ab.a(certificate, chainOptions);
				} catch (Sys.Internal.Public.ibp41f exi) {
					result = 274;
					Fail(new LibraryException(exi));
					return result;
				}

				Sys.Internal.Public.ibp41d chainStatus = new Sys.Internal.Public.ibp41d();
				bool verified = ibp41k.a(target, chain, role, chainFlags, ref chainStatus);
				if (!verified) {
					result = 275;
					string message = "Cannot verify certificate chain: " + ibp41v.b();
					Fail(new LibraryException(275, message));
					return result;
				}
				// The chain status itself becomes the result, so any nonzero chain status counts
				// as a verification failure for the caller.
				result = (int)chainStatus.b;
				statusText = target + " [" + chainStatus.b.ToString("X8") + "] ";

				switch (chainStatus.b) {
				case 0:
					statusText = "OK";
					break;
				case CERT_E_EXPIRED:
					statusText += "A required certificate is not within its validity period.";
					break;
				case CERT_E_VALIDITYPERIODNESTING:
					statusText += "The validity periods of the certification chain do not nest correctly.";
					break;
				case CERT_E_ROLE:
					statusText += "A certificate that can only be used as an end-entity is being used as a CA or visa versa.";
					break;
				case CERT_E_PURPOSE:
					statusText += "A certificate is being used for a non permitted purpose.";
					break;
				case CERT_E_UNTRUSTEDROOT:
					statusText += "A certification chain processed correctly but terminated in a root certificate not trusted by the trust provider.";
					break;
				case CERT_E_CHAINING:
					statusText += "A chain of certificates was not correctly created.";
					break;
				case CERT_E_REVOKED:
					statusText += "A certificate in the chain has been explicitly revoked by its issuer.";
					break;
				case CERT_E_UNTRUSTEDTESTROOT:
					statusText += "The root certificate is a testing certificate and policy settings disallow test certificates.";
					break;
				case CERT_E_REVOCATION_FAILURE:
					statusText += "The revocation process could not continue. The certificates could not be checked.";
					break;
				case CERT_E_CN_NO_MATCH:
					statusText += "The certificate's CN name does not match the passed value.";
					break;
				case CERT_E_WRONG_USAGE:
					statusText += "The certificate is not valid for the requested usage.";
					break;
				case TRUST_E_CERT_SIGNATURE:
					statusText += "The signature of the certificate cannot be verified.";
					break;
				case TRUST_E_BASIC_CONSTRAINTS:
					statusText += "The certificate's basic constraints are invalid or missing.";
					break;
				case CRYPT_E_REVOKED:
					statusText += "The certificate or signature has been revoked.";
					break;
				case CRYPT_E_REVOCATION_OFFLINE:
					statusText += "Since the revocation server was offline, the called function was not able to complete the revocation check.";
					break;
				default:
					statusText += "(unknown status code)";
					break;
				}
			}
			finally {
				if (chain != IntPtr.Zero) {
					nsoftware.Sys.Internal.Public.ibp41i.b(chain);
				}
			}

			return result;
		}
		/// <summary>
		/// The sizes from the context fix the layout of sendBuffer: header at offset 0, then up to
		/// maxMessageSize bytes of payload, then the trailer.
		/// </summary>
		private void ReadStreamSizes() {
			Sys.Internal.Public.ibp41s sizes = new Sys.Internal.Public.ibp41s();
			int status = ibp41k.a(context, ref sizes);
			if (status != 0) {
				Fail(new SystemException("Could not retreive needed SSL parameters from the system."));
				return;
			}
			headerSize = sizes.a;
			maxMessageSize = sizes.c;
			trailerSize = sizes.b;

			try {
				sendBuffer = new byte[headerSize + maxMessageSize + trailerSize];
			} catch (SystemException ex) {
				Fail(ex);
				return;
			}
		}
		/// <summary>
		/// Wraps the error in a LibraryException if needed, then passes it to the channel and to
		/// the event sink when that sink is an ibp41d4.
		/// </summary>
		private void ReportError(Exception error) {
			LibraryException exc;
			if (error is LibraryException) {
				exc = (LibraryException)error;
			} else {
				exc = new LibraryException(error);
			}
			if (channel != null) {
				channel.cs(exc);
			}
			if (events != null) {
				ibp41d4 reporter = events as ibp41d4;
				if (reporter != null) {
					reporter.bz(exc.b(), error.Message);
				}
			}
		}
		/// <summary>
		/// Converts the native token to bytes and sends them unencrypted with mode 1. The caller
		/// still owns the token and frees it.
		/// </summary>
		private void SendToken(ibp41r token) {
			byte[] bytes = ibp41k.a(token);
			if (channel != null) {
				channel.cq(bytes, 0, bytes.Length, 1, bytes.Length);
			}
		}
		/// <summary>
		/// Clears the field after releasing, so a second call, including one from the finalizer,
		/// does nothing.
		/// </summary>
		private void ReleaseContext() {
			if (context != null) {
				nsoftware.Sys.Internal.Public.ibp41i.amp(context);
				context = null;
			}
		}
		/// <summary>
		/// Runs only with an open session: it applies a token to the context, makes one more
		/// context call with the usual flags, and sends any token that results. Every exception
		/// goes to d instead of reaching the caller.
		/// </summary>
		public void r() {
			try {
				if (sessionOpen) {
					ibp41r token = new ibp41r();
					uint contextAttributes = 0;
					ulong expiry = 0;

					uint flags;
					int status;
					if (ibp41k.a(ref token, ref context) < 0) {
						return;
					}

					flags = ISC_REQ_REPLAY_DETECT | ISC_REQ_SEQUENCE_DETECT | ISC_REQ_CONFIDENTIALITY | ISC_REQ_ALLOCATE_MEMORY | ISC_REQ_EXTENDED_ERROR | ISC_REQ_STREAM;
					status = ibp41k.a(credentials, targetName, flags, ref contextAttributes, ref expiry, ref context, ref token);
					if (status >= 0) {
						if (ibp41k.c(token) != IntPtr.Zero && token.a != 0) {
							try {
								SendToken(token);
							} finally {
								ibp41k.b(token);
							}
						}
					}
				}
			} catch (Exception ex) {
				d(ex);
			}
		}
		/// <summary>
		/// Calls r first, then notifies the event sink when it is an ibp41gf.
		/// </summary>
		private void AbortHandshake() {
			r();
			if (events != null) {
				ibp41gf handler = events as ibp41gf;
				if (handler != null) {
					handler.cd();
				}
			}
		}
		/// <summary>
		/// Builds one line describing the negotiated session. Unknown protocols are shown as 8 hex
		/// digits and unknown algorithms as 4, so info.a = 0x80 gives "TLS1", while 0x200 would
		/// give "00000200".
		/// </summary>
		private string DescribeConnection() {
			Sys.Internal.Public.ibp41b info = new Sys.Internal.Public.ibp41b();
			string text, result;
			if (ibp41k.a(context, ref info) != 0) {
				result = "Connection info not available.";
			}
			else {
				text = "Negotiated SSL parameters:";

				text += " Protocol: ";
				switch (info.a) {
				case SP_PROT_PCT1_CLIENT:
				case SP_PROT_PCT1_SERVER:
					text += "PCT1";
					break;
				case SP_PROT_SSL2_CLIENT:
				case SP_PROT_SSL2_SERVER:
					text += "SSL2";
					break;
				case SP_PROT_SSL3_CLIENT:
				case SP_PROT_SSL3_SERVER:
					text += "SSL3";
					break;
				case SP_PROT_TLS1_CLIENT:
				case SP_PROT_TLS1_SERVER:
					text += "TLS1";
					break;
				default:
					text += info.a.ToString("X8");
					break;
				}

				text += " Cipher: ";
				switch (info.b) {
				case CALG_SKIPJACK: text += "Skipjack";break;
				case CALG_RC2: text += "RC2"; break;
				case CALG_RC4: text += "RC4"; break;
				case CALG_DES:
				// Both identifiers are reported as DES.
				case CALG_CYLINK_MEK: text += "DES"; break;
				case CALG_3DES: text += "Triple DES"; break;
				default:text += info.b.ToString("X4");break;
				}

				text =text + " Cipher strength: " + info.c;
				text += " Hash: ";
				switch (info.d) {
				case CALG_MD5:text += "MD5"; break;
				case CALG_SHA1:text += "SHA"; break;
				default:text += info.d.ToString("X4"); break;
				}

				// Unlike the other strengths, the hash strength is printed in hex.
				text += " Hash strength: "+ info.e.ToString("X8");

				text += " Key exchange: ";
				switch (info.f) {
				case CALG_RSA_SIGN: 
				case CALG_RSA_KEYX: text += "RSA"; break;
				case CALG_KEA_KEYX: text += "KEA"; break;
				case CALG_DH_EPHEM: text += "DH Ephemeral"; break;
				default:	text += info.f.ToString("X4");	break;
				}

				text = text + " Key exchange strength: " + info.g;
				result = text;
			}
			return result;
		}
		/// <summary>
		/// Always throws, so a return after a call to it is never reached.
		/// </summary>
		private void Fail(Exception error) {
			throw error;
		}
		/// <summary>
		/// A null error means the handshake succeeded. Any other error is wrapped as a
		/// LibraryException and passed to an ibp41gf event sink, and the channel is notified in
		/// either case.
		/// </summary>
		private void CompleteHandshake(Exception error) {
			LibraryException rtx = null;
			if (error != null) {
				if (error is LibraryException) {
					rtx = (LibraryException) error;
				} else {
					rtx = new LibraryException(error);
				}
			}
			if (events != null) {
				ibp41gf hk = events as ibp41gf;
				if (hk != null) {
					hk.a(rtx);
				}
			}
			if (channel != null) {
				channel.ct();
			}
		}

	}
}
