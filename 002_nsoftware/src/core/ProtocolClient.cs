/*
 * Line-oriented protocol client state on top of ibp41gf. Incoming bytes reach bq and are gathered
 * in lineBuffer, and readLine splits them at the bytes cn() returns into the line field, which b3
 * waits on. Received data is written to a caller-supplied stream (outputStreamV) or to localFile,
 * which b opens at a resume offset and cleanupLocal closes. The class also handles the Domain
 * setting, base64-wraps the m_ntlm exchange and reports cumulative byte counts through bv and co.
 * Blocking reads and aborts run under the lock on x.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
internal class ProtocolClient : ibp41gf
{
    protected internal int mode;

    /// <summary>
    /// Chains to the socket constructor with a null socket.
    /// </summary>
    internal ProtocolClient(object callback, Object outputStream)
        : this(callback, null, outputStream)
    {
    }

    protected internal ByteBuffer lineBuffer = new ByteBuffer();
    protected internal String line = null;
    protected internal StreamConnection inputStream = null;
    protected internal String inputFile = "";
    protected internal String localFile = "";
    protected internal int errorMode = 0;
    protected internal StreamConnection outputStreamV = null;
    private RandomAccessFile outputStream = null;
    protected internal String DomainName = ibp41d4.CR;
    internal long queryLen = 0;
    protected internal ibp41i3[] lineBuffers =
        {new ibp41i3(), new ibp41i3()};
    private ibp41k4 m_ntlm = null;
    internal int filterIndex = 0;

    internal ProtocolClient(object callback, System.Net.Sockets.Socket socket, Object outputStream)
        : base(callback, socket, outputStream)
    {
        a7(60);
        kb.AssignAutoflush(true);
    }

    /// <summary>
    /// Only the Domain setting is handled here. A query returns DomainName, and a set stores the
    /// new value and returns ibp41d4.CR. Every other setting goes to the base class.
    /// </summary>
    protected internal override String cw(ConfigSetting nd)
    {
        if (nd.NameEquals("Domain"))
        {
            if (nd.IsQuery())
            {
                return DomainName;
            }
            else
            {
                DomainName = nd.GetValue();
            }
        }
        else
        {
            return base.cw(nd);
        }
        return ibp41d4.CR;
    }

    /// <summary>
    /// Base64-decodes the incoming message, has m_ntlm build the reply from the arguments and the
    /// configured DomainName, and base64-encodes the result. m_ntlm is created on first use and
    /// kept for later rounds. Any failure is rethrown as LibraryException code 0.
    /// </summary>
    internal String a(String domain, String user, String pass, String hostname, String inBuf)
    {
        String ret;
        byte[] inB;
        byte[] outB;
        if (m_ntlm == null)
        {
            m_ntlm = new ibp41k4(false);
        }
        try
        {
            inB = TextUtil.Base64Decode(TextUtil.DefaultBytes(inBuf));
            outB = m_ntlm.a(domain, user, DomainName, pass, hostname, inB);
            ret = TextUtil.DefaultString(TextUtil.Base64Encode(outB));
        }
        catch (Exception e)
        {
            throw new LibraryException(0, LibraryException.GetMessage(e));
        }
        return ret.Replace(ibp41d4.LF, ibp41d4.CR);      
    }

    /// <summary>
    /// kl takes the value of cs(). When that value is 0, kl becomes 2 if cv() equals filterIndex
    /// and 1 otherwise.
    /// </summary>
    internal override void aq()
    {
        kl = cs();
        if (kl == 0)
        {
            kl = (cv() == filterIndex) ? 2 : 1;
        }
    }

    public String b7()
    {
        return localFile;
    }

    /// <summary>
    /// Null becomes an empty string and trailing whitespace is removed. A non-empty path clears
    /// outputStreamV, so a file and a stream are never both set as targets by this setter.
    /// </summary>
    public void bb(String newVal)
    {
        localFile = (newVal == null) ? "" : newVal.TrimEnd();
        if (localFile.Length != 0)
        {
            outputStreamV = null;
        }
    }

    internal void addLine()
    {
        base.m(true);
        lineType = 1;
    }

    internal void e(String data, int curFilter)
    {
        writeData(TextUtil.DefaultBytes(data), curFilter);
    }

    internal void writeData(byte[] data)
    {
        writeData(data, 1);
    }

    private void writeData(byte[] data, int curFilter) 
    {
        this.writeFilteredData(data, 0, data.Length, curFilter, null);
    }

    /// <summary>
    /// When a stream is given, the bytes go straight to it, and progress is reported through bv
    /// unless curFilter is 1. IO failures there become code 304. Without a stream, the base class
    /// writes the data.
    /// </summary>
    internal void writeFilteredData(byte[] data, int offset, int len, int curFilter, StreamConnection istream) 
    {
        if (istream != null)
        {
            try
            {
                istream.cj(data, offset, len);
                if (curFilter != 1)
                    bv(len, data);
            }
            catch (System.IO.IOException e)
            {
                throw new LibraryException(304, e.Message);
            }
        }
        else
        {
            base.a(data, offset, len, curFilter);
        }
    }

    /// <summary>
    /// Does nothing when co() returns true. Otherwise it discards any partly buffered line before
    /// calling base.a(true, true), all under the lock on x.
    /// </summary>
    internal void fwAbort()
    {
        lock(x)
        {
            if (co())
            {
                return;
            }
            q(false);
            lineBuffer.Reset();
            base.a(true, true);
        }
    }

    /// <summary>
    /// The do-while calls c5 at least once and keeps calling it while co() returns true.
    /// </summary>
    internal void fwReadAll()
    {
        lock(x)
        {
            q(true);
            do
            {
                c5();
            }
            while (co());
        }
    }

    /// <summary>
    /// Makes a header block end in one CRLF. Input ending in a bare CR gets LF plus a blank line,
    /// other input gets two CRLFs, and the result is cut just after the first CRLF of the first
    /// blank line. "A: 1\r\nB: 2" becomes "A: 1\r\nB: 2\r\n". Null or empty input returns
    /// ibp41d4.CR.
    /// </summary>
    protected internal static String a(String lines)
    {
        String ret;

        if (lines == null || lines.Length == 0)
        {
            return ibp41d4.CR;
        }

        ret = lines.EndsWith("\r") ? lines + "\n\r\n" : lines + "\r\n\r\n";
        int headersEnd = ret.IndexOf("\r\n\r\n");            

        return TextUtil.Substring(ret, 0, headersEnd + 2);
    }

    protected internal bool b9()
    {
        return outputStreamV != null || localFile.Length != 0;
    }

    /// <summary>
    /// For a stream, the result is length minus position, falling back to Available() when that
    /// throws IOException and to 0 on any other exception. For inputFile, the result is the file
    /// length, and a missing file throws code 303. With neither set, the result is 0.
    /// </summary>
    protected internal long b6()
    {
        if (inputStream != null)
        {
            try
            {
                try
                {
                    System.IO.Stream s = inputStream.stream;
                    return s.Length - s.Position;
                }
                catch (System.IO.IOException)
                {
                }
                return inputStream.Available();
            }
            catch (Exception)
            {
                return 0;
            }
        }

        if (inputFile != null && inputFile.Length > 0)
        {
            ibp41f fi = new ibp41f(inputFile);
            if (!fi.exists())
            {
                throw new LibraryException(303, "Specified file does not exist.");
            }
            return fi.length();
        }
        return 0;
    }

    /// <summary>
    /// Offset 0 deletes any existing file first, and a positive offset truncates the file to that
    /// length so a resumed transfer overwrites the rest. On IOException, errorMode 0 throws code
    /// 304, errorMode 1 hands the error to d, and other values ignore it.
    /// </summary>
    protected internal virtual void b(long offset)
    {
        LibraryException e;
        try
        {
            if (offset == 0 && System.IO.File.Exists(localFile))
                System.IO.File.Delete(localFile);

            outputStream = new RandomAccessFile(localFile, "w");
            outputStream.seek(offset);
            if (offset > 0)
                outputStream.setLength(offset);
        }
        catch (System.IO.IOException)
        {
            e = new LibraryException(304, "Cannot open/write file \"" + localFile + "\".");
            switch (errorMode)
            {
                case 0:
                    throw e;
                case 1:
                    ((ibp41d4)this).d(e);
                    break;
            }
        }
    }

    /// <summary>
    /// outputStreamV takes priority over the open file, and extraBuf is written after the slice, so
    /// it must be non-null. On an IO failure both outputs are closed through cleanupLocal before
    /// code 304 is thrown.
    /// </summary>
    protected internal void a(byte[] inBuf, int start, int end, byte[] extraBuf)
    {
        if (outputStreamV != null)
        {
            try
            {
                outputStreamV.cj(inBuf, start, end);
                if (extraBuf.Length > 0)
                {
                    outputStreamV.ci(extraBuf);
                }
            }
            catch (System.IO.IOException)
            {
                cleanupLocal();
                throw new LibraryException(304, "Cannot write to local stream.");
            }
        }
        else if (outputStream != null)
        {
            try
            {
                outputStream.write(inBuf, start, end);
                if (extraBuf.Length > 0)
                {
                    outputStream.write(extraBuf);
                }
            }
            catch (System.IO.IOException)
            {
                cleanupLocal();
                throw new LibraryException(304, "Cannot write file \"" + localFile + "\".");
            }
        }
    }

    /// <summary>
    /// The caller's stream is closed only when z is true. An open file is closed with errors
    /// ignored and its reference cleared, so a later call to b opens it again.
    /// </summary>
    protected internal void cleanupLocal()
    {
        if (outputStreamV != null && z)
        {
            try
            {
                outputStreamV.cl();
            }
            catch (System.IO.IOException)
            {
            }
        }
        if (outputStream != null)
        {
            try
            {
                outputStream.close();
            }
            catch (System.IO.IOException)
            {
            }
            finally
            {
                outputStream = null;
            }
        }
    }

    internal bool readLine()
    {
        return readLine(true);
    }

    /// <summary>
    /// With useNL true, a found line is decoded into line and removed along with its terminator.
    /// With useNL false, the buffer is left untouched and the method only reports whether a
    /// terminator exists. An empty sequence from cn() means no line is ever found.
    /// </summary>
    internal bool readLine(bool useNL)
    {
        int read = -1;
        int NLSize = 0;
        byte[] NLBytes = cn();


        if (NLBytes.Length > 0)
        {
            read = lineBuffer.IndexOf(NLBytes);
            NLSize = NLBytes.Length;
        }

        if (read != -1 && useNL)
        {
            byte[] temp = lineBuffer.GetBuffer();
            line = this.decode(temp, 0, read);
            lineBuffer.Remove(0, read + NLSize);
        }

        return (read != -1);
    }

    /// <summary>
    /// Already buffered bytes are tried first. Otherwise c5 runs until line is set by bq or
    /// readLine. If co() turns false first, the stored error u is thrown, or code 32000 when u is
    /// null.
    /// </summary>
    internal virtual void b3()
    {
        ((TimedComponent)this).ai();
        line = null;

        if (lineBuffer.GetLength() > 0 && readLine())
        {
            return;
        }

        q(true);
        v(0);

        while (line == null)
        {
            if (!co())
            {
                throw (((ibp41d4)this).u == null) ?
                    new LibraryException(32000, "Connection closed.") : ((ibp41d4)this).u;
            }
            c5();
        }
    }

    protected internal virtual String decode(byte[] inBuf, int start, int end)
    {
        return TextUtil.DefaultString(inBuf, start, end);
    }
    
    /// <summary>
    /// A complete line arriving while nothing is buffered is decoded directly. Otherwise it is
    /// appended to lineBuffer, with cn() re-added when useNL is true, and q(false) is reached only
    /// once a whole buffered line has been taken out.
    /// </summary>
    public override void bq(byte[] line, bool useNL)
    {
        if (lineBuffer.GetLength() == 0 && useNL)
        {
            this.line = decode(line, 0, line.Length);
        }
        else
        {
            lineBuffer.Append(line);
            if (useNL) lineBuffer.Append(cn());

            if (!readLine())
            {
                return;
            }
        }
        q(false);
    }   

    /// <summary>
    /// Progress is reported only while u is null. queryLen accumulates, so co receives a running
    /// total: two 512-byte chunks report 512 and then 1024.
    /// </summary>
    public override void bv(int len, byte[] transferredData)
    {
        if (((ibp41d4)this).u == null)
        {
            queryLen += len;
            co(0, queryLen, transferredData);
        }
    }

    public override void br(int errorCode, String description)
    {
    }

    public virtual void bw(int offset) {}
    public virtual void co(int offset, long totalSize, byte[] transferredData) {}
    public virtual void bu(int offset) {}

    protected internal int lineType = 0;

    // Names the protocol clients (ibp41hu and the components on it) use.
    protected internal String d { get { return line; } set { line = value; } }
    protected internal String g { get { return localFile; } set { localFile = value; } }
    protected internal int l { get { return mode; } set { mode = value; } }
    protected internal long m { get { return queryLen; } set { queryLen = value; } }
    protected internal ibp41i3[] n { get { return lineBuffers; } }
    protected internal int p { get { return filterIndex; } set { filterIndex = value; } }
    protected internal StreamConnection nw { get { return inputStream; } set { inputStream = value; } }
    protected internal String nx { get { return inputFile; } set { inputFile = value; } }

    internal void b4()
    {
        cleanupLocal();
    }

    internal void ca()
    {
        j(true);
    }

    protected internal static byte[] OPT_SEPARATOR = TextUtil.DefaultBytes(" ");
    protected internal static byte[] KNIGHT_ON_NARROW_EDGE_1 = TextUtil.DefaultBytes("-");
}
}
