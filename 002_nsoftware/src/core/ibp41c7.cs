/*
 * Runs the SSL 3.0 / TLS 1.0 record and handshake protocol for one connection, on either the
 * client or the server side, on top of an IDataReceiver that carries the raw bytes. Incoming bytes
 * enter through p, which joins them with any partial record left from the last call, cuts out
 * whole records, decrypts them once a read state is active, and hands each to the handshake,
 * alert, change-cipher-spec or application-data handler by content type. Outgoing bytes enter
 * through q, which blocks until the handshake is over and then frames, MACs, pads and encrypts
 * them. Two HandshakeParameters objects are shared by all of these steps: pendingContext holds
 * what is being negotiated and currentContext what protects records now, and ChangeCipherSpec
 * moves the read or write state from one to the other. The state field decides which handshake
 * message is accepted next, o must be called before anything else, and a nested class walks
 * certificate chains and builds DER-encoded names for CertificateRequest.
 */
namespace nsoftware.core
{
    using System;
    using System.Collections;
    using System.Net;
    using System.Security.Cryptography;
    using nsoftware.core.j2cs;

    internal class ibp41c7 : IRequestChannel
    {
        /// <summary>
        /// Byte sink and event target for this channel; every use is guarded by a null check, so
        /// after r clears it, writes, deliveries and notifications are silently skipped.
        /// </summary>
        private IDataReceiver connection;
        private ISecureEvents listener;
        private bool isClient;
        /// <summary>
        /// Serializes callers of q so application writes from several threads never interleave
        /// their records.
        /// </summary>
        private object sendLock;
        /// <summary>
        /// Guards only the joining and splitting of input in p; the records themselves are
        /// processed after the lock is released.
        /// </summary>
        private object receiveLock;
        /// <summary>
        /// Tail bytes of a record that has not fully arrived yet; they are put in front of the next
        /// input in p, and the field is null when nothing is left over.
        /// </summary>
        private byte[] pendingInput;
        /// <summary>
        /// Parameters that protect records right now; null until the first ChangeCipherSpec (or a
        /// resumed ServerHello) sets it.
        /// </summary>
        private HandshakeParameters currentContext;
        /// <summary>
        /// Parameters being negotiated by the handshake in progress; a new one is created on every
        /// ClientHello, sent or received.
        /// </summary>
        private HandshakeParameters pendingContext;
        /// <summary>
        /// Handshake position: 0 after ClientHello is sent, 1 after ServerHello, 2 while a server
        /// waits for the first hello, 3 after CertificateRequest is sent, 4 after a client
        /// Certificate arrives, 8 during key exchange and Finished, 10 once the handshake is
        /// complete, 20 after close_notify.
        /// </summary>
        private int state;
        /// <summary>
        /// Concatenated handshake messages of the current handshake, hashed for Finished and
        /// CertificateVerify; it is reset when a ClientHello is sent and when the handshake
        /// completes.
        /// </summary>
        private Packet handshakeMessages;
        private RandomNumberGenerator random;
        private bool authenticateClients;
        private ibp41km certificate;
        private SessionEntry session;
        private bool resumed;
        private SessionCache sessionCache;
        /// <summary>
        /// Bit mask of enabled protocol versions; ab tests bits 0x30 and z tests bits 0xc0, so the
        /// default 0xffff enables both versions.
        /// </summary>
        private int protocols;
        private string serverName;
        private Packet outputBuffer;
        private string cipherSuites;
        /// <summary>
        /// Application bytes the connection refused to accept, kept so they can be handed over
        /// again before newer data.
        /// </summary>
        private byte[] undeliveredData;
        private long byteCount;
        private long byteLimit;
        private static long DefaultByteLimit;

        /// <summary>
        /// Defaults to every protocol bit set, any cipher suite ("*"), no local certificate, no
        /// session and no cache; the final assignment from the parameter decides which side this
        /// channel plays.
        /// </summary>
        public ibp41c7(bool isClient)
        {
            this.isClient = true;
            this.sendLock = new object();
            this.receiveLock = new object();
            this.pendingInput = null;
            this.handshakeMessages = new Packet();
            this.random = null;
            this.authenticateClients = false;
            this.certificate = null;
            this.session = null;
            this.resumed = false;
            this.sessionCache = null;
            this.protocols = 0xffff;
            this.serverName = null;
            this.outputBuffer = null;
            this.cipherSuites = "*";
            this.undeliveredData = null;
            this.byteCount = 0;
            this.byteLimit = DefaultByteLimit;
            this.isClient = isClient;
        }

        /// <summary>
        /// Local certificate, used for the Certificate message and for signing ServerKeyExchange
        /// and CertificateVerify, and copied into each new context by CreateContext.
        /// </summary>
        public void i(ibp41km value)
        {
            this.certificate = value;
        }

        /// <summary>
        /// On a server, makes SendServerReply send a CertificateRequest and makes
        /// ProcessCertificate fail when the client sends no certificate.
        /// </summary>
        public void h(bool value)
        {
            this.authenticateClients = value;
        }

        public object j()
        {
            return this.session;
        }

        /// <summary>
        /// Values that are not a SessionEntry, null included, are ignored and the previous session
        /// is kept.
        /// </summary>
        public void k(object value)
        {
            if ((value is SessionEntry))
            {
                this.session = (SessionEntry) value;
            }
        }

        /// <summary>
        /// Cache a server stores sessions in at ChangeCipherSpec and searches on ClientHello; with
        /// null, every server handshake is a full one.
        /// </summary>
        public void m(SessionCache value)
        {
            this.sessionCache = value;
        }

        public void l(int value)
        {
            this.protocols = value;
        }

        /// <summary>
        /// True when either bit 0x10 or 0x20 is set; GetClientVersion and NegotiateVersion use it
        /// to allow version 0x300.
        /// </summary>
        public bool ab()
        {
            return ((this.protocols & 0x30) != 0);
        }

        /// <summary>
        /// True when either bit 0x40 or 0x80 is set; it allows version 0x301.
        /// </summary>
        public bool z()
        {
            return ((this.protocols & 0xc0) != 0);
        }

        /// <summary>
        /// The name is offered as a server_name extension only when it is not an IP literal, is
        /// compared with the certificate CN on the client, and is stored with the session.
        /// </summary>
        public void g(string value)
        {
            this.serverName = value;
        }

        /// <summary>
        /// Null or empty means every suite ("*"); anything else is upper-cased, so "rc4" is stored
        /// as "RC4".
        /// </summary>
        public void f(string value)
        {
            if ((value == null) || (value.Length == 0))
            {
                value = "*";
            }
            this.cipherSuites = value.ToUpper();
        }

        /// <summary>
        /// True while a handshake is still running, that is in every state except 10 (complete) and
        /// 20 (closed); q and SendApplicationData spin on it.
        /// </summary>
        public bool aa()
        {
            return ((this.state != 10) && (this.state != 20));
        }

        /// <summary>
        /// Starts the channel: the random generator is created here, so every method that uses
        /// random needs o to have run first. A client sends its ClientHello at once, a server moves
        /// to state 2 and waits; any failure is reported through HandleError and then rethrown
        /// wrapped.
        /// </summary>
        public void o(IDataReceiver value)
        {
            try
            {
                this.connection = value;
                this.random = RandomNumberGenerator.Create();
                // Both contexts are cleared so that a reused channel does not resume or encrypt
                // with earlier keys.
                this.currentContext = this.pendingContext = null;
                if (this.isClient == true)
                {
                    this.SendClientHello();
                }
                else
                {
                    this.state = 2;
                }
            }
            catch (Exception ex)
            {
                this.HandleError(ex);
                throw new LibraryException(ex);
            }
        }

        /// <summary>
        /// Detaches the connection; it does not reset state or keys.
        /// </summary>
        public void r()
        {
            this.connection = null;
        }

        /// <summary>
        /// Input may hold any number of records and end in the middle of one. For example, 3
        /// leftover bytes plus 10 new ones form a 13-byte buffer; SplitRecords takes out every
        /// complete record and stores the rest in pendingInput again.
        /// </summary>
        public void p(byte[] buffer, int offset, int count)
        {
            ibp41d records = null;
            lock(this.receiveLock)
            {
            int pendingLength = (this.pendingInput != null) ? this.pendingInput.Length : 0;
            Packet data = new Packet(pendingLength + count);
            if (pendingLength > 0)
            {
                data.a(this.pendingInput);
            }
            data.a(buffer, offset, count);
            records = this.SplitRecords(data);
            }
            // Records are processed outside receiveLock; any failure is reported once through
            // HandleError, and exceptions that are not yet LibraryException are wrapped.
            try
            {
                this.ProcessRecords(records);
            }
            catch (Exception ex)
            {
                this.HandleError(ex);
                if (ex is LibraryException)
                {
                    throw;
                }
                throw new LibraryException(ex);
            }
            // After close_notify has set state 20, the connection is told so once this batch has
            // been handled.
            if ((this.state == 20) && (this.connection != null))
            {
                this.connection.cu();
            }
        }

        /// <summary>
        /// After close_notify (state 20) bytes go to the connection as they are, with no record
        /// framing; otherwise the caller is blocked in WaitForEvents until the handshake has
        /// finished.
        /// </summary>
        public void q(byte[] buffer, int offset, int count, int flags)
        {
            lock (this.sendLock)
            {
                if ((this.state == 20) && (this.connection != null))
                {
                    this.connection.cq(buffer, offset, count, flags, count);
                }
                else
                {
                    while (this.aa())
                    {
                        this.WaitForEvents();
                    }
                    try
                    {
                        this.SendApplicationData(buffer, offset, count);
                    }
                    catch (Exception ex)
                    {
                        this.HandleError(ex);
                        if (ex is LibraryException)
                        {
                            throw;
                        }
                        throw new LibraryException(ex);
                    }
                }
            }
        }

        public void n(ISecureEvents value)
        {
            this.listener = value;
        }

        /// <summary>
        /// Reports a problem that does not end the connection: it notifies the connection and, when
        /// the listener supports it, the listener, but does not change state.
        /// </summary>
        private void ReportError(int code, string message)
        {
            if (this.connection != null)
            {
                this.connection.cs(new LibraryException(code, message));
            }
            if (this.listener != null)
            {
                ibp41d4 events = this.listener as ibp41d4;
                if (events != null)
                {
                    events.bz(code, message);
                }
            }
        }

        /// <summary>
        /// Turns any exception into a LibraryException, passes it to the connection and to the
        /// listener, and, unless the handshake has already completed (state 10), also ends the
        /// handshake with that error.
        /// </summary>
        private void HandleError(Exception exception)
        {
            LibraryException error;
            if ((exception is LibraryException))
            {
                error = (LibraryException) exception;
            }
            else
            {
                error = new LibraryException(exception);
            }
            if (this.connection != null)
            {
                this.connection.cs(error);
            }
            if (this.listener != null)
            {
                ibp41d4 events = this.listener as ibp41d4;
                if (events != null)
                {
                    // The error code comes from the wrapped error, while the text is the original
                    // exception's message.
                    events.bz(error.b(), exception.Message);
                }
            }
            if (this.state != 10)
            {
                this.NotifyHandshakeEnd(error);
            }
        }

        private void Log(string message)
        {
            if (this.listener != null)
            {
                this.listener.a9(message);
            }
        }

        /// <summary>
        /// The listener receives a one-element array that starts as whether the status equals
        /// TlsUtil.j and may change it to override the decision; with no listener, only that status
        /// is accepted.
        /// </summary>
        private bool ConfirmCertificate(byte[] encoded, ibp41km cert, uint status, string statusText)
        {
            bool accepted;
            if (this.listener != null)
            {
                bool[] accept = new bool[1] { status == TlsUtil.j };
                this.listener.ba(encoded, cert.w(), cert.i(), statusText, accept);
                accepted = accept[0];
            }
            else
            {
                accepted = (status == TlsUtil.j);
            }
            return accepted;
        }

        /// <summary>
        /// A null error means success; CompleteHandshake passes null, and HandleError passes the
        /// failure.
        /// </summary>
        private void NotifyHandshakeEnd(LibraryException error)
        {
            if (this.listener != null)
            {
                ibp41gf events = this.listener as ibp41gf;
                if (events != null)
                {
                    events.a(error);
                }
            }
            if (this.connection != null)
            {
                this.connection.ct();
            }
        }

        /// <summary>
        /// Lets the connection process pending events while q or SendApplicationData waits for the
        /// handshake; with no connection the wait loops do no work in each pass.
        /// </summary>
        private void WaitForEvents()
        {
            if (this.connection != null)
            {
                this.connection.cv();
            }
        }

        /// <summary>
        /// From here on Write appends to one buffer of 0x4000 (16384) bytes capacity instead of
        /// writing, so a whole handshake flight leaves in a single cq call.
        /// </summary>
        private void BeginBuffering()
        {
            this.outputBuffer = new Packet(0x4000);
        }

        private void FlushBuffered()
        {
            // The field is cleared before Write is called; otherwise Write would append the
            // buffered bytes to the buffer itself instead of sending them.
            Packet buffered = this.outputBuffer;
            this.outputBuffer = null;
            this.Write(buffered);
        }

        /// <summary>
        /// Cuts application data into records of at most 0x4000 (16384) bytes; 40000 bytes become
        /// 16384, 16384 and 7232. The handshake check is repeated for each chunk, so a
        /// renegotiation started in the middle pauses the chunks not yet sent.
        /// </summary>
        private void SendApplicationData(byte[] buffer, int offset, int count)
        {
            int remaining = count;
            while (remaining > 0)
            {
                int chunk = Math.Min(0x4000, remaining);
                while (this.aa())
                {
                    this.WaitForEvents();
                }
                // Content type 0x17 (23) is application data, sent with the version negotiated in
                // the current context.
                this.SendRecord(0x17, this.currentContext.aaq, buffer, offset, chunk);
                offset += chunk;
                remaining -= chunk;
            }
        }

        private void SendRecord(byte contentType, short version, Packet body)
        {
            this.SendRecord(contentType, version, body.a(), 0, body.j());
        }

        /// <summary>
        /// Builds a plaintext record of content type, version, count and body; once currentContext
        /// says records are protected, the whole record goes to EncryptAndWrite, which reads the
        /// header fields back out.
        /// </summary>
        private void SendRecord(byte contentType, short version, byte[] buffer, int offset, int count)
        {
            Packet record = this.CreateRecord(contentType, version);
            record.f(count);
            record.a(buffer, offset, count);
            if ((this.currentContext != null) && this.currentContext.d())
            {
                this.EncryptAndWrite(new Packet(record.k()));
            }
            else
            {
                this.Write(record);
            }
        }

        /// <summary>
        /// The length is filled in before the message is added to the transcript, so the hashed
        /// bytes are exactly the ones sent; pendingContext must exist, since its version is used
        /// for the record.
        /// </summary>
        private void SendHandshake(Packet message)
        {
            this.WriteHandshakeLength(message);
            this.handshakeMessages.a(message.k());
            this.SendRecord(0x16, this.pendingContext.aaq, message);
        }

        /// <summary>
        /// The four header bytes, type and length, are not counted; a 40-byte message gets 36
        /// written at offset 1.
        /// </summary>
        private void WriteHandshakeLength(Packet message)
        {
            int length = message.j() - 4;
            message.a(1, length);
        }

        /// <summary>
        /// Appends the MAC of the content to the content and then pads it so that content, MAC,
        /// padding and the final padding-length byte fill whole cipher blocks. With an 8-byte block
        /// and 21 bytes of content plus MAC, padding = 8 - (22 % 8) = 2 and 21 + 2 + 1 = 24.
        /// </summary>
        private void EncryptAndWrite(Packet record)
        {
            byte contentType = record.b();
            short version = record.f();
            int length = record.f();
            Packet plain = new Packet();
            int blockSize = this.currentContext.o.abf.s();
            byte[] content = record.e(length);
            plain.a(content);
            // The sequence number comes from the write state, which ChangeCipherSpec installs in
            // currentContext.o.
            long sequence = this.currentContext.o.a();
            this.AppendMac(content, plain, sequence, contentType);
            int plainLength = plain.j();
            int padding = blockSize - ((plainLength + 1) % blockSize);
            // When content plus MAC plus one byte already fills whole blocks, the formula gives a
            // full block of padding; it is set to zero so no extra block is added.
            if (padding == blockSize)
            {
                padding = 0;
            }
            // Each padding byte, and the length byte after them, holds the padding count, so 2
            // bytes of padding are written as 2, 2 followed by the length byte 2.
            for (int i = 0; i < padding; i++)
            {
                plain.j(padding);
            }
            plain.j(padding);
            byte[] encrypted = this.currentContext.o.abf.b(plain.k());
            Packet output = this.CreateRecord(contentType, version);
            output.f(encrypted.Length);
            output.a(encrypted);
            this.Write(output);
        }

        /// <summary>
        /// Sends straight to the connection unless BeginBuffering has set up a buffer, in which
        /// case bytes are held until FlushBuffered.
        /// </summary>
        private void Write(Packet data)
        {
            byte[] buffer = data.a();
            int count = data.j();
            if (this.outputBuffer == null)
            {
                if (this.connection != null)
                {
                    this.connection.cq(buffer, 0, count, 1, count);
                }
            }
            else
            {
                this.outputBuffer.a(buffer, 0, count);
            }
        }

        private Packet CreateRecord(byte contentType, short version)
        {
            Packet record = new Packet();
            record.a(contentType);
            record.a(version);
            return record;
        }

        /// <summary>
        /// Writes the message type and a length placeholder that WriteHandshakeLength fills in once
        /// the body is complete.
        /// </summary>
        private Packet CreateHandshake(byte messageType)
        {
            Packet message = new Packet();
            message.a(messageType);
            message.b(0);
            return message;
        }

        /// <summary>
        /// Dispatches each record by content type. Once close_notify has arrived (state 20),
        /// records are handed to the connection whole, header included, with no decryption.
        /// </summary>
        private void ProcessRecords(ibp41d records)
        {
            for (int i = 0; i < records.c(); i++)
            {
                Packet raw = (Packet) records.d(i);
                // The undecrypted record is kept apart, because the SSL 2.0 path needs the
                // original bytes while decryption replaces record.
                Packet record = raw;
                if (this.state == 20)
                {
                    this.Deliver(record.a(), 0, record.j());
                }
                else
                {
                    // Records are decrypted only once currentContext reports an active read state,
                    // that is after the peer's ChangeCipherSpec.
                    if ((this.currentContext != null) && this.currentContext.g())
                    {
                        record = this.DecryptRecord(record);
                    }
                    // Content types 20 to 23 are ChangeCipherSpec, alert, handshake and
                    // application data.
                    switch (record.b())
                    {
                        case 22:
                            this.ProcessHandshake(record);
                            break;

                        case 21:
                            this.ProcessAlert(record);
                            break;

                        case 20:
                            this.ProcessChangeCipherSpec();
                            break;

                        case 23:
                            this.ProcessApplicationData(record);
                            break;

                        default:
                            // An unknown content type is only tolerated while a server waits for
                            // its first hello (state 2), where it is read as an SSL 2.0-format
                            // ClientHello; in any other state it is fatal.
                            if (this.state == 2)
                            {
                                this.ProcessSsl2Record(raw);
                            }
                            else
                            {
                                throw new LibraryException(0x116, "SSL data packet with unknown Content Type");
                            }
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Accepts only message type 1, a ClientHello; the top bit of the two-byte SSL 2.0 header
        /// is masked off to get the length, and the message is added to the transcript from offset
        /// 2, after that header.
        /// </summary>
        private void ProcessSsl2Record(Packet record)
        {
            record.b();
            int length = record.k(0) & 0x7fff;
            byte messageType = record.b();
            if (messageType != 1)
            {
                throw new LibraryException(0x116, "SSL 2.0 not supported");
            }
            this.AddHandshakeMessage(messageType, record, 2, length);
            this.ProcessSsl2ClientHello(record);
        }

        /// <summary>
        /// HelloRequest (type 0) never enters the transcript, so it does not change the Finished
        /// hashes.
        /// </summary>
        private void AddHandshakeMessage(byte messageType, Packet data, int offset, int count)
        {
            if (messageType == 0)
            {
                return;
            }
            byte[] message = data.b(offset, count);
            this.handshakeMessages.a(message);
        }

        /// <summary>
        /// Decrypts with the read state currentContext.n, takes the padding count from the last
        /// byte and removes padding, MAC and the length byte. With 32 decrypted bytes, a 20-byte
        /// MAC and 3 bytes of padding, data = 32 - 1 - 3 - 20 = 8 bytes. The MAC is then recomputed
        /// over those bytes and checked byte by byte.
        /// </summary>
        private Packet DecryptRecord(Packet record)
        {
            Packet result = new Packet();
            byte contentType = record.b();
            result.a(contentType);
            short version = record.f();
            result.a(version);
            int length = record.f();
            byte[] encrypted = record.e(length);
            byte[] decrypted = this.currentContext.n.abf.d(encrypted);
            int total = decrypted.Length;
            int padding = decrypted[total - 1];
            // The padding bytes are checked only on the path where currentContext.f() is true, the
            // same flag that selects the TLS MAC and TLS master secret; otherwise the padding
            // content is ignored.
            if (this.currentContext.f())
            {
                for (int i = total - 2; i > (total - 1) - padding; i--)
                {
                    if (decrypted[i] != (byte) padding)
                    {
                        // A padding or MAC failure sends a fatal alert with description 20
                        // (bad_record_mac) before throwing.
                        this.SendAlert(2, 20);
                        throw new LibraryException(0x11e, "Invalid padding found in encrypted packet");
                    }
                }
            }
            int macLength = this.currentContext.n.abf.m();
            int dataLength = total - 1 - padding - macLength;
            long sequence = this.currentContext.n.a();
            byte[] mac = this.ComputeMac(this.currentContext.n, decrypted, 0, dataLength, sequence, contentType);
            for (int i = 0; i < macLength; i++)
            {
                if (decrypted[dataLength + i] != mac[i])
                {
                    this.SendAlert(2, 20);
                    throw new LibraryException(0x11e, "Invalid MAC found in encrypted packet");
                }
            }
            // The result is a new plaintext record of the original type and version with the
            // shorter length, so the handlers can read it as if it had never been encrypted.
            result.f(dataLength);
            result.a(decrypted, 0, dataLength);
            return new Packet(result.a(), 0, result.j());
        }

        /// <summary>
        /// Copies the bytes from offset to the end into pendingInput, or sets it to null when
        /// offset is exactly at the end.
        /// </summary>
        private void KeepRemainder(Packet data, int offset)
        {
            int remaining = data.j() - offset;
            if (remaining == 0)
            {
                this.pendingInput = null;
            }
            else
            {
                this.pendingInput = data.i(offset);
            }
        }

        /// <summary>
        /// Returns the next whole record starting at offset, or null after saving the tail when it
        /// is not complete. A known content type uses the five-byte header, with the length at
        /// offset + 3: a length of 0x0130 (304) needs 309 available bytes. Anything else is
        /// measured as an SSL 2.0 record with a 15-bit length plus two header bytes.
        /// </summary>
        private Packet ReadRecord(Packet data, int offset)
        {
            int available = data.j() - offset;
            if (available < 5)
            {
                this.KeepRemainder(data, offset);
                return null;
            }
            byte contentType = data.g(offset);
            if (TlsUtil.a(contentType))
            {
                int length = data.k(offset + 3);
                if (available < (length + 5))
                {
                    this.KeepRemainder(data, offset);
                    return null;
                }
                int count = length + 5;
                return new Packet(data.a(), offset, count);
            }
            int ssl2Length = data.k(0) & 0x7fff;
            if (available < (ssl2Length + 2))
            {
                this.KeepRemainder(data, offset);
                return null;
            }
            return new Packet(data.a(), offset, ssl2Length + 2);
        }

        /// <summary>
        /// Collects the records in data, one after another; every record refers to the shared
        /// buffer at its offset. When the last record ends exactly at the end of the buffer, the
        /// next ReadRecord sees fewer than 5 bytes and KeepRemainder sets pendingInput to null,
        /// which ends the loop.
        /// </summary>
        private ibp41d SplitRecords(Packet data)
        {
            ibp41d records = new ibp41d();
            int offset = 0;
            bool more = true;
            while (more)
            {
                Packet record = this.ReadRecord(data, offset);
                if ((record != null) && (record.j() != 0))
                {
                    records.Add(record);
                    offset += record.j();
                }
                else
                {
                    more = false;
                }
            }
            return records;
        }

        /// <summary>
        /// Passes application data to the connection, whose cp returns how many bytes it accepted.
        /// Bytes refused earlier are offered first so their order is kept; if they still do not all
        /// fit, this record is queued behind them and nothing newer is offered. For example, a
        /// 100-byte record of which 60 are accepted leaves 40 bytes in undeliveredData.
        /// </summary>
        private void ProcessApplicationData(Packet record)
        {
            record.f();
            if (this.connection != null)
            {
                int length = record.f();
                int delivered = 0;
                int offset = record.e();
                byte[] buffer = record.a();
                if (this.undeliveredData != null)
                {
                    delivered = this.Deliver(this.undeliveredData, 0, this.undeliveredData.Length);
                    if (delivered < this.undeliveredData.Length)
                    {
                        Packet remaining = new Packet();
                        remaining.a(this.undeliveredData, delivered, this.undeliveredData.Length - delivered);
                        remaining.a(buffer, offset, length);
                        this.undeliveredData = remaining.a();
                        return;
                    }
                }
                delivered = this.Deliver(buffer, offset, length);
                if (delivered < length)
                {
                    this.undeliveredData = TextUtil.h(buffer, offset + delivered, length - delivered);
                }
                else
                {
                    this.undeliveredData = null;
                }
            }
        }

        /// <summary>
        /// Returns 0 when there is no connection, which the callers treat as nothing accepted.
        /// </summary>
        private int Deliver(byte[] buffer, int offset, int count)
        {
            if (this.connection != null)
            {
                return this.connection.cp(buffer, offset, count);
            }
            return 0;
        }

        /// <summary>
        /// Makes one more attempt at queued bytes when close_notify arrives; the count accepted is
        /// not checked and the queue is left as it is.
        /// </summary>
        private void FlushUndelivered()
        {
            if ((this.connection != null) && (this.undeliveredData != null))
            {
                this.Deliver(this.undeliveredData, 0, this.undeliveredData.Length);
            }
        }

        /// <summary>
        /// Description 0 (close_notify) is checked before the level, so it closes the channel at
        /// any level: queued data is offered again and state 20 makes aa false and later records
        /// pass through raw. Other fatal alerts go to HandleError without throwing, so processing
        /// continues, and warnings are only logged.
        /// </summary>
        private void ProcessAlert(Packet record)
        {
            record.h();
            byte level = record.b();
            byte description = record.b();
            string text = TlsUtil.a((int) description);
            if (description == 0)
            {
                this.FlushUndelivered();
                this.Log("Received ALERT_CLOSE_NOTIFY, closing SSL connection");
                this.state = 20;
            }
            else if (level == 2)
            {
                this.HandleError(new LibraryException(0x11e, "Received fatal alert: " + text));
            }
            else
            {
                this.Log("Warning Alert: " + text);
            }
        }

        /// <summary>
        /// Moves the read state from pendingContext into currentContext and calls c() on it before
        /// merging the rest of the pending parameters. currentContext must already exist: the
        /// server creates it in SendServerReply, and the client gets it in SendChangeCipherSpec or
        /// in a resumed ProcessServerHello.
        /// </summary>
        private void ProcessChangeCipherSpec()
        {
            this.currentContext.n = this.pendingContext.n;
            this.currentContext.n.c();
            this.Log("ChangeCipherSpec message received. Switching read context");
            this.currentContext.a(this.pendingContext);
        }

        /// <summary>
        /// One record may carry several handshake messages, each using its length plus four header
        /// bytes, so remaining drops by total in each pass. Most messages are added to the
        /// transcript before they are handled, because handling may send replies that extend it;
        /// CertificateVerify and Finished are added afterwards, because checking them hashes only
        /// the messages before them.
        /// </summary>
        private void ProcessHandshake(Packet record)
        {
            short version = record.f();
            int remaining = record.f();
            while (remaining > 0)
            {
                int start = record.e();
                byte messageType = record.b();
                int length = record.d();
                int total = length + 4;
                switch (messageType)
                {
                    case 0:
                        this.ProcessHelloRequest(record, length);
                        break;

                    case 1:
                        this.AddHandshakeMessage(messageType, record, start, total);
                        this.ProcessClientHello(record, length);
                        break;

                    case 2:
                        this.AddHandshakeMessage(messageType, record, start, total);
                        this.ProcessServerHello(record, length);
                        break;

                    case 11:
                        this.AddHandshakeMessage(messageType, record, start, total);
                        this.ProcessCertificate(record, length);
                        break;

                    case 12:
                        this.AddHandshakeMessage(messageType, record, start, total);
                        this.ProcessServerKeyExchange(record, length);
                        break;

                    case 13:
                        this.AddHandshakeMessage(messageType, record, start, total);
                        this.ProcessCertificateRequest(record, length);
                        break;

                    case 14:
                        this.AddHandshakeMessage(messageType, record, start, total);
                        this.ProcessServerHelloDone(length);
                        break;

                    case 15:
                        this.ProcessCertificateVerify(record, length);
                        this.AddHandshakeMessage(messageType, record, start, total);
                        break;

                    case 0x10:
                        this.AddHandshakeMessage(messageType, record, start, total);
                        this.ProcessClientKeyExchange(record, length);
                        // The server derives the keys right after ClientKeyExchange so that the
                        // client's ChangeCipherSpec that follows can switch the read state.
                        this.DeriveKeys(this.pendingContext);
                        break;

                    case 20:
                    {
                        this.ProcessFinished(record, length);
                        this.AddHandshakeMessage(messageType, record, start, total);
                        // The side that sends its Finished second answers here: the server in a
                        // full handshake, the client in a resumed one, whose ServerHello was
                        // followed at once by the server's ChangeCipherSpec and Finished.
                        bool sendFinished = (this.isClient && this.resumed) || (!this.isClient && !this.resumed);
                        if (sendFinished)
                        {
                            this.SendChangeCipherSpec();
                            this.SendFinished(this.pendingContext);
                        }
                        this.CompleteHandshake();
                        break;
                    }
                    default:
                        this.Log("Unexpected Handshake message: " + messageType);
                        break;
                }
                remaining -= total;
            }
        }

        /// <summary>
        /// Starts a new handshake only when the current one has completed (state 10); a
        /// HelloRequest that arrives in any other state is only logged.
        /// </summary>
        private void ProcessHelloRequest(Packet record, int length)
        {
            this.Log("HelloRequest message received; server wants to renegotiate connection");
            if (this.state == 10)
            {
                this.SendClientHello();
            }
        }

        /// <summary>
        /// Accepted while waiting for the first hello (state 2) or to renegotiate after completion
        /// (state 10). The version the client offers is kept in aar for the RSA pre-master-secret
        /// check, and the negotiated one in aaq; the next 32 bytes are the client random.
        /// </summary>
        private void ProcessClientHello(Packet record, int length)
        {
            this.Log("ClientHello message received");
            if ((this.state != 10) && (this.state != 2))
            {
                this.UnexpectedMessage("ClientHello");
            }
            this.pendingContext = this.CreateContext();
            short version = record.f();
            this.pendingContext.aar = version;
            version = this.NegotiateVersion(version);
            this.pendingContext.aaq = version;
            this.pendingContext.aau = record.e(0x20);
            byte[] sessionId = record.e((int) record.b());
            // On a cache hit the offered session id is kept and the handshake is resumed from the
            // cached master secret; on a miss a new 32-byte random id is used.
            SessionEntry cached = this.FindSession(sessionId);
            if (cached == null)
            {
                sessionId = this.CreateRandom();
            }
            // The cipher suite list is a byte length followed by two bytes for each suite, so 8
            // bytes give 4 suites.
            int suiteCount = record.f() / 2;
            int[] suites = new int[suiteCount];
            for (int i = 0; i < suiteCount; i++)
            {
                suites[i] = record.f();
            }
            CipherSuite suite = CipherSuite.a(suites, this.certificate, this.cipherSuites, this.authenticateClients);
            if (suite == null)
            {
                this.SendAlert(2, 40);
                throw new LibraryException(0x116, "Could not agree on a cipher suite");
            }
            this.Log("Choosing Cipher Suite " + suite);
            byte[] compressionMethods = record.e((int) record.b());
            // Only the null compression method (0) is accepted; when the client does not offer it,
            // compression stays -1 and the handshake ends with a fatal handshake_failure alert
            // (40).
            int compression = -1;
            for (int j = 0; j < compressionMethods.Length; j++)
            {
                if (compressionMethods[j] == 0)
                {
                    compression = compressionMethods[j];
                    break;
                }
            }
            if (compression != 0)
            {
                this.SendAlert(2, 40);
                throw new LibraryException(0x116, "Could not agree on a compression method");
            }
            // Both the read and the write state get the chosen suite and compression; any
            // extensions after the compression list are not read.
            this.pendingContext.aas = sessionId;
            this.pendingContext.n.a(suite.q());
            this.pendingContext.n.a(compression);
            this.pendingContext.o.a(suite.q());
            this.pendingContext.o.a(compression);
            this.SendServerReply(cached);
        }

        /// <summary>
        /// Handles a ClientHello in SSL 2.0 format from a client offering version 0x300 or higher.
        /// Its cipher specs are three bytes each, so a 30-byte list gives 10 suites. Resumption is
        /// never tried: the session id sent is read and replaced by a fresh random one, and
        /// SendServerReply gets null.
        /// </summary>
        private void ProcessSsl2ClientHello(Packet record)
        {
            this.Log("ClientHello (SSL2) message received");
            short version = record.f();
            if (version < 0x300)
            {
                throw new LibraryException(0x116, "SSL2 not supported");
            }
            this.pendingContext = this.CreateContext();
            this.pendingContext.aar = version;
            version = this.NegotiateVersion(version);
            this.pendingContext.aaq = version;
            int suiteCount = record.f() / 3;
            int sessionIdLength = record.f();
            int challengeLength = record.f();
            int[] suites = new int[suiteCount];
            for (int i = 0; i < suiteCount; i++)
            {
                suites[i] = record.d();
            }
            CipherSuite suite = CipherSuite.a(suites, this.certificate, this.cipherSuites, this.authenticateClients);
            if (suite == null)
            {
                this.SendAlert(2, 40);
                throw new LibraryException(0x116, "Could not agree on a cipher suite");
            }
            this.Log("Choosing Cipher Suite " + suite);
            byte[] sessionId = record.e(sessionIdLength);
            sessionId = this.CreateRandom();
            byte[] challenge = record.e(challengeLength);
            // The challenge becomes the 32-byte client random. Fewer than 16 bytes are rejected,
            // 17 to 31 bytes are right-aligned behind zero bytes (a 20-byte challenge is copied to
            // offset 12), more than 32 keep the last 32, and exactly 16 or 32 bytes are kept as
            // they are.
            if (challengeLength < 0x10)
            {
                throw new LibraryException(0x116, "SSL2 ClientHello challenge too short");
            }
            if ((challengeLength > 0x10) && (challengeLength < 0x20))
            {
                byte[] padded = new byte[0x20];
                Array.Copy(challenge, 0, padded, padded.Length - challengeLength, challengeLength);
                challenge = padded;
            }
            else if (challengeLength > 0x20)
            {
                byte[] truncated = new byte[0x20];
                Array.Copy(challenge, challenge.Length - truncated.Length, truncated, 0, truncated.Length);
                challenge = truncated;
            }
            this.pendingContext.aas = sessionId;
            this.pendingContext.aau = challenge;
            this.pendingContext.n.a(suite.q());
            this.pendingContext.o.a(suite.q());
            this.pendingContext.n.a(0);
            this.pendingContext.o.a(0);
            this.SendServerReply(null);
        }

        /// <summary>
        /// Sends ServerHello and enters state 8. For a cached session the master secret comes from
        /// the cache, keys are derived, and ChangeCipherSpec and Finished follow at once. Otherwise
        /// the rest of the flight is buffered into one write.
        /// </summary>
        private void SendServerReply(SessionEntry cached)
        {
            this.SendServerHello(this.pendingContext);
            this.state = 8;
            if (this.currentContext == null)
            {
                this.currentContext = this.CreateContext();
            }
            if (cached != null)
            {
                this.pendingContext.aat = cached.d();
                this.resumed = true;
                this.DeriveKeys(this.pendingContext);
                this.SendChangeCipherSpec();
                this.SendFinished(this.pendingContext);
            }
            else
            {
                this.BeginBuffering();
                try
                {
                    // When suite k() is true, no Certificate and no CertificateRequest are sent;
                    // the same flag skips the signature on the Diffie-Hellman ServerKeyExchange.
                    if ((this.certificate != null) && !this.pendingContext.n.abf.k())
                    {
                        this.SendCertificate();
                    }
                    this.SendServerKeyExchange();
                    if (this.authenticateClients && !this.pendingContext.n.abf.k())
                    {
                        // SendCertificateRequest moves state to 3, so the next message expected
                        // from the client is its Certificate, not ClientKeyExchange.
                        this.SendCertificateRequest();
                    }
                    this.SendServerHelloDone();
                }
                finally
                {
                    // The flight is flushed in finally, so messages already built are still sent
                    // when a later step throws.
                    this.FlushBuffered();
                }
            }
        }

        /// <summary>
        /// Accepted only right after this side sent ClientHello (state 0). length is counted down
        /// over the fixed fields to find out whether extensions follow: a 70-byte body uses 2 + 32
        /// + (1 + 32) + 3 = 70 bytes, leaving 0 and no extensions; any extensions present are
        /// skipped.
        /// </summary>
        private void ProcessServerHello(Packet record, int length)
        {
            this.Log("ServerHello message received");
            if (this.state != 0)
            {
                this.UnexpectedMessage("ServerHello");
            }
            short version = record.f();
            length -= 2;
            this.pendingContext.aav = record.e(0x20);
            length -= 0x20;
            byte[] sessionId = record.e((int) record.b());
            length -= sessionId.Length + 1;
            int suite = record.f();
            byte compression = record.b();
            length -= 3;
            this.pendingContext.aaq = version;
            this.pendingContext.aas = sessionId;
            // The suite is set on both the read and the write state by its numeric id, the form in
            // which ServerHello carries it.
            this.pendingContext.n.b(suite);
            this.pendingContext.n.a((int) compression);
            this.pendingContext.o.b(suite);
            this.pendingContext.o.a((int) compression);
            if (length > 0)
            {
                int extensionsLength = record.f();
                if (extensionsLength > 0)
                {
                    record.e(extensionsLength);
                }
            }
            this.Log("Selected " + this.pendingContext.n.abf + " cipher suite");
            // State 1 waits for the rest of the server's flight (Certificate, ServerKeyExchange,
            // CertificateRequest, ServerHelloDone).
            this.state = 1;
            this.resumed = false;
            if (this.session != null)
            {
                // When the stored session matches the returned session id, the handshake is
                // resumed: the master secret CreateContext copied from the session is used to
                // derive keys, state 8 waits for the server's ChangeCipherSpec and Finished, and
                // currentContext is prepared so that ChangeCipherSpec can be processed.
                if (this.session.b(sessionId))
                {
                    this.state = 8;
                    this.DeriveKeys(this.pendingContext);
                    if (this.currentContext == null)
                    {
                        this.currentContext = this.pendingContext;
                    }
                    else
                    {
                        this.currentContext.a(this.pendingContext);
                    }
                    this.resumed = true;
                }
            }
        }

        /// <summary>
        /// A client accepts this in state 1, a server only in state 3, after it sent a
        /// CertificateRequest. Every entry has a three-byte length; an entry of length zero adds
        /// only those 3 bytes to read. Only the certificate pendingContext.c() returns is checked,
        /// and on success a server moves to state 4.
        /// </summary>
        private void ProcessCertificate(Packet record, int length)
        {
            this.Log("Certificate message received");
            if (!((this.isClient && (this.state == 1)) || (!this.isClient && (this.state == 3))))
            {
                this.UnexpectedMessage("Certificate");
            }
            int total = record.d();
            int read = 0;
            while (read < total)
            {
                int certLength = record.d();
                read += 3;
                if (certLength > 0)
                {
                    byte[] encoded = record.e(certLength);
                    ibp41km cert = new ibp41km(encoded);
                    read += certLength;
                    this.pendingContext.aaw.Add(cert);
                }
            }
            // A server that requires client certificates throws when the list is empty; a server
            // that does not require them still goes on to check the value pendingContext.c()
            // returns.
            if ((this.pendingContext.aaw.c() == 0) && !this.isClient && this.authenticateClients)
            {
                throw new LibraryException(0x114, "Client did not send any certificates and SSLAuthenticateClients is true");
            }
            this.VerifyCertificate(this.pendingContext.c());
            if (!this.isClient)
            {
                this.state = 4;
            }
        }

        /// <summary>
        /// Accepted only in state 4, after the client Certificate and ClientKeyExchange, so the
        /// master secret that the SSL 3.0 hash needs already exists. The hash covers the transcript
        /// without this message, which is added after the check; success moves to state 8.
        /// </summary>
        private void ProcessCertificateVerify(Packet record, int length)
        {
            this.Log("CertificateVerify message received");
            if (this.state != 4)
            {
                this.UnexpectedMessage("CertificateVerify");
            }
            byte[] signature = record.e((int) record.f());
            byte[] messages = this.GetHandshakeMessages();
            byte[] hash = null;
            if (this.pendingContext.e())
            {
                hash = this.ComputeSsl3Hash(null, this.pendingContext.aat, messages);
            }
            else
            {
                hash = CryptoHelper.b("MD5SHA1", ibp41d4.r).ComputeHash(messages);
            }
            if (this.pendingContext.b(hash, signature) == false)
            {
                this.Log("Could not validate client certificate verify message");
                throw new LibraryException(0x114, "Could not verify certificate verify signature");
            }
            this.state = 8;
        }

        /// <summary>
        /// Key exchange kinds 1 and 2 carry RSA parameters; every other kind is read as
        /// Diffie-Hellman parameters.
        /// </summary>
        private void ProcessServerKeyExchange(Packet record, int length)
        {
            this.Log("ServerKeyExchange message received");
            if (this.state != 1)
            {
                this.UnexpectedMessage("ServerKeyExchange");
            }
            switch (this.pendingContext.n.abf.f())
            {
                case 1:
                case 2:
                    this.ReadRsaParameters(record, length);
                    return;
            }
            this.ReadDiffieHellmanParameters(record, length);
        }

        /// <summary>
        /// Accepted only in state 1. The list of names is walked using the two-byte length of each
        /// entry: a total of 80 with entries of 30 and 46 bytes gives 80 - 32 - 48 = 0. Setting aap
        /// makes ProcessServerHelloDone send Certificate and CertificateVerify.
        /// </summary>
        private void ProcessCertificateRequest(Packet record, int length)
        {
            this.Log("CertificateRequest message received");
            if (this.state != 1)
            {
                this.UnexpectedMessage("CertificateRequest");
            }
            int typeCount = record.b();
            int[] types = new int[typeCount];
            for (int i = 0; i < typeCount; i++)
            {
                types[i] = record.b();
            }
            int remaining = record.f();
            ibp41d authorities = new ibp41d();
            while (remaining > 0)
            {
                int count = record.f();
                if (count > 0)
                {
                    authorities.Add(record.e(count));
                }
                remaining -= count + 2;
            }
            this.pendingContext.aap = true;
        }

        /// <summary>
        /// Reads three length-prefixed values; the read positions before and after them mark the
        /// exact bytes the server signed, which are checked unless the suite's k() is true.
        /// </summary>
        private void ReadDiffieHellmanParameters(Packet record, int length)
        {
            DiffieHellman keys = DiffieHellman.b();
            int start = record.e();
            keys.a(record.e((int) record.f()));
            keys.b(record.e((int) record.f()));
            keys.c(record.e((int) record.f()));
            int end = record.e();
            int count = end - start;
            byte[] parameters = record.b(start, count);
            if (!this.pendingContext.n.abf.k())
            {
                this.VerifyKeyExchangeSignature(parameters, record);
            }
            this.pendingContext.m = keys;
        }

        /// <summary>
        /// Reads the modulus and exponent and always checks the signature over their exact bytes
        /// before keeping them in pendingContext.
        /// </summary>
        private void ReadRsaParameters(Packet record, int length)
        {
            RSAParameters parameters = new RSAParameters();
            int start = record.e();
            parameters.Modulus = record.e((int) record.f());
            parameters.Exponent = record.e((int) record.f());
            int end = record.e();
            int count = end - start;
            byte[] signed = record.b(start, count);
            this.VerifyKeyExchangeSignature(signed, record);
            this.pendingContext.a(parameters);
        }

        /// <summary>
        /// Builds the whole client flight into one write. Certificate (when requested),
        /// ClientKeyExchange, which also derives the keys, and CertificateVerify, which hashes the
        /// transcript including ClientKeyExchange, come before ChangeCipherSpec, which switches the
        /// write state, so that Finished is sent encrypted. State 8 then waits for the server's
        /// ChangeCipherSpec and Finished.
        /// </summary>
        private void ProcessServerHelloDone(int length)
        {
            this.Log("ServerHelloDone message received");
            this.state = 8;
            this.BeginBuffering();
            try
            {
                if (this.pendingContext.aap)
                {
                    this.SendCertificate();
                }
                this.SendClientKeyExchange();
                if (this.pendingContext.aap)
                {
                    this.SendCertificateVerify();
                }
                this.SendChangeCipherSpec();
                this.SendFinished(this.pendingContext);
            }
            finally
            {
                this.FlushBuffered();
            }
        }

        /// <summary>
        /// Accepted only in state 8. The expected value uses the peer's label (a(false)) and the
        /// transcript without this message; as many bytes are compared as expected holds, and a
        /// mismatch sends a fatal handshake_failure alert (40).
        /// </summary>
        private void ProcessFinished(Packet record, int length)
        {
            if (this.state != 8)
            {
                this.UnexpectedMessage("Finished");
            }
            byte[] received = record.e(length);
            string label = this.currentContext.a(false);
            byte[] expected = this.ComputeFinished(this.currentContext, label);
            for (int i = 0; i < expected.Length; i++)
            {
                if (expected[i] != received[i])
                {
                    this.SendAlert(2, 40);
                    throw new LibraryException(0x11e, "Could not verify the Finished message received");
                }
            }
            this.Log("Finished message received and verified successfully");
        }

        /// <summary>
        /// Accepted in state 8 when the client sent no certificate, or in state 4 after it did.
        /// </summary>
        private void ProcessClientKeyExchange(Packet record, int length)
        {
            if ((this.state != 8) && (this.state != 4))
            {
                this.UnexpectedMessage("ClientKeyExchange");
            }
            switch (this.pendingContext.n.abf.f())
            {
                case 1:
                case 2:
                    this.ReadRsaPreMasterSecret(record, length);
                    return;
            }
            this.ReadDiffieHellmanPublicKey(record, length);
        }

        /// <summary>
        /// On the path where pendingContext.f() is true, the encrypted secret has a two-byte length
        /// in front of it; otherwise the whole body is the encrypted secret.
        /// </summary>
        private void ReadRsaPreMasterSecret(Packet record, int length)
        {
            this.Log("ClientKeyExchange message with rsa encrypted pre-master-secret received");
            int count = length;
            if (this.pendingContext.f())
            {
                count = record.f();
            }
            byte[] encrypted = record.e(count);
            byte[] preMasterSecret = this.pendingContext.b(encrypted);
            byte major = (byte) (this.pendingContext.aar >> 8);
            byte minor = (byte) (this.pendingContext.aar & 0xff);
            // The first two bytes must equal the version the client offered (aar), not the
            // negotiated one. On mismatch a random 48-byte secret takes its place and the
            // handshake goes on, so the failure only shows up later as a Finished mismatch.
            if ((preMasterSecret[0] != major) || (preMasterSecret[1] != minor))
            {
                preMasterSecret = new byte[0x30];
                this.random.GetNonZeroBytes(preMasterSecret);
                this.Log("Failed to decrypt Client RSA pre-master-secret, generating new random one");
            }
            // The pre-master secret is zeroed in place as soon as the master secret has been
            // derived.
            this.GenerateMasterSecret(preMasterSecret);
            this.Clear(preMasterSecret);
        }

        /// <summary>
        /// An empty public value means the client's key is in its certificate, which is refused;
        /// the error text differs depending on whether pendingContext.c() returned a certificate.
        /// </summary>
        private void ReadDiffieHellmanPublicKey(Packet record, int length)
        {
            this.Log("ClientKeyExchange with client's diffie-hellman public key received");
            byte[] publicKey = record.e((int) record.f());
            if (publicKey.Length != 0)
            {
                this.pendingContext.m.c(publicKey);
            }
            else
            {
                if (this.pendingContext.c() == null)
                {
                    throw new LibraryException(0x114, "Client has no certificate and didn't provide DH keys");
                }
                throw new LibraryException(0x116, "Certificates with Fixed Diffie-Hellman keys not supported at this time");
            }
            byte[] sharedSecret = this.pendingContext.m.c();
            // The shared secret passes through HandshakeParameters.a before becoming the
            // pre-master secret, and the raw value is zeroed afterwards.
            this.GenerateMasterSecret(HandshakeParameters.a(sharedSecret));
            this.Clear(sharedSecret);
        }

        private void CompleteHandshake()
        {
            string text = "Negotiated SSL parameters:";
            // Strength is h() times 8, so a 16-byte key is logged as 128.
            text = (text + " Protocol: " + (this.currentContext.e() ? "SSL3" : "TLS1")) + " Cipher: " + this.currentContext.n.abf.r() + " Cipher strength: " + (this.currentContext.n.abf.h() * 8);
            CipherSuite suite = this.currentContext.n.abf;
            text = (text + " Hash: " + suite.e()) + " Hash Strength: " + TextUtil.b((long) suite.m(), 4) + " Key exchange: " + suite.p();
            text = text + " Key exchange strength: " + this.currentContext.b();
            this.Log(text);
            // The transcript is emptied and state 10 is set before the success notification, so aa
            // already reports false when listeners run.
            this.handshakeMessages = new Packet();
            this.state = 10;
            this.NotifyHandshakeEnd(null);
        }

        /// <summary>
        /// Always sends a fatal unexpected_message alert (10) and throws, so the code after the
        /// call in each handler only runs for valid states.
        /// </summary>
        private void UnexpectedMessage(string messageName)
        {
            this.SendAlert(2, 10);
            this.Log("Unexpected " + messageName + " message received from peer. Aborting.");
            throw new LibraryException(0x114, messageName);
        }

        /// <summary>
        /// Starts a handshake: state 0, an empty transcript and a new pendingContext whose client
        /// random and, when a matching session exists, session id come from CreateContext. A
        /// present session id offers resumption; otherwise a zero length is written.
        /// </summary>
        private void SendClientHello()
        {
            this.state = 0;
            this.handshakeMessages = new Packet();
            this.pendingContext = this.CreateContext();
            Packet message = this.CreateHandshake(1);
            this.pendingContext.aar = this.GetClientVersion();
            message.a(this.pendingContext.aar);
            message.a(this.pendingContext.aau);
            if (this.pendingContext.aas != null)
            {
                message.j(this.pendingContext.aas.Length);
                message.a(this.pendingContext.aas);
            }
            else
            {
                message.j(0);
            }
            int[] suites = CipherSuite.b(this.cipherSuites);
            // The suite list length is two bytes per suite, so 5 suites give 10.
            message.f(suites.Length * 2);
            for (int i = 0; i < suites.Length; i++)
            {
                message.f(suites[i]);
            }
            // One compression method is offered, the null method 0.
            message.j(1);
            message.j(0);
            // The extensions block is written only when it holds something, that is when a usable
            // server name is set.
            Packet extensions = this.CreateExtensions();
            if (extensions.j() > 0)
            {
                message.f(extensions.j());
                message.a(extensions.k());
            }
            this.SendHandshake(message);
            this.Log("ClientHello message sent");
        }

        /// <summary>
        /// Builds a server_name extension (type 0) for a host name that is not an IP literal. For
        /// an 11-byte name the fields are extension length 11 + 1 + 2 + 2 = 16, list length 11 + 1
        /// + 2 = 14, name type 0 and name length 11, followed by the name.
        /// </summary>
        private Packet CreateExtensions()
        {
            Packet extensions = new Packet();
            if (a(this.serverName))
            {
                byte[] name = TextUtil.d(this.serverName);
                extensions.f(0);
                extensions.f((name.Length + 1) + 2 + 2);
                extensions.f((name.Length + 1) + 2);
                extensions.j(0);
                extensions.f(name.Length);
                extensions.a(name);
            }
            return extensions;
        }

        /// <summary>
        /// Sends version, server random, session id, suite id and compression, with no extensions.
        /// </summary>
        private void SendServerHello(HandshakeParameters context)
        {
            Packet message = this.CreateHandshake(2);
            message.a(context.aaq);
            message.a(context.aav);
            message.j(context.aas.Length);
            message.a(context.aas);
            message.f(context.n.abf.b());
            message.j(context.n.d());
            this.SendHandshake(message);
            this.Log("ServerHello message sent");
        }

        private void SendServerHelloDone()
        {
            Packet message = this.CreateHandshake(14);
            this.SendHandshake(message);
            this.Log("ServerHelloDone message sent");
        }

        /// <summary>
        /// Sends two certificate types, 1 and 2, followed by the names of trusted root
        /// certificates. The two-byte total in front of the names is written as zero and patched
        /// once all names are in: names of 50 and 70 bytes give (50 + 2) + (70 + 2) = 124. Setting
        /// state 3 lets the client Certificate be accepted next.
        /// </summary>
        private void SendCertificateRequest()
        {
            Packet message = this.CreateHandshake(13);
            message.j(2);
            message.j(1);
            message.j(2);
            CertificateChainVerifier verifier = new CertificateChainVerifier();
            ibp41d names = verifier.GetRootNames();
            int lengthPosition = message.e();
            message.f(0);
            int total = 0;
            for (int i = 0; i < names.c(); i++)
            {
                byte[] name = (byte[]) names.d(i);
                message.f(name.Length);
                message.a(name);
                total += name.Length + 2;
            }
            message.a(lengthPosition, (long) total);
            this.SendHandshake(message);
            this.state = 3;
            this.Log("CertificateRequest message sent");
        }

        /// <summary>
        /// The one-byte body 1 is sent under the old write state, since the switch happens only
        /// after this record. The client keeps the new session together with the server name, while
        /// the server stores it in the cache.
        /// </summary>
        private void SendChangeCipherSpec()
        {
            Packet body = new Packet();
            body.j(1);
            this.SendRecord(20, this.pendingContext.aaq, body);
            if (this.isClient)
            {
                this.session = this.pendingContext.i();
                this.session.b(this.serverName);
            }
            else
            {
                this.StoreSession(this.pendingContext.i());
            }
            // The server always adopts the pending context. The client adopts it only when it has
            // none yet; in a renegotiation or after a resumed ServerHello only the write state is
            // moved over.
            if ((!this.isClient || (this.currentContext == null)))
            {
                this.currentContext = this.pendingContext;
            }
            this.currentContext.o = this.pendingContext.o;
            this.currentContext.o.c();
            this.Log("ChangeCipherSpec message sent. Switching write context");
        }

        /// <summary>
        /// Uses this side's label (a(true)) over the transcript so far; SendHandshake then adds
        /// this message, so the peer's Finished, checked afterwards, covers it.
        /// </summary>
        private void SendFinished(HandshakeParameters context)
        {
            string label = context.a(true);
            Packet message = this.CreateHandshake(20);
            message.a(this.ComputeFinished(context, label));
            this.SendHandshake(message);
            this.Log("Finished message sent");
        }

        /// <summary>
        /// The body is a level byte and a description byte; the version comes from pendingContext
        /// when one exists, and the alert is encrypted whenever records are already protected.
        /// </summary>
        private void SendAlert(int level, int description)
        {
            Packet body = new Packet();
            body.j(level);
            body.j(description);
            short version = (this.pendingContext != null) ? this.pendingContext.aaq : this.currentContext.aaq;
            this.SendRecord(0x15, version, body);
        }

        private byte[] GetHandshakeMessages()
        {
            return this.handshakeMessages.k();
        }

        /// <summary>
        /// With no local certificate an empty list is sent, which is how a client answers a
        /// CertificateRequest it cannot meet. If the chain cannot be built, the error is reported
        /// and only the certificate itself is sent.
        /// </summary>
        private void SendCertificate()
        {
            Packet message = this.CreateHandshake(11);
            if (this.certificate == null)
            {
                message.b(0);
            }
            else
            {
                Packet chainData = new Packet();
                ibp41km[] chain = null;
                try
                {
                    chain = this.certificate.v();
                }
                catch (LibraryException)
                {
                    this.ReportError(0x117, "Could not get certificate chain for our certificate");
                    chain = new ibp41km[] { this.certificate };
                }
                for (int i = 0; i < chain.Length; i++)
                {
                    // The last element of a chain is left out unless it is the only one: a chain
                    // of three sends elements 0 and 1, a chain of one sends element 0.
                    if ((i != (chain.Length - 1)) || (i <= 0))
                    {
                        byte[] encoded = chain[i].z();
                        if ((encoded != null) && (encoded.Length > 0))
                        {
                            chainData.b(encoded.Length);
                            chainData.a(encoded);
                        }
                    }
                }
                message.b(chainData.j());
                message.a(chainData.a(), 0, chainData.j());
            }
            this.SendHandshake(message);
            this.Log("Certificate sent to peer");
        }

        /// <summary>
        /// Key exchange kind 2 sends ephemeral RSA keys only when pendingContext.j() is true; kinds
        /// 5 to 10 send Diffie-Hellman parameters, and any other kind sends no ServerKeyExchange at
        /// all.
        /// </summary>
        private void SendServerKeyExchange()
        {
            switch (this.pendingContext.n.abf.f())
            {
                case 2:
                    if (!this.pendingContext.j())
                    {
                        break;
                    }
                    this.SendRsaServerKeyExchange();
                    break;

                case 5:
                case 6:
                case 7:
                case 8:
                case 9:
                case 10:
                    this.SendDiffieHellmanServerKeyExchange();
                    return;
            }
        }

        /// <summary>
        /// Creates an RSA key pair kept in pendingContext, where it is used to decrypt the client's
        /// pre-master secret, and sends its length-prefixed modulus and exponent signed with the
        /// certificate key over both randoms and the parameters.
        /// </summary>
        private void SendRsaServerKeyExchange()
        {
            RSAParameters parameters = HandshakeParameters.a();
            byte[] modulus = HandshakeParameters.a(parameters.Modulus);
            byte[] exponent = HandshakeParameters.a(parameters.Exponent);
            this.pendingContext.a(parameters);
            Packet keyData = new Packet(modulus.Length + exponent.Length + 4);
            keyData.f(modulus.Length);
            keyData.a(modulus);
            keyData.f(exponent.Length);
            keyData.a(exponent);
            byte[] data = keyData.k();
            Packet message = this.CreateHandshake(12);
            message.a(data);
            byte[] signature = this.SignKeyExchange(data);
            message.f(signature.Length);
            message.a(signature);
            this.SendHandshake(message);
            this.Log("ServerKeyExchange message with ephemeral RSA keys sent");
        }

        /// <summary>
        /// The group comes from the suite; the buffer size is the three values plus 6 bytes for
        /// their two-byte lengths. The key pair stays in pendingContext.m for
        /// ReadDiffieHellmanPublicKey to finish the agreement.
        /// </summary>
        private void SendDiffieHellmanServerKeyExchange()
        {
            DiffieHellman keys = DiffieHellman.a();
            keys.a(this.pendingContext.n.abf.i());
            byte[] prime = HandshakeParameters.a(keys.g());
            byte[] generator = keys.d();
            byte[] publicKey = HandshakeParameters.a(keys.c3());
            Packet keyData = new Packet((prime.Length + generator.Length) + publicKey.Length + 6);
            keyData.f(prime.Length);
            keyData.a(prime);
            keyData.f(generator.Length);
            keyData.a(generator);
            keyData.f(publicKey.Length);
            keyData.a(publicKey);
            byte[] data = keyData.k();
            Packet message = this.CreateHandshake(12);
            message.a(data);
            if (!this.pendingContext.n.abf.k())
            {
                byte[] signature = this.SignKeyExchange(data);
                message.f(signature.Length);
                message.a(signature);
            }
            this.pendingContext.m = keys;
            this.SendHandshake(message);
            this.Log("ServerKeyExchange message with Diffie-Hellman keys sent");
        }

        /// <summary>
        /// The key exchange kind is read from the write state, which was given the same suite as
        /// the read state. Keys are derived only after either branch has produced the master
        /// secret.
        /// </summary>
        private void SendClientKeyExchange()
        {
            switch (this.pendingContext.o.abf.f())
            {
                case 1:
                case 2:
                    this.SendRsaClientKeyExchange();
                    break;

                default:
                    this.SendDiffieHellmanClientKeyExchange();
                    break;
            }
            this.DeriveKeys(this.pendingContext);
        }

        /// <summary>
        /// Forty-eight non-zero random bytes whose first two are replaced by the version the client
        /// offered, matching the check in ReadRsaPreMasterSecret. The master secret is derived
        /// before the secret is encrypted, and the plaintext is zeroed at the end.
        /// </summary>
        private void SendRsaClientKeyExchange()
        {
            byte[] preMasterSecret = new byte[0x30];
            this.random.GetNonZeroBytes(preMasterSecret);
            preMasterSecret[0] = (byte) (this.pendingContext.aar >> 8);
            preMasterSecret[1] = (byte) (this.pendingContext.aar & 0xff);
            this.GenerateMasterSecret(preMasterSecret);
            Packet message = this.CreateHandshake(0x10);
            this.pendingContext.a(preMasterSecret, message);
            this.SendHandshake(message);
            this.Log("ClientKeyExchange message with encrypted pre-master-secret sent");
            this.Clear(preMasterSecret);
        }

        private void SendDiffieHellmanClientKeyExchange()
        {
            this.pendingContext.m.e();
            byte[] publicKey = this.pendingContext.m.c3();
            Packet message = this.CreateHandshake(0x10);
            // An odd-length public value is sent without its first byte: 129 bytes become 128
            // starting at index 1.
            if ((publicKey.Length & 1) != 0)
            {
                message.f(publicKey.Length - 1);
                message.a(publicKey, 1, publicKey.Length - 1);
            }
            else
            {
                message.f(publicKey.Length);
                message.a(publicKey);
            }
            this.SendHandshake(message);
            this.Log("ClientKeyExchange message with Diffie-Hellman public key sent");
            byte[] sharedSecret = this.pendingContext.m.c();
            this.GenerateMasterSecret(HandshakeParameters.a(sharedSecret));
            this.Clear(sharedSecret);
        }

        /// <summary>
        /// Sent only when a local certificate exists. The signed hash covers the transcript up to
        /// ClientKeyExchange, because this message is added only when SendHandshake runs.
        /// </summary>
        private void SendCertificateVerify()
        {
            if (this.certificate != null)
            {
                Packet message = this.CreateHandshake(15);
                byte[] messages = this.GetHandshakeMessages();
                byte[] hash = null;
                if (this.pendingContext.e())
                {
                    hash = this.ComputeSsl3Hash(null, this.pendingContext.aat, messages);
                }
                else
                {
                    hash = CryptoHelper.b("MD5SHA1", ibp41d4.r).ComputeHash(messages);
                }
                byte[] signature = this.pendingContext.c(hash);
                message.f(signature.Length);
                message.a(signature);
                this.SendHandshake(message);
            }
        }

        /// <summary>
        /// SSL 3.0 uses the nested MD5/SHA-1 construction with the label; the 0x303 flag checked by
        /// h() throws; otherwise the PRF expands the master secret, label and MD5SHA1 hash of the
        /// transcript into 12 bytes.
        /// </summary>
        private byte[] ComputeFinished(HandshakeParameters context, string label)
        {
            byte[] masterSecret = context.aat;
            byte[] messages = this.GetHandshakeMessages();
            if (context.e())
            {
                return this.ComputeSsl3Hash(label, masterSecret, messages);
            }
            if (context.h())
            {
                throw new LibraryException(0x116, "TLS v1.2 not supported yet");
            }
            byte[] hash = CryptoHelper.b("MD5SHA1", ibp41d4.r).ComputeHash(messages);
            return this.currentContext.a(masterSecret, label, hash, 12);
        }

        /// <summary>
        /// For MD5 and for SHA-1 in turn: inner = hash(messages, label, master secret, pad 1),
        /// outer = hash(master secret, pad 2, inner); the two outer hashes (16 + 20 = 36 bytes) are
        /// joined. CertificateVerify passes a null label, so no label bytes are hashed.
        /// </summary>
        private byte[] ComputeSsl3Hash(string label, byte[] masterSecret, byte[] messages)
        {
            HashAlgorithm md5 = HashAlgorithm.Create("MD5");
            HashAlgorithm sha1 = HashAlgorithm.Create("SHA1");
            Packet data = new Packet();
            data.a(messages);
            if (label != null)
            {
                data.a(TextUtil.e(label));
            }
            data.a(masterSecret);
            byte[] md5Hash = this.Hash(md5, masterSecret, CipherSuite.aag, this.Hash(md5, data.k(), CipherSuite.aae));
            byte[] sha1Hash = this.Hash(sha1, masterSecret, CipherSuite.aah, this.Hash(sha1, data.k(), CipherSuite.aaf));
            return TlsUtil.a(md5Hash, sha1Hash);
        }

        private void GenerateMasterSecret(byte[] preMasterSecret)
        {
            a("pre-master-secret", preMasterSecret);
            // pendingContext.f() selects the TLS or SSL 3.0 derivation; both ask for 48 (0x30)
            // bytes.
            this.pendingContext.aat = this.pendingContext.f() ? this.GenerateTlsMasterSecret(preMasterSecret) : this.GenerateSsl3MasterSecret(preMasterSecret);
            a("master-secret", this.pendingContext.aat);
            this.Log("Master Secret Key generated");
        }

        private byte[] GenerateTlsMasterSecret(byte[] preMasterSecret)
        {
            string label = TlsUtil.aan;
            byte[] clientRandom = this.pendingContext.aau;
            a("client-random", clientRandom);
            byte[] serverRandom = this.pendingContext.aav;
            a("server-random", serverRandom);
            // The master-secret seed is client random followed by server random, the reverse of
            // the key-expansion seed in DeriveKeys.
            byte[] seed = TlsUtil.a(clientRandom, serverRandom);
            return this.pendingContext.a(preMasterSecret, label, seed, 0x30);
        }

        private byte[] GenerateSsl3MasterSecret(byte[] preMasterSecret)
        {
            byte[] clientRandom = this.pendingContext.aau;
            a("client-random", clientRandom);
            byte[] serverRandom = this.pendingContext.aav;
            a("server-random", serverRandom);
            byte[] seed = TlsUtil.a(clientRandom, serverRandom);
            // The same derivation call with an empty label, the form DeriveKeys also uses for SSL
            // 3.0.
            return this.pendingContext.a(preMasterSecret, "", seed, 0x30);
        }

        private byte[] Hash(HashAlgorithm algorithm, byte[] first, byte[] second)
        {
            // Initialize resets the algorithm, so the same MD5 and SHA-1 objects can be reused for
            // the inner and outer hashes in ComputeSsl3Hash.
            algorithm.Initialize();
            algorithm.TransformBlock(first, 0, first.Length, first, 0);
            algorithm.TransformFinalBlock(second, 0, second.Length);
            return CryptoHelper.a(algorithm);
        }

        private byte[] Hash(HashAlgorithm algorithm, byte[] first, byte[] second, byte[] third)
        {
            algorithm.Initialize();
            algorithm.TransformBlock(first, 0, first.Length, first, 0);
            algorithm.TransformBlock(second, 0, second.Length, second, 0);
            algorithm.TransformFinalBlock(third, 0, third.Length);
            return CryptoHelper.a(algorithm);
        }

        /// <summary>
        /// A new context defaults to version 0x301 and carries the local certificate. During a
        /// renegotiation it starts from the current session id, peer certificates and master
        /// secret; a stored session that is valid and matches serverName replaces the id and master
        /// secret, which turns the ClientHello into a resumption offer.
        /// </summary>
        private HandshakeParameters CreateContext()
        {
            HandshakeParameters context = new HandshakeParameters();
            context.aao = this.isClient;
            context.aaq = 0x301;
            context.aax = this.certificate;
            if (this.currentContext != null)
            {
                context.aas = this.currentContext.aas;
                context.aaw = this.currentContext.aaw;
                context.aat = this.currentContext.aat;
            }
            if ((this.session != null) && this.session.a())
            {
                if (this.session.a(this.serverName))
                {
                    context.aas = this.session.b();
                    context.aat = this.session.d();
                }
            }
            Packet randomData = new Packet();
            // The random is the value ibp41o.a() returns divided by 1000, followed by 28 (0x1c)
            // more bytes, 32 bytes in all; a client keeps it as client random, a server as server
            // random.
            randomData.b(ibp41o.a() / 0x3e8L);
            randomData.l(0x1c);
            if (this.isClient)
            {
                context.aau = randomData.k();
            }
            else
            {
                context.aav = randomData.k();
            }
            return context;
        }

        /// <summary>
        /// Expands the master secret into a 256-byte key block with seed server random then client
        /// random and cuts it in order: client MAC key, server MAC key, client key, server key,
        /// then the IVs. With 20-byte MAC keys, 16-byte keys and 8-byte IVs this uses 20 + 20 + 16
        /// + 16 + 8 + 8 = 88 bytes.
        /// </summary>
        private void DeriveKeys(HandshakeParameters context)
        {
            byte[] masterSecret = context.aat;
            CipherSuite suite = context.n.abf;
            string label = context.e() ? "" : TlsUtil.d;
            byte[] seed = TlsUtil.a(context.aav, context.aau);
            byte[] keyBlock = context.a(masterSecret, label, seed, 0x100);
            a("Key Block", keyBlock);
            Packet keys = new Packet(keyBlock);
            byte[] clientMacKey = keys.e(suite.m());
            a("Client MAC Key", clientMacKey);
            byte[] serverMacKey = keys.e(suite.m());
            a("Server MAC Key", serverMacKey);
            byte[] clientKey = keys.e(suite.h());
            byte[] serverKey = keys.e(suite.h());
            // When suite.i() is true, each key is expanded again to g() bytes with its own label
            // and the seed client random then server random, and the IVs come from a separate
            // derivation instead of the key block.
            if (suite.i())
            {
                seed = TlsUtil.a(context.aau, context.aav);
                clientKey = context.a(clientKey, TlsUtil.e, seed, suite.g());
                serverKey = context.a(serverKey, TlsUtil.f, seed, suite.g());
                keys = new Packet(context.a(ibp41d4.b, TlsUtil.g, seed, 2 * suite.s()));
            }
            byte[] clientIv = keys.e(suite.s());
            byte[] serverIv = keys.e(suite.s());
            a("Client Encryption Key", clientKey);
            a("Server Encryption Key", serverKey);
            a("Client IV", clientIv);
            a("server IV", serverIv);
            context.d(clientMacKey, serverMacKey);
            context.a(clientKey, clientIv);
            context.c(serverKey, serverIv);
        }

        /// <summary>
        /// Validity period, chain trust and, on the client, the CN match can each set a failure
        /// status; the last failing check decides the text. Failures are logged and reported, but
        /// only ConfirmCertificate decides, so a listener can accept a failed certificate.
        /// Rejection sends a fatal alert 46 (0x2e) and throws, so a normal return is always true.
        /// </summary>
        private bool VerifyCertificate(ibp41km cert)
        {
            uint status = TlsUtil.j;
            string statusText = "OK";
            int validity = cert.aa();
            if (validity != 0)
            {
                statusText = "A required certificate is not within its validity period.";
                status = TlsUtil.k;
            }
            try
            {
                CertificateChainVerifier verifier = new CertificateChainVerifier();
                if (verifier.Verify(cert) != 0)
                {
                    status = TlsUtil.l;
                    statusText = "A certification chain processed correctly but terminated in a root certificate not trusted by the trust provider.";
                }
            }
            catch (Exception ex)
            {
                this.ReportError(280, "Error verifying certificate chain: " + ex);
                status = TlsUtil.l;
                statusText = "The certification chain could not be verified.";
            }
            if (this.isClient)
            {
                if (!HasCommonName(cert.w(), this.serverName))
                {
                    status = 0x113;
                    statusText = "Server name does not match server certificate";
                }
            }
            string side = this.isClient ? "Server" : "Client";
            if (status != TlsUtil.j)
            {
                string message = ("Error verifying " + side + " certificate: " + TextUtil.a((long) status, 4, true)) + " " + statusText;
                this.Log(message);
                this.ReportError(280, message);
            }
            byte[] encoded = cert.r();
            bool accepted = this.ConfirmCertificate(encoded, cert, status, statusText);
            if (!accepted)
            {
                this.SendAlert(2, 0x2e);
                this.Log(side + " certificate validation failed. Aborting connection...");
                throw new LibraryException(280, side + " certificate validation failed. Connection aborted.");
            }
            return accepted;
        }

        /// <summary>
        /// Splits the subject at commas outside double quotes and compares each CN value, trimmed
        /// and stripped of quotes, with the name, ignoring case. For subject O="A, B", CN=host.test
        /// and name HOST.TEST, the second part matches. Wildcards get no special treatment, and a
        /// null or empty name never matches.
        /// </summary>
        private static bool HasCommonName(string subject, string name)
        {
            if ((subject == null) || (name == null) || (name.Length == 0))
            {
                return false;
            }
            int start = 0;
            bool quoted = false;
            for (int i = 0; i <= subject.Length; i++)
            {
                if ((i < subject.Length) && (subject[i] == '"'))
                {
                    quoted = !quoted;
                }
                else if ((i == subject.Length) || ((subject[i] == ',') && !quoted))
                {
                    string rdn = subject.Substring(start, i - start).Trim();
                    if (rdn.StartsWith("CN=", StringComparison.OrdinalIgnoreCase)
                        && string.Equals(rdn.Substring(3).Trim().Trim('"'), name, StringComparison.OrdinalIgnoreCase))
                    {
                        return true;
                    }
                    start = i + 1;
                }
            }
            return false;
        }

        private void AppendMac(byte[] content, Packet output, long sequence, byte contentType)
        {
            // Outgoing records are MACed with the write state, currentContext.o.
            byte[] mac = this.ComputeMac(this.currentContext.o, content, 0, content.Length, sequence, contentType);
            output.a(mac);
        }

        /// <summary>
        /// The MAC form is chosen by currentContext.f(), the same flag that selects the TLS
        /// master-secret derivation.
        /// </summary>
        private byte[] ComputeMac(CipherState cipherState, byte[] buffer, int offset, int count, long sequence, byte contentType)
        {
            if (this.currentContext.f())
            {
                return this.ComputeTlsMac(cipherState, buffer, offset, count, sequence, contentType);
            }
            return this.ComputeSsl3Mac(cipherState, buffer, offset, count, sequence, contentType);
        }

        /// <summary>
        /// Feeds sequence number, content type, version, length and data to the suite's keyed MAC;
        /// the version comes from currentContext.
        /// </summary>
        private byte[] ComputeTlsMac(CipherState cipherState, byte[] buffer, int offset, int count, long sequence, byte contentType)
        {
            Packet data = new Packet();
            data.a(sequence);
            data.a(contentType);
            data.a(this.currentContext.aaq);
            data.f(count);
            data.a(buffer, offset, count);
            return cipherState.abf.a(data.k());
        }

        /// <summary>
        /// SSL 3.0 MAC: inner = hash(MAC secret, pad 1, sequence, type, length, data) and result =
        /// hash(MAC secret, pad 2, inner); unlike the TLS form, the version is not included.
        /// </summary>
        private byte[] ComputeSsl3Mac(CipherState cipherState, byte[] buffer, int offset, int count, long sequence, byte contentType)
        {
            Packet data = new Packet();
            CipherSuite suite = cipherState.abf;
            byte[] macSecret = suite.t();
            data.a(macSecret);
            data.a(suite.v());
            data.a(sequence);
            data.a(contentType);
            data.f(count);
            data.a(buffer, offset, count);
            string hashName = suite.e();
            byte[] inner = ComputeHash(hashName, data.k());
            byte[] outer = TlsUtil.a(macSecret, suite.d(), inner);
            return ComputeHash(hashName, outer);
        }

        private static byte[] ComputeHash(string hashName, byte[] data)
        {
            return HashAlgorithm.Create(hashName).ComputeHash(data);
        }

        /// <summary>
        /// The signed bytes are client random, server random and parameters, hashed with MD5SHA1
        /// when suite.l() is true and with SHA1 otherwise; the signature follows the parameters in
        /// the record. A failed check sends a warning-level handshake_failure alert and throws.
        /// </summary>
        private void VerifyKeyExchangeSignature(byte[] parameters, Packet record)
        {
            byte[] hash = TlsUtil.a(this.pendingContext.aau, this.pendingContext.aav, parameters);
            HashAlgorithm algorithm = null;
            if (this.pendingContext.n.abf.l())
            {
                algorithm = CryptoHelper.b("MD5SHA1", ibp41d4.r);
            }
            else
            {
                algorithm = CryptoHelper.b("SHA1", ibp41d4.r);
            }
            hash = algorithm.ComputeHash(hash);
            byte[] signature = record.e((int) record.f());
            if (!this.pendingContext.b(hash, signature))
            {
                this.SendAlert(1, 40);
                throw new LibraryException(0x114, "Failed to verify key exchange signature");
            }
        }

        /// <summary>
        /// Builds the same client random, server random and parameter input, with the same hash
        /// choice that VerifyKeyExchangeSignature uses, and signs it with the pendingContext key.
        /// </summary>
        private byte[] SignKeyExchange(byte[] parameters)
        {
            byte[] hash = TlsUtil.a(this.pendingContext.aau, this.pendingContext.aav, parameters);
            if (this.pendingContext.n.abf.l())
            {
                hash = CryptoHelper.b("MD5SHA1", ibp41d4.r).ComputeHash(hash);
            }
            else
            {
                hash = CryptoHelper.b("SHA1", ibp41d4.r).ComputeHash(hash);
            }
            return this.pendingContext.c(hash);
        }

        /// <summary>
        /// Used for new session ids; it needs the generator that o creates.
        /// </summary>
        private byte[] CreateRandom()
        {
            byte[] value = new byte[0x20];
            this.random.GetBytes(value);
            return value;
        }

        /// <summary>
        /// Zeros the array in place so secrets do not remain in memory after use.
        /// </summary>
        private void Clear(byte[] data)
        {
            for (int i = 0; i < data.Length; i++)
            {
                data[i] = 0;
            }
        }

        private void StoreSession(SessionEntry value)
        {
            if (this.sessionCache != null)
            {
                this.sessionCache.a(value);
            }
        }

        private SessionEntry FindSession(byte[] sessionId)
        {
            if (this.sessionCache != null)
            {
                return this.sessionCache.a(sessionId);
            }
            return null;
        }

        /// <summary>
        /// Prefers 0x301 when z allows it, falls back to 0x300 when ab allows it, and throws when
        /// neither is enabled.
        /// </summary>
        private short GetClientVersion()
        {
            if (this.z())
            {
                return 0x301;
            }
            if (!this.ab())
            {
                throw new LibraryException(0x116, "No supported protocol versions enabled");
            }
            return 0x300;
        }

        /// <summary>
        /// Caps the client's offer at what is enabled: an offer of 0x303 becomes 0x301, becomes
        /// 0x300 when z is false, and fails with a fatal handshake_failure alert when ab is false
        /// as well. Offers below 0x300 are refused.
        /// </summary>
        private short NegotiateVersion(short version)
        {
            if (version < 0x300)
            {
                throw new LibraryException(0x116, "SSL 2.0 not supported");
            }
            if (version > 0x301)
            {
                version = 0x301;
            }
            if ((version > 0x300) && !this.z())
            {
                version = 0x300;
            }
            if ((version == 0x300) && !this.ab())
            {
                this.SendAlert(2, 40);
                throw new LibraryException(0x114, "Client wants SSL3 protocol and it's disabled, or both SSL3 and TLS1 are disabled");
            }
            return version;
        }

        internal static bool a(string host)
        {
            if ((host != null) && (host.Length != 0))
            {
                try
                {
                    IPAddress.Parse(host);
                    return false;
                }
                catch
                {
                    return true;
                }
            }
            return false;
        }

        internal static void a(string label, byte[] data)
        {
        }

        static ibp41c7()
        {
            // The default limit is 0x40000000, that is 1,073,741,824.
            ibp41c7.DefaultByteLimit = 0x40000000;
        }

        /// <summary>
        /// Serves as its own event sink for the store: b0 records the last status code of a chain
        /// check and b1 collects root certificates by subject.
        /// </summary>
        private class CertificateChainVerifier : ITransferEvents
        {
            private Hashtable roots;
            private Hashtable attributeOids;
            private int status = 0;

            public CertificateChainVerifier()
            {
            }

            /// <summary>
            /// Returns the last code b0 reported during the chain check, or 0 when none was
            /// reported.
            /// </summary>
            public int Verify(ibp41km cert)
            {
                ibp41d9 store = new ibp41d9(this, this);
                store.a(cert);
                store.e();
                return this.status;
            }

            /// <summary>
            /// InitOids must run before the store reports roots, because b1 calls EncodeName, which
            /// needs the table; roots is created before k() for the same reason. Roots are keyed by
            /// subject, so a repeated subject is encoded only once.
            /// </summary>
            public ibp41d GetRootNames()
            {
                this.InitOids();
                ibp41d9 store = new ibp41d9(this, this);
                store.a(TextUtil.e("Root"));
                store.a(1);
                this.roots = new Hashtable();
                store.k();
                store.d();
                store.a(TextUtil.e("Root"));
                store.a(0);
                ibp41d names = new ibp41d();
                IEnumerator enumerator = SystemHelper.b(this.roots);
                while (enumerator.MoveNext())
                {
                    names.Add(SystemHelper.a(this.roots, enumerator.Current));
                }
                return names;
            }

            public void b0(byte[] encoded, string subject, string issuer, string text, int code, int flags)
            {
                this.status = code;
            }

            /// <summary>
            /// Only the first certificate with a given subject is kept; a later one with the same
            /// subject is ignored.
            /// </summary>
            public void b1(byte[] encoded, string subject, string issuer, string text, bool trusted)
            {
                if (!this.roots.ContainsKey(subject))
                {
                    SystemHelper.a(this.roots, subject, (object) this.EncodeName(subject));
                }
            }

            public void b2(int code, string message)
            {
            }

            public void b3(string message)
            {
            }

            /// <summary>
            /// Turns a text name such as CN=Root, O=Org into DER: characters up to '=' form the
            /// attribute name with spaces dropped, the value runs to an unquoted comma or the end,
            /// and double quotes switch quoting without being kept. Each attribute is wrapped in a
            /// SET and appended to the outer sequence.
            /// </summary>
            private byte[] EncodeName(string distinguishedName)
            {
                ibp41de result = new ibp41de();
                ibp41a name = new ibp41a();
                ibp41a value = new ibp41a();
                bool readingName = true;
                bool quoted = false;
                bool complete = false;
                for (int i = 0; i < distinguishedName.Length; i++)
                {
                    char c = distinguishedName[i];
                    if (readingName)
                    {
                        if (c == '=')
                        {
                            readingName = false;
                        }
                        else if (c != ' ')
                        {
                            name.a(c);
                        }
                    }
                    else
                    {
                        if (quoted)
                        {
                            if (c == '"')
                            {
                                quoted = false;
                            }
                            else
                            {
                                value.a(c);
                            }
                        }
                        else if (c == '"')
                        {
                            quoted = true;
                        }
                        else if (c == ',')
                        {
                            readingName = true;
                            complete = true;
                        }
                        else
                        {
                            value.a(c);
                        }
                        // The last character completes the final attribute; this check runs only
                        // while a value is being read.
                        if (i == (distinguishedName.Length - 1))
                        {
                            complete = true;
                        }
                        if (complete)
                        {
                            ibp41de attribute = this.EncodeAttribute(name.b(), value.b());
                            ibp41de set = this.WrapInSet(attribute);
                            result.a(set.i(), set.m(), set.r(), set.o());
                            value.b(0);
                            name.b(0);
                            complete = false;
                        }
                    }
                }
                // Tag 0x30 makes the collected SETs one SEQUENCE, the form of a distinguished
                // name.
                result.b(0x30);
                return result.i();
            }

            private ibp41de WrapInSet(ibp41de attribute)
            {
                ibp41de set = new ibp41de();
                // Tag 0x31 is a SET, holding one attribute here.
                set.b(0x31);
                set.a(attribute.i(), attribute.m(), attribute.r(), attribute.o());
                return set;
            }

            private ibp41de EncodeAttribute(string name, string value)
            {
                ibp41de attribute = new ibp41de();
                string oid = this.ResolveOid(name);
                // The OID is written with tag 6 and the value with the string type GetStringType
                // picks for that OID.
                attribute.a(oid, 6);
                attribute.b(TextUtil.d(value), this.GetStringType(oid));
                attribute.u();
                return attribute;
            }

            private string ResolveOid(string name)
            {
                // A short name not in the table is used as it stands in place of an OID.
                string oid = (string) SystemHelper.a(this.attributeOids, name);
                if (oid == null)
                {
                    oid = name;
                }
                return oid;
            }

            /// <summary>
            /// Returns tag 0x13 (PrintableString) for country and serial number, 0x16 (IA5String)
            /// for the e-mail-style OIDs and domain component, and 12 (UTF8String) for everything
            /// else.
            /// </summary>
            private int GetStringType(string oid)
            {
                if ((oid.Equals(OidCountry) || oid.Equals(OidSerialNumber)) || oid.Equals(OidUnstructuredAddress))
                {
                    return 0x13;
                }
                if (((oid.Equals(OidEmail) || oid.Equals(OidDomainComponent)) || oid.Equals(OidMail)) || oid.Equals(OidUnstructuredName))
                {
                    return 0x16;
                }
                return 12;
            }

            private void InitOids()
            {
                // Builds the table from the short attribute names in text names to OID strings; a
                // name missing here passes through ResolveOid unchanged.
                this.attributeOids = new Hashtable();
                SystemHelper.a(this.attributeOids, "E", OidEmail);
                SystemHelper.a(this.attributeOids, "DC", OidDomainComponent);
                SystemHelper.a(this.attributeOids, "CN", OidCommonName);
                SystemHelper.a(this.attributeOids, "C", OidCountry);
                SystemHelper.a(this.attributeOids, "L", OidLocality);
                SystemHelper.a(this.attributeOids, "S", OidState);
                SystemHelper.a(this.attributeOids, "STREET", OidStreet);
                SystemHelper.a(this.attributeOids, "O", OidOrganization);
                SystemHelper.a(this.attributeOids, "OU", OidOrganizationalUnit);
                SystemHelper.a(this.attributeOids, "T", OidTitle);
                SystemHelper.a(this.attributeOids, "PostalCode", OidPostalCode);
                SystemHelper.a(this.attributeOids, "SERIALNUMBER", OidSerialNumber);
                SystemHelper.a(this.attributeOids, "UNSTRUCTUREDNAME", OidUnstructuredName);
                SystemHelper.a(this.attributeOids, "UNSTRUCTUREDADDRESS", OidUnstructuredName);
            }

            /// <summary>
            /// Attribute type OIDs used by InitOids and GetStringType to encode names.
            /// </summary>
            public static string OidCommonName = "2.5.4.3";

            public static string OidSerialNumber = "2.5.4.5";

            public static string OidCountry = "2.5.4.6";

            public static string OidLocality = "2.5.4.7";

            public static string OidState = "2.5.4.8";

            public static string OidStreet = "2.5.4.9";

            public static string OidOrganization = "2.5.4.10";

            public static string OidOrganizationalUnit = "2.5.4.11";

            public static string OidTitle = "2.5.4.12";

            public static string OidPostalCode = "2.5.4.17";

            public static string OidUserId = "0.9.2342.19200300.100.1.1";

            public static string OidMail = "0.9.2342.19200300.100.1.3";

            public static string OidEmail = "1.2.840.113549.1.9.1";

            public static string OidDomainComponent = "0.9.2342.19200300.100.1.25";

            public static string OidUnstructuredName = "1.2.840.113549.1.9.2";

            public static string OidUnstructuredAddress = "1.2.840.113549.1.9.8";
        }
    }
}
