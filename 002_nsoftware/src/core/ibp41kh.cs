/*
 * Runs one TCP connection: it resolves host names on thread-pool workers while the caller waits,
 * connects on a worker, and receives asynchronously into a 65537-byte circular buffer. The buffer
 * is cut into lines, EOL-delimited pieces or size-capped chunks, and each piece goes to the
 * overridable am callback. Sends go through a, which polls for writability and, when Send fails
 * with error 10035, hands off to a WaitWritable worker. An IRequestChannel can be hooked in so
 * that receives and writes pass through it instead. The buffer positions, connectionState,
 * sendReady and canReceive are shared between caller and worker threads, mostly under lock on
 * base.x. Remote host and port must be assigned before SetConnected(true, ...).
 */
using ibp41o = nsoftware.core.j2cs.ibp41o;
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Runtime.CompilerServices;

namespace nsoftware.core {

	using j2cs;

	/// <summary>
	/// Implements IDataReceiver so a hooked IRequestChannel can push bytes back (cp), send (cq),
	/// report sends (cr) and release itself (cu).
	/// </summary>
	internal class ibp41kh: ibp41d4,IDataReceiver 
	{
        #region Constants
        /// <summary>
        /// CR and LF end lines in line mode; ProcessData also checks their sum (13 + 10 = 23) to
        /// drop the second byte of a CRLF or LFCR pair.
        /// </summary>
        private const byte CR = 13;
        private const byte LF = 10;
        #endregion

        #region Fields
		/// <summary>
		/// 0 when SetConnected waits for the connection and 1 when it returns at once; OnConnected
		/// and OnConnectFailed call SystemHelper.a only in mode 0.
		/// </summary>
		int connectMode;
		internal bool listening;
        protected internal Socket socket = null;
		Socket serverSocket = null;
        /// <summary>
        /// Token for the current remote lookup; a ResolveRemoteHost worker whose argument is not
        /// this object returns without writing anything.
        /// </summary>
        object resolveObject = null;
        IPAddress remoteAddress = null;
        string remoteHostName = "";
        int remotePort = 0;
        
        /// <summary>
        /// Token for the current local lookup, used the same way by ResolveLocalHost.
        /// </summary>
        object resolveObject2 = null;
        IPAddress localAddress = null;
        /// <summary>
        /// Chooses which address family is preferred from DNS results and which wildcard address is
        /// bound when no local host is given.
        /// </summary>
        bool ipv6Set = false;
        string localHostName = "";
        int localPort = 0;

        bool useReservedPort = false;
        /// <summary>
        /// Buffer sizes are applied to the socket only when above 2048; smaller values are stored
        /// but never set.
        /// </summary>
        int recvBufferSize = 65536;
		int sendBufferSize = 65536;
        bool lineMode = false;
        bool autoFlush = true;
        /// <summary>
        /// Delimiter searched for by ParseUntilBytes; an empty array makes GetMaxLength hand over
        /// all pending data.
        /// </summary>
        byte[] eolConditions = ibp41d4.b;

        /// <summary>
        /// When positive, the smaller of maxLineLength and maxChunkSize caps how many bytes one
        /// delivery may hold.
        /// </summary>
        int maxLineLength = 2048;
        int maxChunkSize = 0;
        /// <summary>
        /// The CR or LF that ended the last line in line mode, or -1; ProcessData uses it to
        /// swallow the paired byte of a two-byte line ending.
        /// </summary>
        int lastEolChar = -1;
        bool acceptData = true;
		bool linger = true;
		bool debug = false;
		bool keepAlive = false;
		bool blocking = true;

        /// <summary>
        /// Circular buffer: readPos is the first undelivered byte, parsePos is where scanning
        /// resumes, writePos is where the next received byte goes. readPos == writePos means empty,
        /// and one slot is always kept free so a full buffer is never mistaken for an empty one.
        /// </summary>
        byte[] buffer = null;
		int readPos = 0;
        int parsePos = 0;
		int writePos = 0;
        int bytesSent = 0;
        /// <summary>
        /// True while no receive is outstanding; PostReceive clears it and a completed receive of
        /// one or more bytes sets it again.
        /// </summary>
        internal bool canReceive = false;
        /// <summary>
        /// Cleared while a Write is in progress and set again when it finishes or when WaitWritable
        /// sees the socket writable; a Write made while it is false throws 135.
        /// </summary>
        bool sendReady = false;
        /// <summary>
        /// Guards ProcessData against running again while it is already in progress.
        /// </summary>
        bool processing = false;
		/// <summary>
		/// 0 idle or connecting, 1 connected, 2 peer closed or receive failed, with buffered data
		/// possibly still to be delivered.
		/// </summary>
		int connectionState = 0;
        /// <summary>
        /// Set when Hook runs while a receive into the main buffer is still outstanding, so that
        /// the completion is forwarded to the hook from buffer at writePos.
        /// </summary>
        internal bool pendingMainReceive = false;
        /// <summary>
        /// Set by Unhook so the next receive completion copies the hook-buffer bytes back into the
        /// main buffer.
        /// </summary>
        bool unhookPending = false;
        IRequestChannel hook = null;
        byte[] hookBuffer = null;
        AsyncCallback receiveHandler = null;
        WaitCallback connectHandler = null;
        WaitCallback resolveRemoteHandler = null;
        WaitCallback resolveLocalHandler = null;
        WaitCallback waitWritableHandler = null;
        TimedComponent client = null;
        /// <summary>
        /// Error from bind, connect or receive; it is reported through OnConnectFailed or al and
        /// then cleared.
        /// </summary>
        LibraryException lastError = null;
		/// <summary>
		/// True while a is inside its send loop; closeSocket waits until it is false.
		/// </summary>
		bool sending = false;
        #endregion

        /// <summary>
        /// When serverSocket is given, connectInternal adopts it instead of creating a socket. The
        /// delegates are built once so every queued work item uses the same instances.
        /// </summary>
        internal ibp41kh(TimedComponent client, Socket serverSocket, object context):base(context)
		{
			this.client = client;
			this.serverSocket = serverSocket;
			this.buffer = new Byte[65537];
			receiveHandler = new AsyncCallback(this.ReceiveCallback);
			resolveLocalHandler = new WaitCallback(ResolveLocalHost);
			resolveRemoteHandler = new WaitCallback(ResolveRemoteHost);
			connectHandler = new WaitCallback(ConnectWorker);
            waitWritableHandler = new WaitCallback(this.WaitWritable);
        }

        internal Socket getSocket()
        {
			return this.socket;
		}

        internal IRequestChannel getCallback()
        {
			return this.hook;
		}

        /// <summary>
        /// An empty or null value clears the address and a literal IP is parsed directly. Any other
        /// name is resolved on a pool thread while this call loops on client.c5 until remoteAddress
        /// is non-null. The finally block clears the token so a lookup that finishes late is
        /// ignored.
        /// </summary>
        internal void AssignRemoteHost(string value)
        {
            lock (base.x)
            {
                if (socket == null)
                {
                    remoteAddress = null;
                    remoteHostName = (value != null ? value : "");
                    if (remoteHostName.Length == 0) return;
                    if (IPAddress.TryParse(remoteHostName,out remoteAddress)) return;

                    resolveObject = new object();
                    try
                    {
                        client.ai();
                        ThreadPool.QueueUserWorkItem(
                            resolveRemoteHandler,
                            resolveObject
                        );
                        while (remoteAddress == null) client.c5();
                    }
                    finally
                    {
                        resolveObject = null;
                    }
                }
                else throw new LibraryException(101, "Cannot change the RemoteHost at this time. A connection is in progress.");
            }
        }

        /// <summary>
        /// Takes the first DNS address and then prefers the first one of the family chosen by
        /// ipv6Set. For example, with [IPv6, IPv4] and ipv6Set false, the IPv4 address wins; with
        /// no match, the first address stays. Lookup errors are stored in client.u.
        /// </summary>
        internal void ResolveRemoteHost(object sender)
        {
			Monitor.Enter(base.x);
            try
            {
                if (sender != resolveObject) return;
                try
                {
                    IPHostEntry ihe = Dns.GetHostEntry(remoteHostName);
                    remoteAddress = ihe.AddressList[0];
                    for (int i=0;i<ihe.AddressList.Length;i++)
                    {
                        if (ihe.AddressList[i].AddressFamily == (ipv6Set ? System.Net.Sockets.AddressFamily.InterNetworkV6 : System.Net.Sockets.AddressFamily.InterNetwork))
						{
							remoteAddress = ihe.AddressList[i];
							break;
						}
                    }
                }
                catch (Exception ex)
                {
                    client.u = new LibraryException(ex);
                }
                SystemHelper.a(base.x);
            }
            finally
            {
				Monitor.Exit(base.x);
            }
        }

        /// <summary>
        /// The port can change only while no socket exists.
        /// </summary>
        internal void AssignRemotePort(int value)
        {
            lock (base.x)
            {
                if (socket == null) remotePort = value;
                else
                {
                    string msg = "Cannot change the RemotePort at this time. A connection is in progress.";
                    throw new LibraryException(100, msg);
                }
            }
        }

        /// <summary>
        /// Once the socket has a local endpoint, returns the bound address; before that, returns
        /// the configured name, or the machine's host name when none was set.
        /// </summary>
        internal string GetLocalHost()
        {
            lock (base.x)
            {
                if (socket != null && socket.LocalEndPoint != null)
                {
                    try
                    {
                        return ((IPEndPoint)socket.LocalEndPoint).Address.ToString();
                    }
                    catch (Exception e)
                    {
                        throw new LibraryException(e);
                    }
                }
                else
                {
                    if (localHostName.Length > 0) return localHostName;
                    else return Dns.GetHostName();
                }
            }
        }

		internal void SetIpv6Set(bool set)
		{
			ipv6Set = set;
		}

		internal bool GetIpv6Set()
		{
			return ipv6Set;
		}

        /// <summary>
        /// Works like AssignRemoteHost, but the wait also stops once client.u holds a lookup error.
        /// </summary>
        internal void AssignLocalHost(string value)
        {
            lock (base.x)
            {
                if (socket == null)
                {
                    localAddress = null;
                    localHostName = (value != null ? value : "");
                    if (localHostName.Length == 0) return;
                    if (IPAddress.TryParse(localHostName,out localAddress)) return;
                    resolveObject2 = new object();
                    try
                    {
						client.ai();
						ThreadPool.QueueUserWorkItem(
							resolveLocalHandler,
							resolveObject2
						);
						while (localAddress == null && client.u==null) client.c5();
                    }
                    finally
                    {
                        resolveObject2 = null;
                    }
                }
                else
                {
                    string msg = "Cannot change the LocalHost at this time. A connection is in progress.";
                    throw new LibraryException(1119, msg);
                }
            }
        }

        /// <summary>
        /// Same family preference as ResolveRemoteHost, applied to the local host name; errors are
        /// stored in client.u.
        /// </summary>
        internal void ResolveLocalHost(object sender)
        {
			Monitor.Enter(base.x);
            try
            {
                if (sender != resolveObject2) return;
                try
                {
                    IPHostEntry ihe = Dns.GetHostEntry(localHostName);
                    localAddress = ihe.AddressList[0];
                    for (int i=0;i<ihe.AddressList.Length;i++)
                    {
                        if (ihe.AddressList[i].AddressFamily == (ipv6Set ? System.Net.Sockets.AddressFamily.InterNetworkV6 : System.Net.Sockets.AddressFamily.InterNetwork))
						{
							localAddress = ihe.AddressList[i];
							break;
						}
                    }
                }
                catch (Exception ex)
                {
                    client.u = new LibraryException(ex);
                }
                resolveObject2 = null;
                SystemHelper.a(base.x);
            }
            finally
            {
				Monitor.Exit(base.x);
            }
        }

        /// <summary>
        /// Returns the actually bound port once connected, otherwise the configured one.
        /// </summary>
        internal int GetLocalPort()
        {
            lock (base.x)
            {
                if (socket != null && socket.LocalEndPoint != null)
                {
                    try
                    {
                        return ((IPEndPoint)socket.LocalEndPoint).Port;
                    }
                    catch (Exception e)
                    {
                        throw new LibraryException(e);
                    }
                }
                else return localPort;
            }
        }

        internal void AssignLocalPort(int value)
        {
            lock (base.x)
            {
                if (socket == null) localPort = value;
                else
                {
                    String msg = "Cannot change the LocalPort at this time. A connection is in progress.";
                    throw new LibraryException(106, msg);
                }
            }
        }

		/// <summary>
		/// Changing a split rule re-runs ProcessData so data already buffered is split under the
		/// new rule, but only when delivery and autoflush are both on.
		/// </summary>
		protected internal void AssignMaxLineLength(int value)
		{
			lock (base.x)
			{
				maxLineLength = value;
				if (acceptData && autoFlush) ProcessData();
			}
		}

        protected internal void AssignAutoflush(bool value)
        {
            lock (base.x)
            {
                autoFlush = value;
            }
        }
        
		protected internal void AssignMaxChunkSize(int value)
		{
			lock (base.x)
			{
				maxChunkSize = value;
				if (acceptData && autoFlush) ProcessData();
			}
		}

		/// <summary>
		/// On a live socket the size is applied only when above 2048, and failures are ignored. The
		/// value is stored either way, and syncSocketOptions applies it on the next connect.
		/// </summary>
		protected internal void AssignRecvBufferSize(int value)
		{
			lock (base.x)
			{
				if (socket != null && socket.Connected)
				{
					try
					{
						if (value > 2048) socket.SetSocketOption(
							System.Net.Sockets.SocketOptionLevel.Socket,
							System.Net.Sockets.SocketOptionName.ReceiveBuffer,
							value
						);
					}
					catch
					{ }
				}
				recvBufferSize = value;
			}
		}

		protected internal int GetRecvBufferSize()
		{
			lock (base.x)
			{
				return recvBufferSize;
			}
		}

		/// <summary>
		/// Same rules as AssignRecvBufferSize, for the send buffer.
		/// </summary>
		protected internal void AssignSendBufferSize(int value)
		{
			lock (base.x)
			{
				if (socket != null && socket.Connected)
				{
					try
					{
						if (value > 2048) socket.SetSocketOption(
							System.Net.Sockets.SocketOptionLevel.Socket,
							System.Net.Sockets.SocketOptionName.SendBuffer,
							value
						);
					}
					catch
					{ }
				}
				sendBufferSize = value;
			}
		}

		protected internal int GetSendBufferSize()
		{
			lock (base.x)
			{
				return sendBufferSize;
			}
		}

		internal void AssignLineMode(bool value)
		{
			lock (base.x)
			{
				lineMode = value;
				if (acceptData && autoFlush) ProcessData();
			}
		}

		protected internal void AssignEOLConditions(byte[] value)
		{
			lock (base.x)
			{
				eolConditions = value;
				if (acceptData && autoFlush) ProcessData();
			}
		}

		/// <summary>
		/// Applies the TCP debug option to a connected socket, ignoring failures; the stored value
		/// is used on the next connect.
		/// </summary>
		internal void AssignDebug(bool value)
		{
			lock (base.x)
			{
				if (socket != null && socket.Connected)
				{
					try
					{
					socket.SetSocketOption(
						System.Net.Sockets.SocketOptionLevel.Tcp,
                        System.Net.Sockets.SocketOptionName.Debug,
						value
					);
					}
					catch
					{ }
				}
				debug = value;
			}
		}

		internal bool GetDebug()
		{
			lock (base.x)
			{
				return debug;
			}
		}

		/// <summary>
		/// Turning delivery back on flushes whatever accumulated while it was off, provided
		/// autoflush is set.
		/// </summary>
		internal void AssignAcceptData(bool value)
		{
			lock (base.x)
			{
				acceptData = value;
				if (value && autoFlush) ProcessData();
			}
		}

        /// <summary>
        /// State 2, peer closed with data still being drained, reports false.
        /// </summary>
        internal bool IsConnected()
        {
            lock (base.x)
            {
                return (connectionState == 1);
            }
        }

        /// <summary>
        /// On connect in waiting mode, this loops on client.c5 until state 1, and throws 1120 if
        /// the socket is closed first. Any LibraryException closes the socket before it is
        /// rethrown. On disconnect, it closes and reports lastError through al; it does nothing
        /// when no socket exists.
        /// </summary>
        internal void SetConnected(bool value, bool wait)
        {
            if (value)
            {
                connectMode = wait ? 0 : 1;
                sendReady = false;
                try
                {
                    connectInternal();
                    if (connectMode == 0)
                    {
                        while (!IsConnected())
                        {
                            if (socket == null) throw new LibraryException(1120, "Connection dropped by remote host.");
                            client.c5();
                        }
                    }
                }
                catch (LibraryException e)
                {
                    closeSocket();
                    throw e;
                }
            }
            else
            {
                if (socket == null) return;
                closeSocket();
                al(lastError);
            }
        }

		/// <summary>
		/// Resets the buffer positions and connection state, then requires a resolved remote
		/// address. It falls back to the IPv4 or IPv6 wildcard local address and adopts the server
		/// socket or makes a TCP socket of the remote family. The socket itself is passed as the
		/// worker's token.
		/// </summary>
		internal void connectInternal()
        {
            client.u = null;
            readPos = parsePos = writePos = 0;
            connectionState = 0;

			if (remoteAddress == null) throw new LibraryException(102,"The RemoteHost address is invalid.");
			if (localAddress == null)
			{
				if (ipv6Set) localAddress = IPAddress.IPv6Any;
				else localAddress = IPAddress.Any;
			}
			if (serverSocket != null)
			{
				socket = serverSocket;
				serverSocket = null;
			}
			else
			{
				socket = new Socket(
					remoteAddress.AddressFamily,
					System.Net.Sockets.SocketType.Stream, 
					System.Net.Sockets.ProtocolType.Tcp
				);
			}
			syncSocketOptions(socket,false);
			ThreadPool.QueueUserWorkItem(
				connectHandler,
				socket
			);
		}

        /// <summary>
        /// The flag reaches the socket at once only when connected; otherwise ConnectWorker applies
        /// it once connected.
        /// </summary>
        internal void setBlockingMode(bool value)
        {
            lock (base.x)
            {
                blocking = value;
                if (IsConnected()) { socket.Blocking = value; }
            }
        }

        internal bool isBlocking()
        {
            lock (base.x)
            {
                return (socket != null) ? socket.Blocking : blocking;
            }
        }

        /// <summary>
        /// Runs on a pool thread and returns if the socket was replaced. An already connected
        /// adopted socket skips bind and connect.
        /// </summary>
        internal void ConnectWorker(Object sender)
        {
			lock (base.x)
			{
				if (sender != socket) {return;}
			}
			try
			{
				if (!socket.Connected)
				{
					// The reserved-port search starts at 512 plus ibp41o.a() modulo 300 and tries
					// each port upward while below 1000. Every failed bind calls client.v(0).
					if (localPort == 0 && useReservedPort)
					{
						bool bound = false;
						for (int port = 512 + (int)(ibp41o.a() % 300L); !bound && port < 1000; port++)
						{
							try
							{
								socket.Bind((EndPoint)(new IPEndPoint(localAddress, port)));
								bound = true;
							}
							catch (SocketException)
							{
								client.v(0);
							}
						}
						if (!bound) lastError = new LibraryException(5001, "All addresses are in use at this moment.");
					}
					else
					{
						try
						{
							socket.Bind((EndPoint)(new IPEndPoint(localAddress, localPort)));
						}
						catch (Exception error)
						{lastError = new LibraryException(error, 5001, "Could not bind to LocalPort.");}
					}

					// Connects only when binding did not record an error.
					if (lastError == null)
					{
						try
						{
							socket.Connect((EndPoint)(new IPEndPoint(remoteAddress, remotePort)));
						}
						catch (Exception error)
						{lastError = new LibraryException(error, 700, "Connection failed: "+error.Message);}
					}
				}

				// On success, sets state 1, applies the blocking flag, enables sending and
				// receiving and raises OnConnected. If that callback replaced the socket, buffered
				// data is not processed. On failure, closes, reports through OnConnectFailed and
				// clears lastError.
				lock (base.x)
				{
					if (socket.Connected)
					{
						connectionState = 1;
						socket.Blocking = blocking;
						sendReady = canReceive = true;
						OnConnected();
						if (sender != socket) return;
						ProcessData();
					}
					else
					{
						closeSocket();
						OnConnectFailed(lastError);
						lastError = null;
					}
				}
			}
			catch
			{ }
        }

		/// <summary>
		/// Returns a + b wrapped if at least c bytes lie from there up to writePos, otherwise -1.
		/// Example with 65537 slots: writePos 10, n 65530 gives 10 - 65530 + 65537 = 17 bytes, so c
		/// = 2 returns n. With c = 0 it always returns n.
		/// </summary>
		private int Peek(int a, int b, int c)
		{
			int n = Dist(a, b);
			if (Dist(writePos, -n) >= c) return n;
			else return -1;
		}

		/// <summary>
		/// Copies count bytes starting at readPos, splitting the copy at the buffer end. Example:
		/// readPos 65530 and count 10 copy 7 bytes from the tail, then 3 from index 0.
		/// </summary>
		internal void CopyRawBytes(byte[] dest,int count)
		{
			if (writePos > readPos)
			{
				Array.Copy(buffer,readPos,dest,0,count);
			}
			else if (readPos+count <= buffer.Length)
			{
				Array.Copy(buffer,readPos,dest,0,count);
			}
			else
			{
				Array.Copy(buffer,readPos,dest,0,buffer.Length-readPos);
				int i = count-(buffer.Length-readPos);
				Array.Copy(buffer, 0, dest, buffer.Length-readPos, i);
			}
		}

		/// <summary>
		/// Wraps with one correction, so a must be in range and |b| below the buffer length.
		/// </summary>
		internal int Dist(int a, int b)
		{
			int c = a + b;
			if (c < 0) c += buffer.Length;
			else if (c >= buffer.Length) c -= buffer.Length;
			return c;
		}

        // Searches the buffer for the EOL byte sequence
        private byte[] ParseUntilBytes(byte[] Value, ref bool cut)
		{
			int currentpos;
			int offset=0;
			int ecllen = Value.Length;
			byte[] result=null;
			int tempmll = maxLineLength;
            if (maxChunkSize>0) tempmll = Math.Min(maxChunkSize, tempmll);

			while ((currentpos = Peek(parsePos, offset, ecllen))!=-1)
			{
				parsePos = currentpos;
				// Hitting the size cap before any delimiter returns exactly the cap's worth of
				// bytes with cut left false.
				if (tempmll > 0 && Dist(parsePos, -readPos)==tempmll)
				{
					result=new Byte[tempmll];
					CopyRawBytes(result,tempmll);
					break;
				}
				int testp = parsePos;
				int i = 0;
				while (i<ecllen && buffer[testp]==Value[i])
				{
					testp = Dist(testp,1);
					i++;
				}
				// Example: pending "ab\r\n" with delimiter "\r\n" matches at readPos + 2, so testp
				// is readPos + 4 and comp = 4 - 2 = 2, giving "ab". parsePos then moves past the
				// delimiter.
				if (i == ecllen)
				{
					int comp = Dist(testp,-readPos)-ecllen;
					result=new Byte[comp];
					CopyRawBytes(result,comp);
					parsePos = testp;
					cut = true;
					break;
				}
				offset = 1;
			}
			return result;
		}

        // Searches the buffer for a CR or LF
        private byte[] ParseUntilEOL()
		{
			int currentpos;
			int offset=0;
			byte[] result=null;

            while((currentpos = Peek(parsePos,offset,1))!=-1)
			{
				parsePos = currentpos;
				int ch = buffer[parsePos];
				if (ch==LF || ch==CR)
				{
					parsePos=Dist(parsePos,1);
					int comp = Dist(parsePos, -readPos)-1;
					result=new Byte[comp];
					CopyRawBytes(result,comp);
					lastEolChar = ch;
					break;
				}
				offset = 1;
			}
			return result;
		}

        // Returns a chunk of the maximum length, or all pending data when no EOL is set
        internal byte[] GetMaxLength()
        {
            // Example: with a cap of 2048 and 5000 bytes pending, 2048 are returned and 2952 stay.
            // A cap of 0 with no EOL conditions returns everything; otherwise it returns null and
            // waits for more.
            int tempmll = maxLineLength;
            if (maxChunkSize>0) tempmll = Math.Min(maxChunkSize, tempmll);
            if (tempmll > 0 && Dist(writePos,-readPos)>=tempmll)
            {
                byte[] result=new Byte[tempmll];
				CopyRawBytes(result,tempmll);
				parsePos = Dist(readPos,tempmll);
                return result;
            }
            else
            {
                if (eolConditions.Length==0)
                {
                    int reads = Dist(writePos,-readPos);
                    byte[] result=new Byte[reads];
					CopyRawBytes(result,reads);
					parsePos = writePos;
                    return result;
                }
            }
            return null;
        }

        internal void ProcessData()
        {
            // If another thread is processing, or client.h is set and is not this thread, the call
            // only does SystemHelper.a and returns.
            if (connectionState == 0) return;
            lock (base.x)
            {
				if (processing || (client.h != null && Thread.CurrentThread != client.h))
				{
					SystemHelper.a(base.x);
					return;
				}
				processing = true;
            }
            try
            {
                byte[] tempData = null;
                bool cut;
				object sock = socket;
                // Loops only while the socket is the one seen at entry; closing or reconnecting
                // inside a callback ends it.
                while (sock == socket)
                {
					// The byte after a line ending must have arrived before deciding; if it is the
					// other half of a CR/LF pair (sum 23), it is skipped. Peek with c = 0 always
					// advances one slot.
					if (lastEolChar != -1 && parsePos != writePos)
                    {
                        if (lastEolChar + buffer[parsePos] == CR + LF)
                        {
                            parsePos = Peek(parsePos,1,0);
                            readPos = parsePos;
                        }
                        lastEolChar = -1;
                    }
                    else
                    {
                        if (!acceptData) break;
						if (readPos != writePos)
						{
							// The split rules are tried in order: line mode, then EOL conditions,
							// then the size cap. A long line with no ending is therefore still cut
							// by the cap.
							if (lineMode)
							{
								if ((tempData = ParseUntilEOL())!=null)
								{
									readPos = parsePos;
									client.v(tempData.Length);
									am(tempData,true);
									continue;
								}
							}
							if (eolConditions.Length>0)
							{
								cut = false;
								if ((tempData = ParseUntilBytes(eolConditions, ref cut))!=null)
								{
									readPos = parsePos;
									client.v(tempData.Length);
									// cut is true only when a delimiter ended the piece, not when
									// the cap cut it.
									am(tempData,cut);
									continue;
								}
							}
							tempData=GetMaxLength();
							if(tempData != null)
							{
								readPos = parsePos;
								client.v(tempData.Length);
								am(tempData,false);
								continue;
							}
						}
                        // Once the peer has closed and nothing more can be split off, the socket
                        // is closed and al is raised.
                        if (connectionState==2)
                        {
                            closeSocket();
                            al(lastError);
                            lastError = null;
                        }
                        break;
                    }
                }
            }
            finally
            {
				processing = false;
            }
			// Also closes after a drained state 2 that ended the loop some other way. In state 1
			// the next receive is posted into the space just freed.
			if (connectionState==2 && readPos == writePos)
			{
				closeSocket();
				al(lastError);
				lastError = null;
			}
			if (connectionState == 1) PostReceive();
        }

        /// <summary>
        /// Returns contiguous free space from writePos, stopping at the buffer end or one slot
        /// before readPos, so a receive never wraps. Example with 65537 slots: readPos 0 and
        /// writePos 0 give 65536; readPos 100 and writePos 50 give 49.
        /// </summary>
        internal int GetFreeSpace()
        {
            int free;
            if (writePos >= readPos)
            {
                free = buffer.Length - writePos;
                if (readPos == 0) free--;
            }
            else free = readPos - writePos - 1;
            return free;
        }

        /// <summary>
        /// Switches to blocking mode and gives the hook a 20480-byte staging buffer. If a receive
        /// into the main buffer is still outstanding, its completion is forwarded to the hook
        /// instead; otherwise a receive into the staging buffer is posted at once.
        /// </summary>
        internal void Hook(IRequestChannel target)
        {
            socket.Blocking = true;
            hookBuffer = new byte[20480];
            pendingMainReceive = !canReceive;
            hook = target;
            hook.o(this);
            if (canReceive)
            {
                processing = false;
                PostReceive();
            }
        }

        /// <summary>
        /// Detaches the hook and marks the next completion for copying back into the main buffer,
        /// then restores the configured blocking mode.
        /// </summary>
        internal void Unhook()
        {
            pendingMainReceive = false;
            if (hook != null)
            {
                hook.r();
                hook = null;
                unhookPending = true;
            }
            socket.Blocking = blocking;
        }

        /// <summary>
        /// Does nothing while a receive is outstanding or when the buffer has no contiguous space;
        /// ProcessData calls this again after freeing space. The socket is passed as state so
        /// completions for an old socket can be told apart. A failure raises an and disconnects.
        /// </summary>
        internal void PostReceive()
        {
            if (!canReceive) return;
            int count = GetFreeSpace();
            if (hookBuffer != null) count = Math.Min(hookBuffer.Length, count);
            if (count > 0)
            {
                canReceive = false;
                try
                {
                    if (hookBuffer != null) socket.BeginReceive(hookBuffer, 0, count, SocketFlags.None, receiveHandler, socket);
                    else socket.BeginReceive(buffer, writePos, count, SocketFlags.None, receiveHandler, socket);
                }
                catch (Exception ex)
                {
                    an(new LibraryException(ex));
                    try
                    {
                        SetConnected(false, false);
                    }
                    catch
                    { }
                }
            }
        }

        /// <summary>
        /// Hooked data goes to hook.p. After an unhook, it is copied into the main buffer through
        /// cp, which already advances writePos, so finish keeps it from being advanced twice. Zero
        /// bytes or an exception leaves receivedBytes at 0, which sets state 2.
        /// </summary>
        internal void ReceiveCallback(IAsyncResult result)
        {
            lock (base.x)
            {
                if (result.AsyncState != socket) return;
                int receivedBytes=0; 
                bool finish = false;
                try
                {
					receivedBytes = socket.EndReceive(result);
                    if (hook != null)
                    {
                        if (pendingMainReceive)
                        {
                            hook.p(buffer,writePos,receivedBytes);
                            pendingMainReceive = false;
                        }
                        else hook.p(hookBuffer,0,receivedBytes);
                    }
                    if (unhookPending)
                    {
                        cp(hookBuffer,0,receivedBytes);
                        unhookPending = false;
                        hookBuffer = null;
                        finish = true;
                    }
                }
                catch(Exception ex2)
				{
                    lastError = new LibraryException(ex2);
				}
                try
                {
                    if (receivedBytes>0)
                    {
						if (hook == null && !finish) writePos = Dist(writePos, receivedBytes);
                        canReceive = true;
                    }
                    else
                    {
                        connectionState = 2;
                    }
                    client.a(1,buffer,readPos,writePos-readPos);
                    ProcessData();
                }
                catch { }
            }
        }

        /// <summary>
        /// Releases any hook, waits while a send is in progress, then shuts down and closes the
        /// socket, reporting each failure through an rather than throwing.
        /// </summary>
        private void closeSocket()
        {
            lock (base.x)
            {
                if (hook != null)
                {
                    hook.r();
                    hook = null;
                    hookBuffer = null;
                }
                while (sending) client.@as(10);
                if (socket != null)
                {
                    try
                    {
                        socket.Shutdown(SocketShutdown.Both);
                    }
                    catch (Exception e)
                    {
                        an(new LibraryException(e));
                    }
                    try
                    {
                        socket.Close();
                    }
                    catch (Exception e)
                    {
                        an(new LibraryException(e));
                    }
                    socket = null;
                }
                connectionState = 0;
            }
        }

        internal void Write(byte[] dataIn)
        {
			Write(dataIn, 0, dataIn.Length);
        }

        /// <summary>
        /// Checks that a socket exists before the four-argument overload claims sendReady.
        /// </summary>
        internal void Write(byte[] dataIn, int offset, int count)
        {
			lock (base.x)
			{
				if (socket == null) throw new LibraryException(1117, "Action impossible while not connected.");
			}
			Write(dataIn, offset, count, 1);
        }

		/// <summary>
		/// Claims sendReady under lock so only one write runs at a time; a clears it back to true
		/// once every byte has been handed to the socket.
		/// </summary>
		internal void Write(byte[] dataIn, int offset, int count, int followStyle)
        {
				lock (base.x)
				{
                    if (!sendReady) throw new LibraryException(135, "Operation would block.");
					sendReady = false;
				}
				client.a(0, dataIn, offset, count);
                if (hook != null) hook.q(dataIn, offset, count, followStyle); else
				    a(dataIn, offset, count, followStyle);
        }

		/// <summary>
		/// Pool worker queued by a after a send fails with error 10035. It polls writability until
		/// sendReady, giving up if the socket changes. When the queued blocking flag is false, it
		/// raises ao once writable; a sets that flag false if its blocking wait throws, so ao still
		/// fires.
		/// </summary>
		private void WaitWritable(object sender)
		{
			WorkObject rst = (WorkObject)sender;
			Object fSocket = rst.anObject;
			lock (base.x)
			{
				while (!sendReady)
				{
					if (socket == null || fSocket != socket) return;
					try
					{
						sendReady = socket.Poll(1000, System.Net.Sockets.SelectMode.SelectWrite);
                        SystemHelper.a(base.x, 10);
						if (!rst.aBoolean) client.@as(1);
					}
					catch (Exception)
					{
					}
				}
				if (fSocket != socket) return;
				sendReady = true;
				if (!rst.aBoolean) ao();
				SystemHelper.a(base.x);
			}
        }

		/// <summary>
		/// For each option (debug, keep-alive, buffer sizes, linger) it tries the configured value.
		/// If setting fails, it reads the socket's value back into the field. Linger uses a timeout
		/// of 0.
		/// </summary>
		internal void syncSocketOptions(Socket socket, bool server)
		{
			try
			{
				socket.SetSocketOption(
					System.Net.Sockets.SocketOptionLevel.Tcp,
                    System.Net.Sockets.SocketOptionName.Debug,
					(debug ? 1 : 0)
				);
			}
			catch
			{
				try
				{
                    debug = (int)socket.GetSocketOption(SocketOptionLevel.Tcp, System.Net.Sockets.SocketOptionName.Debug)==1;
				}
				catch
				{ }
			}
			try
			{
				socket.SetSocketOption(
					System.Net.Sockets.SocketOptionLevel.Socket,
                    System.Net.Sockets.SocketOptionName.KeepAlive,
					(keepAlive ? 1 : 0)
				);
			}
			catch
			{
				try
				{
                    keepAlive = (int)socket.GetSocketOption(SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.KeepAlive)==1;
				}
				catch
				{ }
			}
			try
			{
				if (recvBufferSize > 2048)
				{
					socket.SetSocketOption(
						System.Net.Sockets.SocketOptionLevel.Socket,
                        System.Net.Sockets.SocketOptionName.ReceiveBuffer,
						recvBufferSize
					);
				}
			}
			catch
			{
				try
				{
                    recvBufferSize=(int)socket.GetSocketOption(SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.ReceiveBuffer);
				}
				catch
				{ }
			}
			try
			{
				if (sendBufferSize > 2048)
				{
					socket.SetSocketOption(
						System.Net.Sockets.SocketOptionLevel.Socket,
                        System.Net.Sockets.SocketOptionName.SendBuffer,
						sendBufferSize
                    );
				}
			}
			catch
			{
				try
				{
                    sendBufferSize=(int)socket.GetSocketOption(SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.SendBuffer);
				}
                catch
                { }
			}
            System.Net.Sockets.LingerOption lf = null;
            try {
					lf = new System.Net.Sockets.LingerOption(linger, 0);
                    socket.SetSocketOption(
						System.Net.Sockets.SocketOptionLevel.Socket,
                        System.Net.Sockets.SocketOptionName.Linger,
						lf
                    );
			}
			catch
			{
				try
				{
                    lf = (System.Net.Sockets.LingerOption)socket.GetSocketOption(SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.Linger);
					linger = lf.Enabled;
				}
				catch
				{ }
            }
		}

        /// <summary>
        /// Raises ak with no error for success, then raises ao only if ak left the socket open.
        /// </summary>
        internal void OnConnected()
        {
            if (connectMode == 0)
            {
                SystemHelper.a(base.x);
            }
            client.v(0);

            ak(null);
            if (socket != null)
            {
                ao();
            }
        }

        /// <summary>
        /// In waiting mode the first error is kept in client.u so the waiting caller can see it; ak
        /// is raised either way.
        /// </summary>
        internal void OnConnectFailed(LibraryException error)
        {
            if (connectMode == 0 && client.u == null) client.u = error;
            ak(error);
            SystemHelper.a(base.x);
        }

        // connection completed (error is null on success)
        public virtual void ak(LibraryException error)
        {
        }

        // connection closed
        public virtual void al(LibraryException error)
        {
        }

        // data received
        public virtual void am(byte[] dataIn, bool return_val)
        {
        }

        // socket error
        public virtual void an(LibraryException error)
        {
        }

        // ready to send
        public virtual void ao()
        {
        }

        // data sent
        public virtual void ap(int numBytes, byte[] dataIn)
        {
        }

        /// <summary>
        /// Each pass polls writability for 1 ms between client.c5 calls in blocking mode, stopping
        /// on lastError or a socket change. It then sends, advancing offset and count by the bytes
        /// taken. Non-blocking mode makes a single Send. followStyle 1 suppresses ap; otherwise ap
        /// gets only the bytes sent, taken from offset onward when fewer than the array length went
        /// out.
        /// </summary>
        public void a(byte[] dataIn, int offset, int count, int followStyle)
        {
            bytesSent = 0;
			try
			{
                sending = true;
				if (socket == null)
					throw new LibraryException(1117, "Action impossible while not connected.");
				Socket cmpSocket = socket;
				while (count > 0)
				{
                    lock (base.x)
                    {
                        while (lastError == null
                            && blocking
                            && cmpSocket == socket)
                        {
                            if (socket.Poll(1000, System.Net.Sockets.SelectMode.SelectWrite)) break;
                            client.c5();
                        }
                        if (lastError != null) throw lastError;
                        if (cmpSocket != socket) throw new LibraryException(1117,"Action impossible while not connected.");
                    }
					try
					{
						int wpos = socket.Send(dataIn, offset, count, System.Net.Sockets.SocketFlags.None);
                        client.v(bytesSent);
                        if (followStyle != 1)
                        {
                            byte[] sentData;
                            if (wpos < dataIn.Length) sentData = TextUtil.h(dataIn, offset, wpos);
                            else sentData = dataIn;
                            ap(wpos, sentData);
                        }
                        bytesSent = bytesSent+wpos;
						offset=offset+wpos;
						count = count-wpos;
						if (!blocking) break;
					}
					catch(Exception e)
					{
                        // Error 10035 queues WaitWritable. Non-blocking mode then throws 135,
                        // while blocking mode waits for sendReady and retries. Any other error
                        // closes the socket, raises al and rethrows.
                        if (!(e is SocketException && ((SocketException)e).ErrorCode == 10035))
                        {
                            LibraryException logicalerr = new LibraryException(e);
                            sending = false;
                            if (socket != null && socket.Connected)
                            {
                                closeSocket();
                                al(logicalerr);
                            }
                            throw logicalerr;
                        }
						lock (base.x)
						{
							WorkObject sendargs = new WorkObject(socket, blocking);
							ThreadPool.QueueUserWorkItem(
								waitWritableHandler,
								sendargs
							);
							if (!blocking)
							{
								throw new LibraryException(135,"Operation would block.");
							}
							while (!sendReady)
							{
								try
								{
									client.c5();
								}
								catch (Exception waitError)
								{
									sendargs.aBoolean = false;
									throw waitError;
								}
							}
							sendReady = false;
						}
					}
				}
				sendReady = true;
			}
			finally
			{
                sending = false;
			}
        }

        /// <summary>
        /// Accepts at most the contiguous free space and drops the rest, returning how many bytes
        /// were taken. For example, 30000 bytes offered with 20000 free copies 20000.
        /// </summary>
        public int cp(byte[] dataIn, int offset, int count)
        {
            int wpos = Math.Min(count, GetFreeSpace());
			Array.Copy(dataIn, offset, buffer, writePos, wpos);
			writePos = Dist(writePos, wpos);
            ProcessData();
			return wpos;
		}

        /// <summary>
        /// Sends the data and then sets bytesSent to the caller's wpos, which cr later passes to
        /// ap.
        /// </summary>
        public void cq(byte[] dataIn, int offset, int count, int followStyle, int wpos)
        {
			a(dataIn, offset, count, followStyle);
			bytesSent = wpos;
		}

		public void cr(byte[] dataIn)
		{
			ap(bytesSent, dataIn);
        }

		public void cs(LibraryException newError)
		{
		}

		public void ct()
		{
		}

		public void cu()
		{
            Unhook();
		}

        public void cv()
        {
            client.c5();
        }

        // Names the socket owner (ibp41gf) calls the transport by.
        internal bool ag { get { return canReceive; } set { canReceive = value; } }
        internal bool av = false;
        /// <summary>
        /// These overloads differ only in parameter types, so the argument types pick the
        /// operation. For example, a(bool) sets autoflush while a(bool, bool) connects or
        /// disconnects.
        /// </summary>
        internal void a(string host) { AssignLocalHost(host); }
        internal void a(bool value, bool wait) { SetConnected(value, wait); }
        internal void a(int size) { AssignRecvBufferSize(size); }
        internal void a(bool value) { AssignAutoflush(value); }
        internal void a(byte[] dataIn) { Write(dataIn); }
        internal void a(IRequestChannel target) { Hook(target); }
        internal void b(string host) { AssignRemoteHost(host); }
        internal void b(int length) { AssignMaxLineLength(length); }
        internal void b(bool value) { AssignLineMode(value); }
        internal void b(byte[] eol) { AssignEOLConditions(eol); }
        internal void b(byte[] dataIn, int offset, int count, int followStyle) { Write(dataIn, offset, count, followStyle); }
        internal void c(bool value) { SetIpv6Set(value); }
        internal void c(int size) { AssignSendBufferSize(size); }
        internal object c() { return getSocket(); }
        internal string d() { return GetLocalHost(); }
        internal void d(int port) { AssignRemotePort(port); }
        internal void d(bool value) { AssignDebug(value); }
        internal void e(bool value) { setBlockingMode(value); }
        internal int e() { return GetRecvBufferSize(); }
        internal void e(int size) { AssignMaxChunkSize(size); }
        internal void f(int port) { AssignLocalPort(port); }
        internal void f(bool value) { AssignAcceptData(value); }
        internal void h() { PostReceive(); }
        internal void j() { ProcessData(); }
        internal bool k() { return GetDebug(); }
        internal int l() { return GetSendBufferSize(); }
        internal int o() { return GetLocalPort(); }
        internal bool p() { return isBlocking(); }
        internal bool q() { return IsConnected(); }
        internal bool r() { return GetIpv6Set(); }
        internal IRequestChannel t() { return getCallback(); }

        /// <summary>
        /// anObject holds the socket at queue time and aBoolean the blocking flag. aBoolean stays
        /// mutable so a can switch the worker to non-blocking behaviour.
        /// </summary>
        private class WorkObject
        {
            public object anObject = null;
            public bool aBoolean = false;
            public WorkObject(object anObject, bool aBoolean)
            {
                this.anObject = anObject;
                this.aBoolean = aBoolean;
            }
        }
    }
}
