/*
 * Acts as an HTTP client on top of ProtocolClient: it holds request settings such as URL parts,
 * headers, credentials, cookies and post data, builds the request header block in a0, sends it
 * through sendRequest or sendRequestWithBody, and parses the reply in the bq override. bq moves
 * the parser state in ob from the status line through the headers and body to done. n runs one
 * action as a loop. Each pass clears per-request state, rebuilds the authorization values, sends
 * the request, and retries when ((ibp41d4)this).u holds code 151 or 32000 and either a Location
 * header or an authentication challenge can be followed, up to MaxRedirects redirects. Response
 * bodies are framed by Content-Length or chunk sizes, may be inflated, and go to transferredData
 * or to a file depending on od. Only one action runs at a time: n requires currentAction to be
 * ActionIdle on entry and restores it in a finally block.
 */
using ibp41f = nsoftware.core.HttpCookieEntry;
using System;
using System.IO;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
  /// <summary>
  /// The fields hold two kinds of state: request settings that reset clears, and per-exchange
  /// parser state that ai and the loop in n clear before each attempt.
  /// </summary>
  internal class ibp41hu : ProtocolClient
  {
    /// <summary>
    /// ny and nz are HTTP version strings; nz is the default for httpVersion, and a0 only adds the
    /// Range and Connection: close headers when httpVersion equals nz.
    /// </summary>
    internal static string ny = "1.0";
    internal static string nz = "1.1";

    /// <summary>
    /// Scheme codes are compared against base.l for the server and be.k() for the proxy. a2 sets
    /// AuthProprietary when the caller supplies the Authorization value directly, so
    /// updateAuthorization leaves it alone.
    /// </summary>
    private const int AuthBasic = 0;
    private const int AuthDigest = 1;
    private const int AuthProprietary = 2;
    private const int AuthNone = 3;
    private const int AuthNtlm = 4;
    private const int AuthAny = 5;

    /// <summary>
    /// Action codes are passed to e and n. ActionIdle makes n call c1 instead of starting a
    /// request, and ActionReset runs bt.
    /// </summary>
    private const int ActionIdle = 0;
    private const int ActionGet = 1;
    private const int ActionPost = 2;
    private const int ActionHead = 3;
    private const int ActionReset = 4;
    private const int ActionPut = 5;
    private const int ActionDelete = 6;

    /// <summary>
    /// Parser states kept in ob and advanced by bq; readResponse stops reading once ob reaches
    /// StateDone, or StateBody for a HEAD request.
    /// </summary>
    private const int StateStatusLine = 0;
    private const int StateHeaders = 1;
    private const int StateBody = 2;
    private const int StateDone = 3;

    /// <summary>
    /// transferMode stays TransferUnknown until a length or transfer-encoding header arrives.
    /// Chunked bodies cycle ChunkSize, ChunkData, ChunkSize, and a zero size switches to
    /// TransferTrailer.
    /// </summary>
    private const int TransferUnknown = 0;
    private const int TransferContentLength = 1;
    private const int TransferChunkSize = 2;
    private const int TransferChunkData = 3;
    private const int TransferTrailer = 4;

    /// <summary>
    /// Values of od, chosen when the body starts: OutputBuffer appends to transferredData,
    /// OutputFile writes through a(line, 0, count, ...), and OutputNone drops the data.
    /// </summary>
    private const int OutputNone = 0;
    private const int OutputBuffer = 1;
    private const int OutputFile = 2;

    /// <summary>
    /// Codes handed to kc.b by applySystemProxy and prepareConnection.
    /// </summary>
    private const int FirewallNone = 0;
    private const int FirewallTunnel = 1;
    private const int FirewallSocks = 3;
    private const int FirewallHttp = 5;

    /// <summary>
    /// Passed to u() by prepareConnection, chosen first from the URL scheme and then possibly
    /// overridden by the proxy mode be.j().
    /// </summary>
    private const int SslOn = 1;
    private const int SslOff = 3;

    /// <summary>
    /// Compared with be.j(). With ProxySslTunnel, prepareConnection connects to the URL host itself
    /// and passes the proxy host, port and credentials to kc.
    /// </summary>
    private const int ProxySslOn = 1;
    private const int ProxySslOff = 2;
    private const int ProxySslTunnel = 3;

    /// <summary>
    /// Algorithm code passed to hashHex for the Digest cnonce and response values.
    /// </summary>
    private const int HashMd5 = 6;

    /// <summary>
    /// Non-idle only while n is running; a second call to n during that time throws error 143.
    /// </summary>
    private int currentAction = 0;
    protected internal int ob = 0;
    private int transferMode = 0;
    protected internal int od = 0;
    /// <summary>
    /// Bytes still expected in the current Content-Length body or the current chunk; bq decrements
    /// it as data is consumed.
    /// </summary>
    private int bytesRemaining = 0;
    /// <summary>
    /// Total raw body bytes received in this attempt. It is reported as progress and compared with
    /// transferredDataLimit.
    /// </summary>
    private long bytesReceived = 0;
    private bool keepAlive = false;
    /// <summary>
    /// Set when a challenge header is parsed, and by reset when base.l is AuthNtlm, so a0 leaves
    /// out Connection: close while an authentication handshake needs the same connection.
    /// </summary>
    private bool keepConnectionForAuth = false;
    /// <summary>
    /// Set by a "proxy-connection: close" response header; tryAuthenticate then calls j(false)
    /// before retrying proxy authentication.
    /// </summary>
    private bool proxyConnectionClose = false;
    private bool allowCompression = true;
    private bool useChunkedEncoding = false;
    private string url = "";
    private string urlScheme = "";
    private string urlServer = "";
    private string urlPath = "";
    private ibp41i6 urlEncoder = null;
    /// <summary>
    /// encodeUrl applies to addresses set by the caller and encodeRedirectLocation to Location
    /// values; parseUrl picks one of them through its redirect flag.
    /// </summary>
    private bool encodeUrl = false;
    private bool encodeRedirectLocation = false;
    /// <summary>
    /// When true, a 302 reply is treated like a 303: the retry becomes a GET with no body.
    /// </summary>
    private bool getOn302Redirect = false;
    /// <summary>
    /// 0 ignores Location headers, 1 follows any redirect, and 2 follows only redirects whose
    /// scheme matches the current one (see tryRedirect).
    /// </summary>
    private int followRedirects = 0;
    /// <summary>
    /// Caps redirects per action in n. For example, a 21st consecutive Location ends the loop with
    /// the pending error.
    /// </summary>
    private const int MaxRedirects = 20;
    /// <summary>
    /// A non-empty value marks the current response as a redirect to follow. While it is set,
    /// headers are not reported, the body is not stored, and transfer start and end events are
    /// skipped.
    /// </summary>
    private string redirectLocation = "";
    private string user = "";
    private string password = "";
    private string authorization = "";
    private string accept = "";
    private string acceptEncoding = "gzip, deflate";
    private string fromHeader = "";
    private string ifModifiedSince = "";
    private string referer = "";
    private string pragma = "";
    private string otherHeaders = "";
    private string statusLine = "";
    private string httpVersion = nz;
    private string userAgent = "HTTP/S Component - www.component.example";
    /// <summary>
    /// Authentication retries made in the current action. 0 marks the first request, which decides
    /// the empty-body NTLM leg and whether a Digest retry is allowed.
    /// </summary>
    private int authAttempts = 0;
    /// <summary>
    /// Last accepted server and proxy challenge values; empty means no challenge in the current
    /// response, since bq clears both at each status line.
    /// </summary>
    private string wwwAuthenticate = ibp41d4.hx;
    private string proxyAuthenticate = ibp41d4.hx;
    private string ntlmScheme = "NTLM";
    private string ntlmChallenge = ibp41d4.hx;
    /// <summary>
    /// When true, an NTLM authorization is built only after a www-authenticate challenge has been
    /// received.
    /// </summary>
    private bool authenticateAfterHeader = true;
    /// <summary>
    /// When true, the first NTLM request sends Content-Length: 0 and no body; the data follows on a
    /// later attempt.
    /// </summary>
    private bool postDataAfterNtlm = true;
    private string digestRealm = "";
    private string digestQop = "";
    private string digestNonce = "";
    private string digestOpaque = "";
    private string digestAlgorithm = "";
    /// <summary>
    /// A cnonce starting with "*" is kept across challenges and sent without the "*"; any other
    /// value is regenerated on each Digest challenge that carries a qop.
    /// </summary>
    private string digestCnonce = "";
    /// <summary>
    /// Incremented by buildDigestHeader for every header it builds, and reset to 0 whenever a new
    /// cnonce is generated.
    /// </summary>
    private int digestNonceCount = 0;
    private int urlPort = 80;
    private int defaultPort = 80;
    private string defaultScheme = "http";
    private byte[] postData = ibp41d4.b;
    private string range = "";
    private string contentType = "";
    private string returnedContentType = "";
    private string systemProxyScheme = "";
    private string httpMethod = "";
    private string requestMethod = "";
    /// <summary>
    /// Default cap on bytes stored in transferredData; the setter comment below covers the value 0.
    /// </summary>
    private long transferredDataLimit = 65536;
    /// <summary>
    /// Bytes of the most recent request header block built by a0.
    /// </summary>
    protected internal byte[] a9 = null;
    /// <summary>
    /// When non-null, receives a copy of every byte passed to bv; b(bool) creates or drops it.
    /// </summary>
    protected internal ByteBuffer pb = null;
    /// <summary>
    /// Cookie list shared by the getters, a0's Cookie header and the Set-Cookie handling; equal
    /// cookies are replaced in place.
    /// </summary>
    private j2cs.ibp41d cookies = new j2cs.ibp41d();
    /// <summary>
    /// Raw response headers, including trailer headers, each stored line followed by ibp41d4.l.
    /// </summary>
    private ByteBuffer responseHeaders = new ByteBuffer();
    private ByteBuffer transferredData = new ByteBuffer();
    protected internal ibp41h1 be = new ibp41h1();
    private IClientEvents events = null;
    /// <summary>
    /// -1 means no limit for both maxCookies and maxHeaders.
    /// </summary>
    private int maxCookies = -1;
    private int maxHeaders = -1;
    /// <summary>
    /// Name/value pairs of the current response headers, filled by h and cleared by readResponse
    /// and reset.
    /// </summary>
    protected internal j2cs.ibp41d bi = new j2cs.ibp41d();
    /// <summary>
    /// Decompression state created when a Content-Encoding header names gzip or deflate, and
    /// cleared by resetDecompression.
    /// </summary>
    private ibp41f9 inflater = null;
    private int compressionFormat = -1;
    private j2cs.ibp41l decompressedData = null;
    private byte[] inflateBuffer = ibp41d4.b;
    private bool gzipHeaderParsed = false;
    /// <summary>
    /// When true, the request line carries the full url, and no Host header is added.
    /// </summary>
    private bool absoluteUri = false;

    /// <summary>
    /// Events go to the owner only when it implements IClientEvents. The encoder is configured once
    /// here, and encodeUrlPart adjusts the '/' and '=' flags on each call. reset then sets the URL
    /// and credential defaults.
    /// </summary>
    public ibp41hu(object owner, object config) : base(owner, config)
    {
      if (owner is IClientEvents)
      {
        events = (IClientEvents) owner;
      }
      urlEncoder = new ibp41i6(null, config);
      urlEncoder.f(3);
      urlEncoder.a('&', true);
      base.p = 80;
      reset();
    }
    /// <summary>
    /// Turning keep-alive off closes a connection that is currently open (co() true) right away
    /// through c1.
    /// </summary>
    public void d(bool value)
    {
      keepAlive = value;
      if (!value && co())
      {
        c1();
      }
    }
    public bool bo()
    {
      return keepAlive;
    }
    /// <summary>
    /// Sets the URL and then runs a POST through e, so the request's failures propagate to the
    /// caller.
    /// </summary>
    public void a5(string address)
    {
      a4(address);
      e(ActionPost);
    }
    /// <summary>
    /// Linear search using the cookie's Equals method; returns the first matching index, or -1 when
    /// none match.
    /// </summary>
    public int a(ibp41f cookie)
    {
      int index = 0;
      while (index < cookies.c())
      {
        if (cookie.Equals(cookies.b(index)))
        {
          return index;
        }
        index++;
      }
      return -1;
    }
    /// <summary>
    /// Adds a cookie with empty expires, domain and path and no secure flag, or replaces an equal
    /// one in place. Unlike b(cookie), it ignores maxCookies and raises no event.
    /// </summary>
    public void g(string name, string value)
    {
      ibp41f cookie = new ibp41f(name, value, "", "", "", false);
      int index = this.a(cookie);
      if (index == -1)
      {
        cookies.a(cookie);
      }
      else
      {
        cookies.a(cookie, index);
      }
    }
    /// <summary>
    /// Loads the system proxy for a scheme into kc. If a scheme was applied earlier and the new one
    /// is empty, bt runs first. An empty host, a port of 0 or an unknown scheme gives FirewallNone.
    /// </summary>
    private void applySystemProxy(string scheme)
    {
      if (systemProxyScheme.Length != 0 && scheme.Length == 0)
        bt();
      systemProxyScheme = scheme;
      kc.a(getSystemProxyHost(scheme));
      kc.a(getSystemProxyPort(scheme));
      string host = kc.b();
      int port = kc.c();
      if (host.Length == 0 || port == 0)
      {
        kc.b(FirewallNone);
      }
      else
      {
        if (scheme.Equals("http"))
        {
          kc.b(FirewallHttp);
        }
        else if (scheme.Equals("https"))
        {
          kc.b(FirewallTunnel);
        }
        else if (scheme.Equals("socks"))
        {
          kc.b(FirewallSocks);
        }
        else
        {
          kc.b(FirewallNone);
        }
      }
    }
    /// <summary>
    /// Reads ibp41h1.b() as ';'-separated entries, and the first match wins. An entry with ':' but
    /// no '=' is a general "host:port" used for any scheme except socks. A "scheme=host:port" entry
    /// matches that scheme. For example, "http=p:8080;socks=s:1080" with scheme "socks" gives "s".
    /// </summary>
    private string getSystemProxyHost(string scheme)
    {
      if (!ibp41h1.c())
        return ibp41d4.hx;
      j2cs.ibp41r entries = new j2cs.ibp41r(ibp41h1.b(), ";");
      while (entries.c())
      {
        string entry = entries.b();
        int equalsIndex = entry.IndexOf("=");
        int colonIndex = entry.IndexOf(":");
        if (equalsIndex < 0 && colonIndex > -1 && !scheme.Equals("socks"))
        {
          return TextUtil.a(entry, 0, colonIndex);
        }
        else if (colonIndex > -1 && entry.StartsWith(scheme + "="))
        {
          return TextUtil.a(entry, equalsIndex + 1, colonIndex);
        }
      }
      return ibp41d4.hx;
    }
    /// <summary>
    /// Uses the same matching rules as getSystemProxyHost and parses the text after the first ':'
    /// as the port. For example, "http=p:8080" with scheme "http" gives 8080, and no match gives 0.
    /// </summary>
    private int getSystemProxyPort(string scheme)
    {
      if (!ibp41h1.c())
        return 0;
      j2cs.ibp41r entries = new j2cs.ibp41r(ibp41h1.b(), ";");
      while (entries.c())
      {
        string entry = entries.b();
        int equalsIndex = entry.IndexOf("=");
        int colonIndex = entry.IndexOf(":");
        if (colonIndex > -1 && ((equalsIndex < 0 && !scheme.Equals("socks")) || entry.StartsWith(scheme + "=")))
        {
          return int.Parse(TextUtil.a(entry, colonIndex + 1));
        }
      }
      return 0;
    }
    /// <summary>
    /// Applies the system proxy for the scheme. If kc.e() is 0 afterwards, the socks entry is tried
    /// instead. For http, the host and port are moved onto be and kc.b is reset to FirewallNone, so
    /// the request goes through be.
    /// </summary>
    public void a3(string scheme)
    {
      applySystemProxy(scheme);
      if (kc.e() == 0)
      {
        applySystemProxy("socks");
      }
      else if (scheme.Equals("http"))
      {
        be.a(kc.b());
        be.b(kc.c());
        kc.b(FirewallNone);
      }
    }
    /// <summary>
    /// Runs before each new connection. It checks the URL, chooses the target host and port, and
    /// chooses the SSL mode from the scheme and then from the proxy's be.j() mode. Without kt, only
    /// the http scheme is accepted.
    /// </summary>
    private void prepareConnection()
    {
      if (urlServer.Length == 0)
      {
        throw new LibraryException(152, "No server specified in URL.");
      }
      else if (!kt && !TextUtil.b(urlScheme, "http"))
      {
        throw new LibraryException(153, "Specified URLScheme is invalid.");
      }
      if (be.h())
      {
        a3(urlScheme);
      }
      // A configured proxy becomes the connection target unless it is tunnelling; in that case the
      // URL host is dialled and the proxy settings go to kc further down.
      if (be.d().Length > 0 && be.j() != ProxySslTunnel)
      {
        base.be(be.d());
        s(be.g());
      }
      else
      {
        base.be(urlServer);
        s(urlPort);
      }
      if (TextUtil.b(urlScheme, "http"))
      {
        u(SslOff);
      }
      else if (kt && TextUtil.b(urlScheme, "https"))
      {
        u(SslOn);
      }
      else
      {
        throw new LibraryException(153, "Specified URLScheme is invalid.");
      }
      // The proxy's SSL mode overrides the choice made from the URL scheme just above.
      if (be.d().Length > 0)
      {
        switch (be.j())
        {
          case ProxySslOn:
            u(SslOn);
            break;
          case ProxySslOff:
            u(SslOff);
            break;
          case ProxySslTunnel:
            kc.b(FirewallTunnel);
            kc.a(be.d());
            kc.a(be.g());
            kc.d(be.e());
            kc.b(be.i());
            break;
        }
      }
    }
    /// <summary>
    /// Clearing base.d makes readResponse wait for a new status line. A new connection is prepared
    /// and opened only when co() reports none is open.
    /// </summary>
    private void connectIfNeeded()
    {
      base.d = null;
      if (!co())
      {
        prepareConnection();
        proxyConnectionClose = false;
        ca();
      }
    }
    /// <summary>
    /// Builds the request header block in this order: request line, Host, credentials, optional
    /// headers, cookies, body headers, the subclass hook b, otherHeaders, and a final empty line.
    /// The text is converted by t.a, and requestMethod keeps the method for Digest hashing.
    /// </summary>
    public byte[] a0(string method)
    {
      requestMethod = method;
      j2cs.ibp41a request = new j2cs.ibp41a(method + " ");
      // The default port depends on cs(): 80 for SslOff, otherwise 443. So https on port 8443
      // yields "Host: server:8443", while https on 443 yields "Host: server".
      bool isDefaultPort = cs() == SslOff ? urlPort == 80 : urlPort == 443;
      if (be.d().Length > 0)
      {
        request.a(urlScheme + "://" + urlServer);
        if (!isDefaultPort)
        {
          request.a(":" + urlPort);
        }
      }
      // Only the first five characters of otherHeaders are checked, so a Host line placed later in
      // otherHeaders does not stop the automatic Host header.
      string headerStart = otherHeaders.Length > 4 ? TextUtil.a(otherHeaders, 0, 5) : "";
      bool hasHostHeader = TextUtil.b(headerStart, "host:");
      request.a((absoluteUri ? url : urlPath) + " HTTP/" + httpVersion + ibp41d4.hz);
      if (!hasHostHeader && !absoluteUri)
      {
        request.a("Host: " + urlServer + (isDefaultPort ? "" : ":" + urlPort) + ibp41d4.hz);
      }
      if (authorization.Length > 0)
      {
        request.a("Authorization: " + authorization + ibp41d4.hz);
      }
      if (be.f().Length > 0)
      {
        request.a("Proxy-Authorization: " + be.f() + ibp41d4.hz);
      }
      if (accept.Length > 0)
      {
        request.a("Accept: " + accept + ibp41d4.hz);
      }
      if (allowCompression && acceptEncoding.Length > 0)
      {
        request.a("Accept-Encoding: " + acceptEncoding + ibp41d4.hz);
      }
      if (fromHeader.Length > 0)
      {
        request.a("From: " + fromHeader + ibp41d4.hz);
      }
      if (userAgent.Length > 0)
      {
        request.a("User-Agent: " + userAgent + ibp41d4.hz);
      }
      if (ifModifiedSince.Length > 0)
      {
        request.a("If-Modified-Since: " + ifModifiedSince + ibp41d4.hz);
      }
      if (referer.Length > 0)
      {
        request.a("Referer: " + referer + ibp41d4.hz);
      }
      if (pragma.Length > 0)
      {
        request.a("Pragma: " + pragma + ibp41d4.hz);
      }
      // Range and Connection: close are added only for version nz. Connection: close is also left
      // out while an authentication handshake is pending or a proxy is set.
      if (httpVersion.Equals(nz))
      {
        if (range.Length > 0)
        {
          request.a("Range: bytes=" + range + ibp41d4.hz);
        }
        if (!keepAlive && !keepConnectionForAuth && be.d().Length == 0)
        {
          request.a("Connection: close" + ibp41d4.hz);
        }
      }
      string cookieHeader = "";
      // Each cookie whose Matches(urlServer, urlPath) is true is added, joined with "; " into a
      // single Cookie header.
      for (int index = 0; index < cookies.c(); index++)
      {
        if (l(index).Matches(urlServer, urlPath))
        {
          cookieHeader += (cookieHeader.Length > 0 ? "; " : "") + l(index).ToString();
        }
      }
      if (cookieHeader.Length > 0)
      {
        request.a("Cookie: " + cookieHeader + ibp41d4.hz);
      }
      // A body is declared when post data is present, when the upload stream nw is set, or for any
      // POST or PUT, even an empty one.
      bool hasBody = (postData != null && postData.Length > 0) || nw != null || currentAction == ActionPost || currentAction == ActionPut;
      if (hasBody)
      {
        // The first NTLM leg declares an empty body and no Content-Type, matching
        // sendRequestWithBody, which skips the upload in the same case.
        if (postDataAfterNtlm && base.l == AuthNtlm && authAttempts == 0)
        {
          request.a("Content-Length: 0" + ibp41d4.hz);
        }
        else
        {
          if (contentType.Length > 0)
          {
            request.a("Content-Type: " + contentType + ibp41d4.hz);
          }
          if (useChunkedEncoding)
          {
            request.a("Transfer-Encoding: chunked" + ibp41d4.hz);
          }
          else
          {
            // The declared length is postData plus b6(), the same total sendRequestWithBody later
            // sets as the upload size.
            long length = postData.Length + b6();
            request.a("Content-Length: " + length + ibp41d4.hz);
          }
        }
      }
      // Subclass hook runs after the standard headers; otherHeaders is appended raw after it.
      b(request);
      if (otherHeaders.Length > 0)
      {
        request.a(otherHeaders);
      }
      request.a(ibp41d4.hz);
      return ((ibp41d4) this).t.a(request.b());
    }
    /// <summary>
    /// Empty by default; subclasses override it to append headers to the request being built.
    /// </summary>
    protected internal virtual void b(j2cs.ibp41a request)
    {
    }
    /// <summary>
    /// Sends a body-less request. readResponse runs in finally, so even when sending throws, the
    /// reply is read and the transfer-end handling happens.
    /// </summary>
    private void sendRequest(string method)
    {
      connectIfNeeded();
      a9 = a0(method);
      try
      {
        b(a9, 1);
      }
      finally
      {
        readResponse();
      }
    }
    /// <summary>
    /// Sends the header block, then the body from postData followed by either the nw stream or the
    /// file named by nx, and reads the reply in finally.
    /// </summary>
    private void sendRequestWithBody(string method)
    {
      connectIfNeeded();
      a9 = a0(method);
      try
      {
        b(a9, 1);
        // On the first NTLM leg nothing is uploaded, since a0 declared Content-Length: 0.
        if (!(postDataAfterNtlm && base.l == AuthNtlm && authAttempts <= 0))
        {
          long extraLength = b6();
          long totalLength = extraLength + postData.Length;
          if (totalLength != 0)
          {
            // The total size is stored in base.n[0].po so that upload progress (co with direction
            // 0) can compute percentages.
            base.n[0].po = totalLength;
            base.m = 0;
            // Upload start (bu(0)) and end (bw(0)) events are raised only when the exchange is not
            // a redirect.
            if (redirectLocation.Length == 0)
            {
              bu(0);
            }
            if (postData.Length > 0)
            {
              j2cs.ibp41g postStream = null;
              try
              {
                postStream = new j2cs.ibp41g(postData);
                uploadStream(postStream);
              }
              catch (IOException ex)
              {
                throw new LibraryException(ex, 151, "Cannot upload PostData: " + LibraryException.c(ex));
              }
              finally
              {
                try
                {
                  if (postStream != null)
                  {
                    postStream.cl();
                  }
                }
                catch (IOException)
                {
                }
              }
            }
            // nw takes precedence: the file named by nx is uploaded only when no upload stream is
            // set.
            if (nw != null)
            {
              try
              {
                uploadStream(nw);
              }
              catch (IOException ex)
              {
                throw new LibraryException(ex, 151, "Cannot upload UploadStream: " + LibraryException.c(ex));
              }
            }
            else if (nx != null && nx.Length > 0)
            {
              j2cs.ibp41e fileStream = null;
              try
              {
                fileStream = new j2cs.ibp41e(nx);
                uploadStream(fileStream);
              }
              catch (IOException ex)
              {
                throw new LibraryException(ex, 151, "Cannot upload AttachedFile: " + LibraryException.c(ex));
              }
              finally
              {
                try
                {
                  if (fileStream != null)
                  {
                    fileStream.cl();
                  }
                }
                catch (IOException)
                {
                }
              }
            }
            // A zero-size chunk line ends a chunked upload.
            if (useChunkedEncoding)
            {
              e("0" + ibp41d4.hz, 1);
            }
            if (redirectLocation.Length == 0)
            {
              bw(0);
            }
          }
        }
      }
      finally
      {
        readResponse();
      }
    }
    /// <summary>
    /// Copies the source in blocks of up to 8192 bytes until cb returns 0 or less. In chunked mode
    /// each block is framed by a size line from TextUtil.a(count) and a trailing ibp41d4.l.
    /// </summary>
    private void uploadStream(j2cs.StreamConnection source)
    {
      int count = 0;
      byte[] buffer = new byte[8192];
      while ((count = source.cb(buffer, 0, buffer.Length)) > 0)
      {
        if (useChunkedEncoding)
        {
          e(TextUtil.a(count) + ibp41d4.hz, 1);
        }
        a(buffer, 0, count, 2);
        if (useChunkedEncoding)
        {
          b(ibp41d4.l, 1);
        }
      }
    }
    /// <summary>
    /// Returns the second whitespace-separated token, for example "404" from "HTTP/1.1 404 Not
    /// Found". Any failure, including a null line, becomes error 151 with the line quoted when
    /// present.
    /// </summary>
    protected internal string ay(string line)
    {
      try
      {
        j2cs.ibp41r tokens = new j2cs.ibp41r(line);
        tokens.b();
        return tokens.b();
      }
      catch (Exception)
      {
        string message = "Http protocol error. Cannot parse status line";
        if (line != null)
        {
          message = message + " \"" + line + "\"";
        }
        message += ".";
        throw new LibraryException(151, message);
      }
    }
    /// <summary>
    /// Returns the text after the status code, for example "Not Found" from "HTTP/1.1 404 Not
    /// Found". It locates the code by its first occurrence in the line, and any failure yields
    /// ibp41d4.hx.
    /// </summary>
    protected internal string a8(string line)
    {
      try
      {
        j2cs.ibp41r tokens = new j2cs.ibp41r(line);
        tokens.b();
        string code = tokens.b();
        return TextUtil.a(line, line.IndexOf(code) + code.Length + 1);
      }
      catch (Exception)
      {
        return ibp41d4.hx;
      }
    }
    /// <summary>
    /// Calls b3 until base.d holds a status line that is not 1xx, so interim 100-style replies are
    /// skipped. It then calls c5 while connected until the body is done (for HEAD, once the headers
    /// end), calls c5 once more, and checks the status. b4 and the download-end event follow unless
    /// a redirect is pending.
    /// </summary>
    private void readResponse()
    {
      try
      {
        bi.Clear();
        while (base.d == null || ay(base.d).StartsWith("1"))
        {
          b3();
        }
        while (co())
        {
          if (ob == StateDone || (currentAction == ActionHead && ob == StateBody))
          {
            break;
          }
          c5();
        }
        c5();
        checkResponseStatus();
      }
      finally
      {
        if (redirectLocation.Length == 0)
        {
          b4();
        }
      }
      if (redirectLocation.Length == 0)
      {
        bw(1);
      }
    }
    /// <summary>
    /// Throws for unusable replies in this order: a challenge when authentication is off, a Range
    /// request answered without 206, then any non-2xx status. n treats the resulting 151 as a
    /// chance to redirect or authenticate.
    /// </summary>
    private void checkResponseStatus()
    {
      string status = ay(statusLine);
      if (wwwAuthenticate.Length > 0 && base.l == AuthNone)
      {
        throw new LibraryException(160, "Server requires authentication and AuthScheme was set to authNone.");
      }
      else if (proxyAuthenticate.Length > 0 && be.k() == AuthNone)
      {
        throw new LibraryException(160, "Server requires proxy authentication and proxy AuthScheme was set to authNone.");
      }
      else if (range.Length > 0 && !status.Equals("206"))
      {
        string message = "Range operation is not supported by server. Set range to empty to retrieve the entire page.";
        throw new LibraryException(155, message);
      }
      else if (!status.StartsWith("2"))
      {
        // 304 and 305 replies to GET or HEAD clear any Location, so they are never followed as
        // redirects.
        if ((currentAction == ActionGet || currentAction == ActionHead) && (status.Equals("304") || status.Equals("305")))
        {
          redirectLocation = "";
        }
        // A 303, or a 302 with getOn302Redirect, turns the next attempt into a GET with no post
        // data. The upload stream is closed only when base.z is set, and is dropped either way.
        if (status.Equals("303") || (status.Equals("302") && getOn302Redirect))
        {
          currentAction = ActionGet;
          postData = ibp41d4.b;
          if (base.z && nw != null)
          {
            try
            {
              nw.cl();
            }
            catch (IOException)
            {
            }
          }
          nw = null;
        }
        // The message quotes the status line after its first space, for example "HTTP protocol
        // error. 404 Not Found.".
        string message = "HTTP protocol error. " + TextUtil.a(statusLine, statusLine.IndexOf(' ') + 1) + ".";
        throw new LibraryException(151, message);
      }
    }
    /// <summary>
    /// Parses Content-Length values in base 10 and chunk sizes in base 16. For example, "1a" with
    /// radix 16 gives 26. Negative or unparsable text throws error 151 naming the value.
    /// </summary>
    private int parseNonNegative(string text, int radix)
    {
      int value;
      try
      {
        value = radix != 10 ? System.Convert.ToInt32(text, radix) : int.Parse(text);
        if (value >= 0)
        {
          return value;
        }
      }
      catch (Exception)
      {
      }
      string message = "HTTP protocol error. Value " + text + " not valid.";
      throw new LibraryException(151, message);
    }
    /// <summary>
    /// Extracts a parameter value from a challenge. For `Digest realm="r", nonce="n1"`, name
    /// "realm" starts after `realm="` with quotes at 1; the closing quote drops it to 0, the comma
    /// ends the value, and the quote before it is trimmed, giving "r". A missing name yields
    /// ibp41d4.hx.
    /// </summary>
    internal static string a(string header, string name)
    {
      int start = 0;
      int end = -1;
      int quotes = 0;
      start = header.IndexOf(name + "=");
      if (start == -1)
        return ibp41d4.hx;
      start += name.Length + 1;
      // A leading quote is skipped and counted, so commas are ignored until the matching quote has
      // been seen.
      if (header[start] == '"')
        start += ++quotes;
      int position = start;
      while (end == -1 && position < header.Length)
      {
        switch (header[position])
        {
          case ',':
            if (quotes == 0)
              end = position;
            if (end > 0 && header[end - 1] == '"')
              end--;
            break;
          case '"':
            quotes--;
            break;
        }
        position++;
      }
      // With no terminating comma the value runs to the end of the header, minus a trailing quote.
      // So "nonce" in the example gives "n1".
      if (end == -1)
      {
        end = header.Length;
        if (end > start && header[end - 1] == '"')
          end--;
      }
      return TextUtil.a(header, start, end);
    }
    /// <summary>
    /// Records a challenge the caller has accepted and marks the connection as needed for the
    /// handshake. An NTLM or Negotiate challenge stores the scheme and optional token. Any other
    /// challenge is read as Digest parameters.
    /// </summary>
    private void parseAuthenticateHeader(string header)
    {
      if (header.Length == 0)
      {
        return;
      }
      keepConnectionForAuth = true;
      string lower = header.ToLower();
      if (lower.StartsWith("ntlm") || lower.StartsWith("negotiate"))
      {
        j2cs.ibp41r tokens = new j2cs.ibp41r(header);
        ntlmScheme = tokens.b();
        if (tokens.c())
        {
          ntlmChallenge = tokens.b();
        }
        else
        {
          ntlmChallenge = ibp41d4.hx;
        }
      }
      else
      {
        // A missing algorithm defaults to "MD5". Of the qop options listed, the first that is
        // "auth" or "auth-int" is kept, otherwise qop becomes empty.
        digestQop = ibp41hu.a(header, "qop");
        digestAlgorithm = ibp41hu.a(header, "algorithm");
        if (digestAlgorithm.Length == 0)
          digestAlgorithm = "MD5";
        digestRealm = ibp41hu.a(header, "realm");
        digestNonce = ibp41hu.a(header, "nonce");
        digestOpaque = ibp41hu.a(header, "opaque");
        if (digestQop.Length > 0)
        {
          string[] options = TextUtil.a(digestQop, ",", true);
          digestQop = "";
          for (int index = 0; index < options.Length; index++)
          {
            if (options[index].Equals("auth") || options[index].Equals("auth-int"))
            {
              digestQop = options[index];
              break;
            }
          }
        }
        // A new cnonce is produced by hashing the challenge fields with j2cs.ibp41o.a(), and the
        // nonce count restarts, unless the caller fixed the cnonce with a leading "*".
        if (digestQop.Length > 0 && !digestCnonce.StartsWith("*"))
        {
          digestCnonce = hashHex(HashMd5, digestQop + digestAlgorithm + digestRealm + digestNonce + digestOpaque + j2cs.ibp41o.a());
          digestNonceCount = 0;
        }
      }
    }
    /// <summary>
    /// Called for each received line or block. StateStatusLine parses the status. StateHeaders
    /// handles one header per call until the empty line. StateBody handles chunk size lines,
    /// trailers or data, depending on transferMode.
    /// </summary>
    public override void bq(byte[] line, bool complete)
    {
      switch (ob)
      {
        case StateStatusLine:
          // Each new status line clears the expected download size and both challenges, so
          // challenges from a previous response cannot trigger a retry.
          base.n[1].po = 0;
          wwwAuthenticate = ibp41d4.hx;
          proxyAuthenticate = ibp41d4.hx;
          base.bq(line, complete);
          ob = StateHeaders;
          statusLine = base.d;
          responseHeaders.c();
          try
          {
            // The status event gets the configured httpVersion from bv(), not the version in the
            // reply. A bad code is passed to this.d instead of being thrown, so the reply is still
            // read.
            this.a(bv(), int.Parse(ay(statusLine)), a8(statusLine));
          }
          catch (FormatException)
          {
            string message = "Http protocol error. Cannot parse reponse code in \"" + statusLine + "\".";
            this.d(new LibraryException(151, message));
          }
          catch (LibraryException ex)
          {
            this.d(ex);
          }
          if (((ibp41d4) this).u != null)
          {
            this.g(((ibp41d4) this).u);
          }
          q(true);
          break;
        case StateHeaders:
          // Each header line is kept raw in responseHeaders, split into name and value, reported
          // through h unless redirecting, and then dispatched on its lowercased name prefix.
          if (line.Length > 0)
          {
            ByteBuffer headerBuffer = responseHeaders.c(line);
            headerBuffer.e(ibp41d4.l);
            string header = TextUtil.a(line);
            string name = ibp41do.b(header);
            string value = ibp41do.a(header);
            if (redirectLocation.Length == 0)
            {
              h(name, value);
            }
            name = name.ToLower();
            // Location is recorded only when redirects are enabled and the status starts with 3,
            // so a Location on a 201 reply is ignored.
            if (name.StartsWith("location") && followRedirects != 0)
            {
              try
              {
                if (ay(statusLine).StartsWith("3"))
                {
                  redirectLocation = value;
                }
              }
              catch (LibraryException)
              {
              }
            }
            else if (name.StartsWith("proxy-connection"))
            {
              if (TextUtil.b(value, "close"))
              {
                proxyConnectionClose = true;
              }
            }
            else if (name.StartsWith("www-authenticate"))
            {
              // A challenge is kept only if it names a scheme allowed by base.l. For example, with
              // AuthDigest a "Basic realm=..." header is ignored. With several accepted headers
              // the last one wins.
              string challenge = value.ToLower();
              if ((base.l == AuthAny || base.l == AuthBasic) && (challenge.IndexOf("basic") > -1))
              {
                wwwAuthenticate = value;
                parseAuthenticateHeader(wwwAuthenticate);
              }
              else if ((base.l == AuthAny || base.l == AuthDigest) && (challenge.IndexOf("digest") > -1))
              {
                wwwAuthenticate = value;
                parseAuthenticateHeader(wwwAuthenticate);
              }
              else if ((base.l == AuthAny || base.l == AuthNtlm) && (challenge.IndexOf("ntlm") > -1 || challenge.IndexOf("negotiate") > -1))
              {
                wwwAuthenticate = value;
                parseAuthenticateHeader(wwwAuthenticate);
              }
            }
            else if (name.StartsWith("proxy-authenticate"))
            {
              // Same selection as for the server, but driven by the proxy's scheme be.k() and
              // stored in proxyAuthenticate.
              int proxyScheme = be.k();
              string challenge = value.ToLower();
              if ((proxyScheme == AuthAny || proxyScheme == AuthBasic) && (challenge.IndexOf("basic") > -1))
              {
                proxyAuthenticate = value;
                parseAuthenticateHeader(proxyAuthenticate);
              }
              else if ((proxyScheme == AuthAny || proxyScheme == AuthDigest) && (challenge.IndexOf("digest") > -1))
              {
                proxyAuthenticate = value;
                parseAuthenticateHeader(proxyAuthenticate);
              }
              else if ((proxyScheme == AuthAny || proxyScheme == AuthNtlm) && (challenge.IndexOf("ntlm") > -1 || challenge.IndexOf("negotiate") > -1))
              {
                proxyAuthenticate = value;
                parseAuthenticateHeader(proxyAuthenticate);
              }
            }
            else if (allowCompression && name.StartsWith("content-encoding"))
            {
              if (value.IndexOf("gzip") > -1)
              {
                compressionFormat = ibp41fy.c;
              }
              else if (value.IndexOf("deflate") > -1)
              {
                compressionFormat = ibp41fy.pw;
              }
              if (compressionFormat != -1)
              {
                inflater = new ibp41f9();
                decompressedData = new j2cs.ibp41l();
                inflateBuffer = new byte[65536];
                gzipHeaderParsed = false;
              }
            }
            else if (name.StartsWith("content-length") && transferMode == TransferUnknown)
            {
              try
              {
                bytesRemaining = parseNonNegative(value.Trim(), 10);
                base.n[1].po = bytesRemaining;
                transferMode = TransferContentLength;
              }
              catch (LibraryException ex)
              {
                this.g(ex);
                try
                {
                  j(false);
                }
                catch (LibraryException)
                {
                }
                this.d(ex);
              }
            }
            else if (name.StartsWith("transfer-encoding"))
            {
              transferMode = TransferChunkSize;
            }
            else if (allowCompression && name.StartsWith("content-type"))
            {
              returnedContentType = value;
            }
            else if (name.StartsWith("set-cookie"))
            {
              ibp41f cookie = ibp41f.a(value);
              if (cookie != null)
              {
                if (cookie.f().Length == 0)
                {
                  cookie = new ibp41f(cookie.e(), cookie.a(), cookie.b(), urlServer, cookie.c(), cookie.d());
                }
                b(cookie);
              }
            }
          }
          else
          {
            // The empty line ends a header block. After a 1xx interim response the parser goes
            // back to waiting for the next status line instead of reading a body.
            try
            {
              if (base.d == null || ay(base.d).StartsWith("1"))
              {
                ob = StateStatusLine;
                transferMode = TransferUnknown;
                break;
              }
            }
            catch (LibraryException ex)
            {
              this.g(ex);
            }
            // A Content-Length of 0 finishes the response at once, with no body read.
            if (transferMode == TransferContentLength && bytesRemaining == 0)
            {
              ob = StateDone;
              setReadMode(ibp41d4.b, 0);
            }
            else
            {
              // The body starts. Unless redirecting, a file target (b9()) is used only for 200 or
              // 206, or for any status when a Range was requested; otherwise the data goes to the
              // buffer.
              ob = StateBody;
              if (redirectLocation.Length == 0)
              {
                bool writeToFile = b9();
                bool successStatus;
                switch (int.Parse(ay(statusLine)))
                {
                  case 200:
                  case 206:
                    successStatus = true;
                    break;
                  default:
                    successStatus = range.Length != 0;
                    break;
                }
                if (!successStatus)
                {
                  writeToFile = false;
                }
                if (writeToFile)
                {
                  od = OutputFile;
                  if (!(base.g.Length == 0))
                  {
                    try
                    {
                      ((ProtocolClient) this).b(0L);
                    }
                    catch (LibraryException ex)
                    {
                      this.d(ex);
                      this.g(ex);
                    }
                  }
                }
                else
                {
                  od = OutputBuffer;
                }
                bu(1);
              }
              // Non-chunked bodies are read in fixed blocks: the remaining length when it is below
              // cb(), otherwise cb(). Chunked bodies stay in line mode to read the first size
              // line.
              if (transferMode != TransferChunkSize)
              {
                if ((transferMode == TransferContentLength && bytesRemaining < cb()))
                {
                  setReadMode(ibp41d4.b, bytesRemaining);
                }
                else
                {
                  setReadMode(ibp41d4.b, cb());
                }
              }
            }
          }
          break;
        case StateBody:
          // A chunk size line in hex, for example "1F4" for 500 bytes. Size 0 moves to the
          // trailer; otherwise exactly that many bytes are read next. The empty line after each
          // chunk's data arrives here with length 0 and is skipped.
          if (transferMode == TransferChunkSize && complete)
          {
            if (line.Length > 0)
            {
              try
              {
                bytesRemaining = parseNonNegative(TextUtil.a(line).Trim(), 16);
                if (bytesRemaining == 0)
                {
                  transferMode = TransferTrailer;
                }
                else
                {
                  transferMode = TransferChunkData;
                  setReadMode(ibp41d4.b, bytesRemaining);
                }
              }
              catch (LibraryException ex)
              {
                try
                {
                  // A bad chunk size closes the connection through a(false, false) and is passed
                  // to this.d.
                  a(false, false);
                }
                catch (LibraryException)
                {
                }
                this.d(ex);
              }
            }
          }
          else if (transferMode == TransferTrailer)
          {
            // Trailer headers are stored and reported like normal headers, and the empty line ends
            // the response.
            if (line.Length > 0)
            {
              ByteBuffer headerBuffer = responseHeaders.c(line);
              headerBuffer.e(ibp41d4.l);
              string header = TextUtil.a(line);
              string name = ibp41do.b(header);
              string value = ibp41do.a(header);
              if (redirectLocation.Length == 0)
              {
                h(name, value);
              }
            }
            else
            {
              ob = StateDone;
            }
          }
          else
          {
            if (redirectLocation.Length == 0)
            {
              // Framed modes clip the block to bytesRemaining. received keeps the raw count before
              // inflation and is used for progress, while count becomes the stored length.
              int count = line.Length;
              if (transferMode == TransferChunkData || transferMode == TransferContentLength)
              {
                count = Math.Min(count, bytesRemaining);
                bytesRemaining -= count;
              }
              int received = count;
              if (inflater != null)
              {
                int offset = 0;
                // The gzip member header is skipped once, on the first block: magic bytes 31 and
                // 139, method 8, a flag byte, a 4-byte time, and the extra-flags and OS bytes.
                // Then come the optional extra field with its two-byte little-endian length,
                // zero-terminated name and comment, and a 2-byte header CRC. The whole header must
                // lie within that first block.
                if (compressionFormat == ibp41fy.c && !gzipHeaderParsed)
                {
                  if (!(line[offset++] == 31 && line[offset++] == 139 && line[offset++] == 8))
                  {
                    throw new LibraryException(102, "The GZIP header is invalid.");
                  }
                  int flags = line[offset++];
                  if ((flags & 208) != 0)
                  {
                    throw new LibraryException(102, "The GZIP header is invalid.");
                  }
                  offset += 4;
                  offset++;
                  offset++;
                  if ((flags & 4) != 0)
                  {
                    int extraLength = line[offset++];
                    extraLength += line[offset++] << 8;
                    offset += extraLength;
                  }
                  if ((flags & 8) != 0)
                  {
                    while (line[offset++] != 0)
                    {
                    }
                  }
                  if ((flags & 16) != 0)
                  {
                    while (line[offset++] != 0)
                    {
                    }
                  }
                  if ((flags & 2) != 0)
                  {
                    offset++;
                    offset++;
                  }
                  gzipHeaderParsed = true;
                }
                // The remaining bytes are fed to the inflater and drained into decompressedData
                // while inflater.e() is positive. The block is then replaced by the decompressed
                // bytes, and the collector is emptied for the next block.
                inflater.a(line, offset, count - offset);
                int inflated = 0;
                do
                {
                  inflated = inflater.b(inflateBuffer, 0, inflateBuffer.Length);
                  decompressedData.cj(inflateBuffer, 0, inflated);
                }
                while (inflater.e() > 0);
                line = decompressedData.a();
                count = line.Length;
                decompressedData.d();
              }
              if (od == OutputBuffer)
              {
                // With a positive limit, storage stops at transferredDataLimit. For example, a
                // limit of 65536 with 65000 already received keeps 536 of a 1000-byte block.
                // Progress still reports every block.
                if (transferredDataLimit > 0)
                {
                  count = Math.Min(count, (int) (transferredDataLimit - bytesReceived));
                }
                bytesReceived += received;
                if (count > 0)
                {
                  transferredData.b(line, 0, count);
                }
                co(1, bytesReceived, line);
              }
              else if (od == OutputFile)
              {
                // A failed file write switches od to OutputNone, so later blocks are dropped while
                // the error is reported.
                try
                {
                  a(line, 0, count, ibp41d4.b);
                  bytesReceived += received;
                  co(1, bytesReceived, ibp41d4.b);
                }
                catch (LibraryException ex)
                {
                  od = OutputNone;
                  this.d(ex);
                  this.g(ex);
                }
              }
            }
            switch (transferMode)
            {
              // When a chunk is finished, the reader returns to line mode for the next size line;
              // otherwise the last read shrinks to the bytes left in the chunk.
              case TransferChunkData:
                if (bytesRemaining == 0)
                {
                  transferMode = TransferChunkSize;
                  setReadMode(ibp41d4.l, 0);
                }
                else if (bytesRemaining < cb())
                {
                  setReadMode(ibp41d4.b, bytesRemaining);
                }
                break;
              case TransferContentLength:
                // When the Content-Length body is fully consumed the response is done; otherwise
                // the next read is no larger than what remains.
                if (bytesRemaining == 0)
                {
                  ob = StateDone;
                  setReadMode(ibp41d4.l, 0);
                }
                else if (bytesRemaining < cb())
                {
                  setReadMode(ibp41d4.b, bytesRemaining);
                }
                // For a redirect the body is not counted above, so bytesRemaining still holds the
                // full length; parsing ends once bytesReceived plus this block's length reaches
                // it.
                if (redirectLocation.Length > 0 && bytesReceived + line.Length >= bytesRemaining)
                {
                  ob = StateDone;
                }
                break;
            }
          }
          break;
      }
    }
    /// <summary>
    /// Changes the reader kb between kb.a(false) and kb.a(true). The flag passed to kb.b is true
    /// only for the ibp41d4.l terminator.
    /// </summary>
    private void setReadMode(byte[] terminator, int length)
    {
      kb.a(false);
      kb.b(terminator);
      kb.b(terminator == ibp41d4.l);
      kb.e(length);
      kb.a(true);
    }
    /// <summary>
    /// Virtual reset used by ActionReset and by applySystemProxy when the proxy scheme is cleared.
    /// </summary>
    protected internal virtual void bt()
    {
      reset();
    }
    /// <summary>
    /// Clears the Digest state so that a new URL or reset starts without a stale nonce, realm or
    /// count.
    /// </summary>
    internal void bj()
    {
      digestRealm = "";
      digestQop = "";
      digestAlgorithm = "md5";
      digestNonce = "";
      digestCnonce = "";
      digestNonceCount = 0;
      digestOpaque = "";
    }
    /// <summary>
    /// Restores the URL, header, credential, cookie and proxy-credential defaults. Settings such as
    /// keepAlive, followRedirects, userAgent and httpVersion keep their values.
    /// </summary>
    private void reset()
    {
      urlPort = defaultPort;
      urlScheme = defaultScheme;
      postData = ibp41d4.b;
      url = urlServer = urlPath = contentType = returnedContentType = accept = fromHeader = ifModifiedSince = referer = pragma = otherHeaders = statusLine = nx = base.g = httpMethod = redirectLocation = range = requestMethod = "";
      bj();
      // Under NTLM the connection is treated as mid-handshake from the start, so the first request
      // does not send Connection: close.
      keepConnectionForAuth = base.l == AuthNtlm;
      ntlmChallenge = wwwAuthenticate = proxyAuthenticate = "";
      authAttempts = 0;
      // be.d and be.b are the setters cw uses for ProxyUser and ProxyPassword, so the proxy
      // credentials are cleared together with be.nh.
      be.d("");
      be.b("");
      be.nh = "";
      user = password = authorization = ibp41d4.hx;
      cookies.Clear();
      bi.Clear();
      resetDecompression();
    }
    /// <summary>
    /// Runs before each attempt and after each action, so one response's Content-Encoding never
    /// inflates the next response.
    /// </summary>
    private void resetDecompression()
    {
      inflater = null;
      compressionFormat = -1;
      decompressedData = null;
      inflateBuffer = ibp41d4.b;
      gzipHeaderParsed = false;
    }
    /// <summary>
    /// Per-attempt reset of the byte counters, transfer mode and output target. It also empties the
    /// captured request bytes, so pb holds only the latest attempt.
    /// </summary>
    internal void ai()
    {
      base.ai();
      g(ibp41d4.l);
      base.m(true);
      bytesRemaining = 0;
      bytesReceived = 0;
      transferMode = TransferUnknown;
      od = OutputNone;
      if (pb != null)
      {
        pb.c();
      }
    }
    /// <summary>
    /// Decides whether to follow redirectLocation. Mode 1 always allows it. Mode 2 parses the
    /// Location against the current URL parts and allows it only when the scheme matches; for
    /// example, http to https is refused. The owner can then veto through bn.
    /// </summary>
    private bool tryRedirect()
    {
      if (redirectLocation.Length != 0)
      {
        bool allowed = false;
        switch (followRedirects)
        {
          case 1:
            allowed = true;
            break;
          case 2:
            {
              string[] scheme = new string[] { urlScheme };
              string[] server = new string[] { urlServer };
              int[] port = new int[] { urlPort };
              string[] path = new string[] { urlPath };
              string[] userName = new string[] { user };
              string[] pass = new string[] { password };
              parseUrl(redirectLocation, scheme, server, path, userName, pass, port, true);
              allowed = TextUtil.b(urlScheme, scheme[0]);
              break;
            }
        }
        if (allowed)
        {
          bool[] accept = new bool[] { true };
          bn(redirectLocation, accept);
          // On acceptance the pending error is cleared with d(null) and the URL is switched in
          // redirect mode, so relative paths resolve against the current one.
          if (accept[0])
          {
            ((ibp41d4) this).d(null);
            setUrl(redirectLocation, true);
          }
          return accept[0];
        }
      }
      return false;
    }
    /// <summary>
    /// Prepares a retry after a challenge, looking at the server challenge first and the proxy one
    /// otherwise. Digest retries only once, when authAttempts is 0. NTLM retries unless credentials
    /// were already sent and no new challenge token came back. Basic has no case here, so its error
    /// stands and no retry happens.
    /// </summary>
    private bool tryAuthenticate()
    {
      if (!(wwwAuthenticate.Length == 0 && proxyAuthenticate.Length == 0))
      {
        bool isProxy = wwwAuthenticate.Length == 0;
        string challenge = isProxy ? proxyAuthenticate.ToLower() : wwwAuthenticate.ToLower();
        switch (isProxy ? be.k() : base.l)
        {
          case AuthDigest:
            if (challenge.StartsWith("digest"))
            {
              if (authAttempts == 0)
              {
                ((ibp41d4) this).d(null);
              }
            }
            break;
          case AuthNtlm:
            if (challenge.StartsWith("ntlm") || challenge.StartsWith("negotiate"))
            {
              if (isProxy)
              {
                if (!(be.nh.Length != 0 && ntlmChallenge.Length == 0))
                {
                  ((ibp41d4) this).d(null);
                }
              }
              else if (!(authorization.Length != 0 && ntlmChallenge.Length == 0))
              {
                ((ibp41d4) this).d(null);
              }
            }
            break;
        }
        // A proxy that announced "Connection: close" is disconnected before the retry, so the next
        // attempt opens a new connection.
        if (isProxy && proxyConnectionClose)
        {
          j(false);
        }
      }
      return ((ibp41d4) this).u == null;
    }
    /// <summary>
    /// Wraps n so that authAttempts is back to 0 after the action, even when n throws.
    /// </summary>
    public void e(int action)
    {
      try
      {
        n(action);
      }
      finally
      {
        authAttempts = 0;
      }
    }
    /// <summary>
    /// Runs one action. The loop repeats for a stale kept-alive connection, for redirects, and for
    /// authentication retries. Errors are collected through this.d rather than escaping the loop,
    /// and dh is called only when the loop and the finally block complete without an exception.
    /// </summary>
    public void n(int action)
    {
      if (action == ActionIdle)
      {
        c1();
        return;
      }
      if (currentAction != ActionIdle)
      {
        throw new LibraryException(143, "Busy performing other action.");
      }
      currentAction = action;
      try
      {
        // If a reused connection produced no status line at all, the request is retried once on a
        // new connection; wasConnected becomes false so this happens only once.
        bool wasConnected = co();
        int redirects = 0;
        while (true)
        {
          ai();
          resetDecompression();
          statusLine = "";
          redirectLocation = "";
          returnedContentType = "";
          ob = StateStatusLine;
          responseHeaders.c();
          transferredData.c();
          try
          {
            // Credentials are rebuilt from the latest challenge on every pass. When a challenge is
            // present but no credential can be built, error 160 is recorded without sending
            // anything.
            updateAuthorization();
            updateProxyAuthorization();
            if (wwwAuthenticate.Length > 0 && authorization.Length == 0)
            {
              string message = "Server requires authentication but valid authorization credentials could not be found.";
              this.d(new LibraryException(160, message));
            }
            else if (proxyAuthenticate.Length > 0 && be.nh.Length == 0)
            {
              string message = "Server requires proxy authentication but valid proxy authorization credentials could not be found.";
              this.d(new LibraryException(160, message));
            }
            else
            {
              switch (currentAction)
              {
                case ActionGet:
                  sendRequest(httpMethod.Length > 0 ? httpMethod : "GET");
                  break;
                case ActionPost:
                  sendRequestWithBody(httpMethod.Length > 0 ? httpMethod : "POST");
                  break;
                case ActionPut:
                  sendRequestWithBody(httpMethod.Length > 0 ? httpMethod : "PUT");
                  break;
                case ActionHead:
                  sendRequest(httpMethod.Length > 0 ? httpMethod : "HEAD");
                  break;
                case ActionDelete:
                  sendRequest(httpMethod.Length > 0 ? httpMethod : "DELETE");
                  break;
                case ActionReset:
                  bt();
                  break;
              }
            }
          }
          catch (LibraryException ex)
          {
            this.d(new LibraryException((Exception) ex));
          }
          if (statusLine.Length == 0 && wasConnected && base.d == null)
          {
            wasConnected = false;
            continue;
          }
          if (((ibp41d4) this).u != null)
          {
            // Codes 151 and 32000 try a redirect first, then authentication; each success loops
            // again. Code 201 closes the connection through j(false). Any other error ends the
            // loop.
            switch (((ibp41d4) this).u.b())
            {
              case 151:
              case 32000:
                if (redirects < MaxRedirects && tryRedirect())
                {
                  redirects++;
                  authAttempts = 0;
                  continue;
                }
                if (tryAuthenticate())
                {
                  authAttempts++;
                  continue;
                }
                break;
              case 201:
                j(false);
                break;
            }
          }
          break;
        }
      }
      finally
      {
        // Always returns to idle and clears pending redirect, challenge and decompression state,
        // so the next action starts fresh.
        currentAction = ActionIdle;
        b5();
        redirectLocation = wwwAuthenticate = proxyAuthenticate = ibp41d4.hx;
        resetDecompression();
      }
      dh();
    }
    public string b1()
    {
      return url;
    }
    public void a4(string address)
    {
      setUrl(address, false);
    }
    /// <summary>
    /// Sets the URL from a caller or from a redirect. An empty address restores the defaults. A
    /// redirect to the identical URL closes the connection and throws 151. A redirect starts from
    /// the current parts so that relative Locations resolve. A direct address picks the default
    /// port from its "HTTP:" or "HTTPS:" prefix.
    /// </summary>
    private void setUrl(string address, bool redirect)
    {
      int[] port = new int[] { 0 };
      string[] scheme = new string[] { "" };
      string[] server = new string[] { "" };
      string[] path = new string[] { "" };
      string[] userName = new string[] { "" };
      string[] pass = new string[] { "" };
      if (address.Length == 0)
      {
        url = "";
        urlScheme = defaultScheme;
        urlServer = "";
        urlPort = defaultPort;
        urlPath = "";
        user = "";
        password = "";
      }
      else
      {
        if (redirect)
        {
          if (TextUtil.b(address, url))
          {
            a(false, false);
            string message = "Attempting to redirect to identical URL.  Aborting connection.";
            throw new LibraryException(151, message);
          }
          scheme[0] = urlScheme;
          server[0] = urlServer;
          port[0] = urlPort;
          path[0] = urlPath;
        }
        else
        {
          string upper = address.ToUpper();
          if (upper.StartsWith("HTTP:"))
          {
            defaultPort = 80;
          }
          else if (upper.StartsWith("HTTPS:"))
          {
            defaultPort = 443;
          }
          port[0] = defaultPort;
          scheme[0] = defaultScheme;
        }
        url = address;
        parseUrl(address, scheme, server, path, userName, pass, port, redirect);
        // Computed before the fields change, so it compares the old host and port with the new
        // ones.
        bool sameHost = TextUtil.b(urlServer, server[0]) && urlPort == port[0];
        urlPath = path[0];
        // A change of scheme, host or port closes the current connection through a(false, false),
        // so the next request connects to the new target.
        if ((!TextUtil.b(urlScheme, scheme[0]) || !TextUtil.b(urlServer, server[0]) || urlPort != port[0]))
        {
          a(false, false);
        }
        if (scheme[0].Length > 0)
        {
          urlScheme = scheme[0];
        }
        if (server[0].Length > 0)
        {
          urlServer = server[0];
        }
        if (port[0] != 0)
        {
          urlPort = port[0];
        }
        bj();
        urlScheme = scheme[0];
        urlServer = server[0];
        urlPort = port[0];
        // Existing credentials are kept only for a direct address, or a mode-1 same-host redirect,
        // that carries no user or password. Otherwise the URL's values replace them, so a redirect
        // in mode 2 clears credentials unless the Location includes them.
        if (!((!redirect || (followRedirects == 1 && sameHost)) && userName[0].Length <= 0 && !(pass[0].Length > 0)))
        {
          user = userName[0];
          password = pass[0];
        }
        // A caller-supplied authorization is dropped when a redirect leads to another host.
        if (redirect && !sameHost && base.l == AuthProprietary)
        {
          authorization = ibp41d4.hx;
        }
        updateAuthorization();
        authAttempts = 0;
      }
    }
    private void parseUrl(string address, string[] scheme, string[] server, string[] path, string[] userName, string[] pass, int[] port, bool redirect)
    {
      string query = "";
      string bracketedHost = null;
      // A bracketed host such as an IPv6 literal is removed before the colon and slash searches,
      // and is restored as the server with its brackets.
      int index = address.IndexOf("[");
      if (index > -1)
      {
        int end = address.IndexOf("]", index);
        bracketedHost = TextUtil.a(address, index, end + 1);
        address = TextUtil.a(address, 0, index) + TextUtil.a(address, end + 1);
      }
      index = address.IndexOf("?");
      if (index > -1)
      {
        query = TextUtil.a(address, index + 1);
        address = TextUtil.a(address, 0, index);
      }
      index = address.IndexOf("://");
      if (index > -1)
      {
        string foundScheme = scheme[0] = TextUtil.a(address, 0, index);
        if (TextUtil.b(foundScheme, "http"))
        {
          port[0] = 80;
        }
        else if (TextUtil.b(foundScheme, "https"))
        {
          port[0] = 443;
        }
        address = TextUtil.a(address, index + 3);
      }
      // A relative redirect keeps the current host. A path starting with '/' replaces the current
      // path. Otherwise a leading "./" is dropped and the rest is joined to the current directory;
      // for example, "/a/b.html" and "c.html" give "/a/c.html".
      if (index < 0 && redirect)
      {
        if (address[0] == '/')
        {
          path[0] = address;
        }
        else
        {
          if (address[0] == '.' && address[1] == '/')
          {
            address = TextUtil.a(address, 2);
          }
          int directoryLength = path[0].Length;
          while (directoryLength > 0 && path[0][directoryLength - 1] != '/')
            directoryLength--;
          if (directoryLength == 0)
          {
            path[0] = "/" + address;
          }
          else
          {
            path[0] = path[0].Substring(0, directoryLength) + address;
          }
        }
      }
      else
      {
        index = address.IndexOf("/");
        if (index > -1)
        {
          path[0] = TextUtil.a(address, index);
          address = TextUtil.a(address, 0, index);
        }
        index = address.IndexOf(":");
        if (index > -1)
        {
          // If an '@' follows the first colon, that colon belongs to the user info, so the port
          // colon is the next one.
          if (address.IndexOf("@", index) > -1)
          {
            index = address.IndexOf(":", index + 1);
          }
        }
        if (index > -1)
        {
          port[0] = int.Parse(TextUtil.a(address, index + 1));
          address = TextUtil.a(address, 0, index);
        }
        server[0] = address;
        index = address.IndexOf("@");
        if (index > -1)
        {
          server[0] = TextUtil.a(address, index + 1);
          address = TextUtil.a(address, 0, index);
          index = address.IndexOf(":");
          if (index > -1)
          {
            pass[0] = TextUtil.a(address, index + 1);
            address = TextUtil.a(address, 0, index);
          }
          userName[0] = address;
        }
      }
      if (bracketedHost != null)
      {
        server[0] = bracketedHost;
      }
      // An address with neither path nor query gets the path "/".
      if ((path[0].Length == 0 && query.Length == 0))
      {
        path[0] = "/";
      }
      bool encode = redirect ? encodeRedirectLocation : encodeUrl;
      if (path[0].Length > 0 && encode)
      {
        path[0] = encodeUrlPart(path[0], false);
      }
      if (query.Length > 0 && encode)
      {
        query = encodeUrlPart(query, true);
      }
      if (query.Length > 0)
      {
        path[0] += "?" + query;
      }
    }
    /// <summary>
    /// Encodes a path or a query through the shared urlEncoder, flipping its '/' and '=' flags to
    /// opposite values for the two cases before converting the text.
    /// </summary>
    private string encodeUrlPart(string text, bool isQuery)
    {
      urlEncoder.a('/', !isQuery);
      urlEncoder.a('=', isQuery);
      urlEncoder.a(TextUtil.f(text));
      urlEncoder.t();
      return TextUtil.b(urlEncoder.m());
    }
    public string bm()
    {
      return urlPath;
    }
    public ibp41h1 by()
    {
      return be;
    }
    public void a(ibp41h1 proxy)
    {
      be = proxy;
    }
    public byte[] bz()
    {
      return postData;
    }
    /// <summary>
    /// Post data goes through TextUtil.h before being stored, and a0 and sendRequestWithBody later
    /// read it.
    /// </summary>
    public void d(byte[] data)
    {
      postData = TextUtil.h(data);
    }
    public void a1(string value)
    {
      contentType = (value != null) ? value : ibp41d4.hx;
    }
    public string bq()
    {
      return returnedContentType;
    }
    /// <summary>
    /// Enabling starts a new empty capture buffer; disabling drops the captured bytes.
    /// </summary>
    public void b(bool enabled)
    {
      if (enabled)
      {
        pb = new ByteBuffer();
      }
      else
      {
        pb = null;
      }
    }
    public string br()
    {
      if (pb == null)
        return "";
      return TextUtil.b(pb.f());
    }
    public bool bu()
    {
      return allowCompression;
    }
    public void e(bool value)
    {
      allowCompression = value;
    }
    public bool bs()
    {
      return useChunkedEncoding;
    }
    public void c(bool value)
    {
      useChunkedEncoding = value;
    }
    /// <summary>
    /// Rebuilds the value before returning it, so in Digest mode each read also advances
    /// digestNonceCount.
    /// </summary>
    public string bw()
    {
      updateAuthorization();
      return authorization;
    }
    /// <summary>
    /// Builds be.nh from be.e() and be.i(), the values cw exposes as ProxyUser and ProxyPassword.
    /// Digest reuses the same digest fields as server authentication. Schemes without a case leave
    /// be.nh unchanged.
    /// </summary>
    private void updateProxyAuthorization()
    {
      switch (be.k())
      {
        case AuthBasic:
          be.nh = ibp41d4.hx;
          if (!(be.e().Length == 0 && be.i().Length == 0))
          {
            be.nh = "Basic " + TextUtil.a(1, be.e() + ibp41d4.h + be.i());
          }
          break;
        case AuthDigest:
          be.nh = ibp41d4.hx;
          if ((be.e().Length != 0 || be.i().Length != 0) && digestNonce.Length > 0)
          {
            be.nh = buildDigestHeader(be.e(), be.i(), proxyAuthenticate);
          }
          break;
        case AuthNtlm:
          be.nh = ibp41d4.hx;
          if (proxyAuthenticate.Length != 0)
          {
            be.nh = ntlmScheme + " " + this.a(ntlmScheme, be.e(), be.i(), urlServer, ntlmChallenge);
          }
          break;
      }
    }
    /// <summary>
    /// Basic is built whenever user or password is set. Digest is built only after a challenge with
    /// a nonce. NTLM is built once a challenge exists, or at once when authenticateAfterHeader is
    /// false. Other schemes keep the current value.
    /// </summary>
    private void updateAuthorization()
    {
      switch (base.l)
      {
        case AuthBasic:
          authorization = ibp41d4.hx;
          if (!(user.Length == 0 && password.Length == 0))
          {
            authorization = "Basic " + TextUtil.a(1, user + ibp41d4.h + password);
          }
          break;
        case AuthDigest:
          authorization = ibp41d4.hx;
          if ((user.Length != 0 || password.Length != 0) && wwwAuthenticate.Length > 0 && digestNonce.Length > 0)
          {
            authorization = buildDigestHeader(user, password, wwwAuthenticate);
          }
          break;
        case AuthNtlm:
          authorization = ibp41d4.hx;
          if ((!authenticateAfterHeader || wwwAuthenticate.Length > 0))
          {
            authorization = ntlmScheme + " " + this.a(ntlmScheme, user, password, urlServer, ntlmChallenge);
          }
          break;
      }
    }
    /// <summary>
    /// Assembles a Digest header from the stored challenge fields. Each call increments
    /// digestNonceCount before formatting it as nc, and a cnonce fixed with "*" is sent without the
    /// "*". The same count and cnonce feed computeDigestResponse.
    /// </summary>
    private string buildDigestHeader(string userName, string pass, string challenge)
    {
      if (challenge.Length == 0)
      {
        return ibp41d4.hx;
      }
      j2cs.ibp41a header = new j2cs.ibp41a("Digest username=\"" + userName + "\"");
      header.a(", realm=\"" + digestRealm + "\"");
      if (digestQop.Length > 0)
      {
        header.a(", qop=\"" + digestQop + "\"");
      }
      header.a(", algorithm=\"" + digestAlgorithm + "\"");
      header.a(", uri=\"" + bm() + "\"");
      header.a(", nonce=\"" + digestNonce + "\"");
      byte[] nonceCount = TextUtil.a(8, TextUtil.a(digestNonceCount = digestNonceCount + 1, 4));
      header.a(", nc=" + TextUtil.b(nonceCount));
      string cnonce = digestCnonce;
      if (cnonce.StartsWith("*"))
      {
        cnonce = TextUtil.a(cnonce, 1);
      }
      header.a(", cnonce=\"" + cnonce + "\"");
      header.a(", response=\"" + computeDigestResponse(userName, pass, cnonce) + "\"");
      if (digestOpaque.Length > 0)
      {
        header.a(", opaque=\"" + digestOpaque + "\"");
      }
      return header.b();
    }
    /// <summary>
    /// Computes the Digest response as a hash of hash(HA1) and the nonce, then nc, cnonce and qop
    /// when qop is set, then hash(HA2). HA1 joins user, realm and password, and is rehashed with
    /// nonce and cnonce for MD5-sess. HA2 joins requestMethod and the path, plus a body hash for
    /// auth-int.
    /// </summary>
    private string computeDigestResponse(string userName, string pass, string cnonce)
    {
      int hashAlgorithm = -1;
      string ha1 = ibp41d4.hx;
      if (digestAlgorithm.StartsWith("MD5"))
      {
        hashAlgorithm = HashMd5;
        ha1 = userName + ibp41d4.h + digestRealm + ibp41d4.h + pass;
        if (digestAlgorithm.Equals("MD5-sess"))
        {
          ha1 = hashHex(hashAlgorithm, ha1) + ibp41d4.h + digestNonce + ibp41d4.h + cnonce;
        }
      }
      string ha2 = requestMethod + ibp41d4.h + bm();
      if (TextUtil.b(digestQop, "auth-int"))
      {
        ha2 += ibp41d4.h + hashHex(hashAlgorithm, TextUtil.b(bz()));
      }
      string response = digestNonce + ibp41d4.h;
      if (digestQop.Length > 0)
      {
        string nonceCount = TextUtil.b(TextUtil.a(8, TextUtil.a(digestNonceCount, 4)));
        response = response + nonceCount + ibp41d4.h + cnonce + ibp41d4.h + digestQop + ibp41d4.h;
      }
      response += hashHex(hashAlgorithm, ha2);
      response = hashHex(hashAlgorithm, hashHex(hashAlgorithm, ha1), response);
      return response;
    }
    /// <summary>
    /// Converts the text to bytes with TextUtil.f, hashes them with the given algorithm, and
    /// renders the digest as a string through TextUtil.a(8, ...) and TextUtil.b.
    /// </summary>
    private static string hashHex(int algorithm, string text)
    {
      byte[] data = TextUtil.f(text);
      data = TextUtil.a(algorithm, data);
      data = TextUtil.a(8, data);
      return TextUtil.b(data);
    }
    /// <summary>
    /// Joins the two parts with the ibp41d4.h separator before hashing, as the Digest formula
    /// requires.
    /// </summary>
    private static string hashHex(int algorithm, string first, string second)
    {
      return hashHex(algorithm, first + ibp41d4.h + second);
    }
    /// <summary>
    /// A caller-supplied Authorization value switches base.l to AuthProprietary, so
    /// updateAuthorization never overwrites it.
    /// </summary>
    public void a2(string value)
    {
      authorization = TextUtil.h(value);
      base.l = AuthProprietary;
    }
    public string bx()
    {
      return userAgent;
    }
    public void a6(string value)
    {
      userAgent = (value != null) ? value : ibp41d4.hx;
    }
    public string bp()
    {
      return ifModifiedSince;
    }
    public void a7(string value)
    {
      ifModifiedSince = (value != null) ? value : ibp41d4.hx;
    }
    public string bk()
    {
      return referer;
    }
    public void ba(string value)
    {
      referer = (value != null) ? value : ibp41d4.hx;
    }
    public void az(string value)
    {
      // otherHeaders is normalized through ProtocolClient.a and appended raw near the end of every
      // request.
      otherHeaders = ProtocolClient.a(value);
    }
    public string bv()
    {
      return httpVersion;
    }
    public void aw(string value)
    {
      httpVersion = (value != null) ? value : ibp41d4.hx;
    }
    public void o(int value)
    {
      followRedirects = value;
    }
    // TransferredDataLimit: the most response bytes kept; 0 keeps the whole response.
    public void a(long value)
    {
      transferredDataLimit = value;
    }
    public j2cs.ibp41d b0()
    {
      return cookies;
    }
    /// <summary>
    /// Checks the index through m first, so an out-of-range index throws 156 and a null slot comes
    /// back as an empty cookie.
    /// </summary>
    public ibp41f l(int index)
    {
      m(index);
      return (ibp41f) cookies.b(index);
    }
    /// <summary>
    /// Throws 156 for indexes outside the list and fills a null slot with an empty cookie.
    /// </summary>
    internal void m(int index)
    {
      if (index < 0 || index >= cookies.c())
      {
        throw new LibraryException(156, "Invalid cookie index.");
      }
      if (cookies.b(index) == null)
      {
        cookies.a(new ibp41f(), index);
      }
    }
    public byte[] bn()
    {
      return transferredData.f();
    }
    /// <summary>
    /// Handles named settings. When setting.a() is true the current value is returned; otherwise
    /// the value is applied and ibp41d4.hx is returned. TransferredData and ReturnedContentType are
    /// read-only, IgnoreInvalidChunkHeaders is accepted and ignored, ProxySSL needs kt, and unknown
    /// names go to the base class.
    /// </summary>
    protected internal override string cw(ConfigSetting setting)
    {
      if (setting.a("HttpVersion"))
      {
        if (setting.a())
        {
          return bv();
        }
        aw(setting.f());
      }
      else if (setting.a("UseChunkedEncoding"))
      {
        if (setting.a())
        {
          return "" + bs();
        }
        c(setting.d());
      }
      else if (setting.a("IgnoreInvalidChunkHeaders"))
      {
      }
      else if (setting.a("AllowHTTPCompression"))
      {
        if (setting.a())
        {
          return "" + bu();
        }
        e(setting.d());
      }
      else if (setting.a("UserAgent"))
      {
        if (setting.a())
        {
          return bx();
        }
        a6(setting.f());
      }
      else if (setting.a("Authorization"))
      {
        if (setting.a())
        {
          return bw();
        }
        a2(setting.f());
      }
      else if (setting.a("TransferredDataLimit") || setting.a("MaxTransferredData"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + transferredDataLimit;
        }
        transferredDataLimit = setting.e();
      }
      else if (setting.a("TransferredData") && setting.a())
      {
        return TextUtil.b(bn());
      }
      else if (setting.a("TransferredRequest"))
      {
        if (setting.a())
        {
          return "" + br();
        }
        // Capturing is switched on only when the value equals "On", and any other value turns it
        // off.
        b(TextUtil.b(setting.c(), "On"));
      }
      else if (setting.a("ReturnedContentType") && setting.a())
      {
        return bq();
      }
      else if (setting.a("KeepAlive"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + bo();
        }
        d(setting.d());
      }
      else if (setting.a("ProxyAuthScheme"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + be.k();
        }
        be.c(setting.b());
      }
      else if (setting.a("ProxyAuthorization"))
      {
        if (setting.a())
        {
          return be.f();
        }
        be.c(setting.f());
      }
      else if (setting.a("ProxyPassword"))
      {
        if (setting.a())
        {
          return be.i();
        }
        be.b(setting.f());
      }
      else if (setting.a("ProxyUser"))
      {
        if (setting.a())
        {
          return be.e();
        }
        be.d(setting.f());
      }
      else if (setting.a("ProxyServer"))
      {
        if (setting.a())
        {
          return be.d();
        }
        be.a(setting.f());
      }
      else if (setting.a("ProxyPort"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + be.g();
        }
        be.b(setting.b());
      }
      else if (setting.a("ProxySSL") && kt)
      {
        if (setting.a())
        {
          return ibp41d4.hx + be.j();
        }
        be.a(setting.b());
      }
      else if (setting.a("IfModifiedSince"))
      {
        if (setting.a())
        {
          return bp();
        }
        a7(setting.c());
      }
      else if (setting.a("LocalFile"))
      {
        if (setting.a())
        {
          return b7();
        }
        bb(setting.c());
      }
      else if (setting.a("MaxHTTPCookies"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + maxCookies;
        }
        maxCookies = setting.b();
      }
      else if (setting.a("MaxHeaders"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + maxHeaders;
        }
        maxHeaders = setting.b();
      }
      else if (setting.a("AcceptEncoding"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + acceptEncoding;
        }
        acceptEncoding = setting.f();
      }
      else if (setting.a("EncodeURL"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + encodeUrl;
        }
        encodeUrl = setting.d();
      }
      else if (setting.a("EncodeRedirectLocation"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + encodeRedirectLocation;
        }
        encodeRedirectLocation = setting.d();
      }
      else if (setting.a("GetOn302Redirect"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + getOn302Redirect;
        }
        getOn302Redirect = setting.d();
      }
      else if (setting.a("AbsoluteURI"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + absoluteUri;
        }
        absoluteUri = setting.d();
      }
      else if (setting.a("AuthenticateAfterHeader"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + authenticateAfterHeader;
        }
        authenticateAfterHeader = setting.d();
      }
      else if (setting.a("PostDataAfterNTLM"))
      {
        if (setting.a())
        {
          return ibp41d4.hx + postDataAfterNtlm;
        }
        postDataAfterNtlm = setting.d();
      }
      else
      {
        return base.cw(setting);
      }
      return ibp41d4.hx;
    }
    /// <summary>
    /// The event forwarders below reach the owner only when it implements IClientEvents; otherwise
    /// they do nothing.
    /// </summary>
    public override void br(int code, string message)
    {
      if (events != null)
      {
        events.a(code, message);
      }
    }
    /// <summary>
    /// Only the host, port and subject reach the owner; the issuer is not passed on.
    /// </summary>
    public override void bs(string host, int port, string subject, string issuer)
    {
      if (events != null)
      {
        events.a(host, port, subject);
      }
    }
    public override void bt(int code, string message)
    {
      if (events != null)
      {
        events.b(code, message);
      }
    }
    public override void bu(int direction)
    {
      if (events != null)
      {
        events.b(direction);
      }
    }
    /// <summary>
    /// Progress percentages come from base.n[direction]: index 0 holds the upload size from
    /// sendRequestWithBody, and index 1 holds the download size from Content-Length.
    /// </summary>
    public override void co(int direction, long bytesTransferred, byte[] data)
    {
      this.a(direction, bytesTransferred, base.n[direction].a(bytesTransferred), data);
    }
    public virtual void a(int direction, long bytesTransferred, int percentDone, byte[] data)
    {
      if (events != null)
      {
        events.a(direction, bytesTransferred, percentDone, data);
      }
    }
    /// <summary>
    /// Copies every outgoing block into pb when request capture is on, before the base class
    /// handles it.
    /// </summary>
    public override void bv(int length, byte[] data)
    {
      if (pb != null)
      {
        pb.b(data, 0, length);
      }
      base.bv(length, data);
    }
    public override void bw(int direction)
    {
      if (events != null)
      {
        events.a(direction);
      }
    }
    public override void bz(int level, string message)
    {
      if (events != null)
      {
        events.c(level, message);
      }
    }
    /// <summary>
    /// Stores a response header in bi and raises bc. An empty name passes the value to ((ibp41lk)
    /// bi.a()).a instead of adding a pair. With maxHeaders set, new pairs stop being added at that
    /// count, but the event still fires.
    /// </summary>
    public void h(string name, string value)
    {
      if (name.Length == 0 && !(maxHeaders != -1 && bi.c() > maxHeaders))
      {
        ((ibp41lk) bi.a()).a(value);
      }
      else if (maxHeaders == -1 || bi.c() < maxHeaders)
      {
        bi.a(new ibp41lk(name, value));
      }
      bc(name, value);
    }
    /// <summary>
    /// Header events are held back while an error is pending in ((ibp41d4)this).u.
    /// </summary>
    public virtual void bc(string name, string value)
    {
      if (events != null && ((ibp41d4) this).u == null)
      {
        events.a(name, value);
      }
    }
    public virtual void a(string httpVersionText, int statusCode, string description)
    {
      if (events != null)
      {
        events.b(httpVersionText, statusCode, description);
      }
    }
    /// <summary>
    /// Replaces an equal cookie in place, or adds a new one while below maxCookies. The cookie
    /// event fires even when the cookie was not stored.
    /// </summary>
    public void b(ibp41f cookie)
    {
      int index = this.a(cookie);
      if (index != -1)
      {
        cookies.a(cookie, index);
      }
      else if (maxCookies == -1 || cookies.c() < maxCookies)
      {
        cookies.a(cookie);
      }
      bo(cookie.e(), cookie.a(), cookie.b(), cookie.f(), cookie.c(), cookie.d());
    }
    public virtual void bo(string name, string value, string expires, string domain, string path, bool secure)
    {
      if (events != null && ((ibp41d4) this).u == null)
      {
        events.a(name, value, expires, domain, path, secure);
      }
    }
    /// <summary>
    /// The owner can set accept[0] to false to refuse the redirect; without an owner it stays true,
    /// as set by tryRedirect.
    /// </summary>
    public virtual void bn(string location, bool[] accept)
    {
      if (events != null)
      {
        events.a(location, accept);
      }
    }
  }
}
