/*
 * Parses a MIME message from a file, a byte array or a stream into an ibp41au message plus a list
 * of ibp41au parts, and writes the message and its parts back out to a file, bytes or a stream.
 * PerformAction is the entry point: it refuses overlapping actions under lock x, runs the parse or
 * write for the action code, closes what it opened and records lastAction. Parsing records only
 * each part's headers and its byte range (u, v). a(part, toFile) later reopens the source named by
 * lastAction and runs that range through the shared encoder, which is how unloaded parts get
 * content. The encoder's mb and mc streams are set per call and cleared in finally blocks.
 */
using System;
using System.Security.Cryptography;
using nsoftware.core.j2cs;


namespace nsoftware.core {
	
	
	internal class ibp41e2 : TimedComponent
	{
	    /// <summary>
	    /// The listener is kept only when owner implements IResultCallback. A failure to create the
	    /// generator is swallowed; u is static, so each construction replaces the generator for all
	    /// instances.
	    /// </summary>
	    public ibp41e2(System.Object owner, System.Object lockObject) : base(lockObject)
	    {
	        if (owner is IResultCallback)
	        {
	            listener = (IResultCallback) owner;
	        }
	        try
	        {
	            u = RandomNumberGenerator.Create();
	        }
	        catch (System.Exception)
	        {
	        }
	        // The message is created unloaded with this as owner, so its content is loaded later
	        // through a(part, toFile).
	        message = d();
	    }
	    
	    /// <summary>
	    /// One encoder serves both loading and writing; its mb input and mc output are assigned for
	    /// each operation.
	    /// </summary>
	    private ibp41i6 encoder = new ibp41i6(null, new System.Object());
	    
	    protected internal static System.Security.Cryptography.RandomNumberGenerator u = null;
	    
	    /// <summary>
	    /// currentAction is 0 when idle. lastAction keeps the last action code so a later load
	    /// knows which source to reopen.
	    /// </summary>
	    private int currentAction = 0;
	    
	    private int lastAction = 0;
	    
	    private System.String boundaryPrefix = "boundary";
	    
	    /// <summary>
	    /// -1 means no limit on the number of parts.
	    /// </summary>
	    private int maxParts = 100;
	    
	    /// <summary>
	    /// When false, WriteMessage still builds the message headers, so a boundary is generated,
	    /// but it does not emit them.
	    /// </summary>
	    private bool includeHeaders = false;
	    
	    /// <summary>
	    /// Header text for the message or part currently being parsed; ParseHeaders reads it.
	    /// </summary>
	    private byte[] headerBytes = ibp41d4.b;
	    
	    /// <summary>
	    /// message.sr as captured when a parse starts: the source file name for action 1 and the
	    /// raw message for action 2.
	    /// </summary>
	    private byte[] sourceData = ibp41d4.b;
	    
	    /// <summary>
	    /// totalSize and progress split the 0 to 100 progress range across parts in WriteMessage.
	    /// </summary>
	    private long totalSize = 0;
	    
	    private int progress = 0;
	    
	    private bool dontFoldHeaders = false;
	    
	    private bool newlineBeforeFirstBoundary = true;
	    
	    private System.String tempFilePath = ibp41d4.hx;
	    
	    private ibp41d parts = new ibp41d();
	    
	    private ibp41au message = null;
	    
	    private StreamConnection inputStream = null;
	    
	    private StreamConnection outputStream = null;
	    
	    private IResultCallback listener = null;
	    
	    private bool versionHeaderFound = false;
	    
	    private bool requireVersionHeader = false;
	    
	    public  void  a(bool dontFold)
	    {
	        dontFoldHeaders = dontFold;
	    }
	    
	    public  bool g()
	    {
	        return dontFoldHeaders;
	    }
	    
	    /// <summary>
	    /// setting.a() selects a get, which returns the value as text, or a set, which stores it
	    /// and returns empty. Unknown names fall through to the base class.
	    /// </summary>
	    protected internal override System.String cw(ConfigSetting setting)
	    {
	        if (setting.a("TempFilePath"))
	        {
	            if (setting.a())
	            {
	                return h();
	            }
	            else
	            {
	                a(setting.c());
	            }
	        }
	        else if (setting.a("MaxParts"))
	        {
	            if (setting.a())
	            {
	                return ibp41d4.hx + i();
	            }
	            else
	            {
	                b(setting.b());
	            }
	        }
	        else if (setting.a("IncludeHeaders"))
	        {
	            if (setting.a())
	            {
	                return ibp41d4.hx + includeHeaders;
	            }
	            else
	            {
	                includeHeaders = setting.d();
	            }
	        }
	        else if (setting.a("RequireVersionHeader"))
	        {
	            if (setting.a())
	            {
	                return ibp41d4.hx + requireVersionHeader;
	            }
	            else
	            {
	                requireVersionHeader = setting.d();
	            }
	        }
	        else if (setting.a("DontFoldHeaders"))
	        {
	            if (setting.a())
	            {
	                return ibp41d4.hx + g();
	            }
	            else
	            {
	                a(setting.d());
	            }
	        }
	        else
	        {
	            return base.cw(setting);
	        }
	        return ibp41d4.hx;
	    }
	    
	    public  void  b(int max)
	    {
	        // The existing list is cut down through parts.c(max) only when it holds more than max
	        // parts and max is not -1. For example, with 150 parsed parts and max 100, the list is
	        // trimmed.
	        maxParts = max;
	        if (!(parts.c() <= max || max == - 1))
	        {
	            parts.c(max);
	        }
	    }
	    
	    public  int i()
	    {
	        return maxParts;
	    }
	    
	    public  void  a()
	    {
	        // This reset drops every part and replaces the message with a fresh unloaded one, so
	        // its boundary, headers and sr are lost.
	        parts.Clear();
	        message = d();
	    }
	    
	    public  void  a(System.String path)
	    {
	        tempFilePath = TextUtil.h(path);
	    }
	    
	    public  System.String h()
	    {
	        return tempFilePath;
	    }
	    
	    public  System.String e()
	    {
	        return message.e();
	    }
	    
	    public  void  b(System.String boundary)
	    {
	        message.i(boundary);
	    }
	    
	    public  byte[] c()
	    {
	        // After a parse from file or bytes (actions 1 or 2), the message's own range is loaded
	        // into memory before it is returned, and a load failure yields empty bytes. In every
	        // other case message.sr is returned as is, for example the output of action 4.
	        if (lastAction == 2 || lastAction == 1)
	        {
	            try
	            {
	                a(message, false);
	                return message.sr;
	            }
	            catch (LibraryException)
	            {
	                return ibp41d4.b;
	            }
	        }
	        else
	        {
	            return message.sr;
	        }
	    }
	    
	    public  System.String b()
	    {
	        return message.p();
	    }
	    
	    public  ibp41d j()
	    {
	        return parts;
	    }
	    
	    public  ibp41au e(int index)
	    {
	        // Indexes outside 0 to count-1 throw error 202 rather than returning null.
	        if (!(index < 0 || index >= parts.c()))
	        {
	            return (ibp41au) parts.d(index);
	        }
	        else
	        {
	            throw new LibraryException(202, "MIMEPart index was outside the bounds of the array.");
	        }
	    }
	    
	    public  void  a(ibp41au part, bool toFile)
	    {
	        StreamConnection input = null;
	        int startPosition = 0;
	        try
	        {
	            bool closeInput = true;
	            // The source is reopened according to lastAction. Action 1 opens the file named by
	            // sourceData, action 2 reads sourceData as bytes, and action 6 reuses inputStream,
	            // keeps it open and remembers its position first. Any other lastAction leaves
	            // input null.
	            switch (lastAction)
	            {
	                
	                case 1: 
	                    try
	                    {
	                        input = new ibp41e(TextUtil.b(sourceData));
	                    }
	                    catch (System.IO.IOException)
	                    {
	                        throw new LibraryException(303, "Could not open file \"" + TextUtil.b(message.sr) + "\".");
	                    }
	                    break;
	                
	                case 2: 
	                    input = new ibp41g(sourceData);
	                    break;
	                
	                case 6: 
	                    input = inputStream;
	                    try
	                    {
	                        startPosition = inputStream.b();
	                    }
	                    catch (System.IO.IOException)
	                    {
	                    }
	                    closeInput = false;
	                    break;
	                }
	            // The part's offset u and length v are passed along, so only that part's range is
	            // read.
	            encoder.mb = new ibp41af(input, part.u, part.v, closeInput);
	            ibp41f tempFile = null;
	            // toFile writes to a new temp file under tempFilePath; otherwise the output is
	            // collected in memory.
	            if (toFile)
	            {
	                try
	                {
	                    tempFile = ibp41f.a(tempFilePath);
	                    encoder.mc = new ibp41j(tempFile);
	                }
	                catch (System.IO.IOException)
	                {
	                    throw new LibraryException(306, "Could not create temporary file.");
	                }
	            }
	            else
	            {
	                encoder.mc = new ibp41l();
	            }
	            int read;
	            try
	            {
	                // Encoding indexes 1 and 2 run the encoder's dedicated routines. Any other
	                // index is copied unchanged in 20000-byte chunks.
	                switch (part.q())
	                {
	                    
	                    case 1: 
	                        encoder.q();
	                        break;
	                    
	                    case 2: 
	                        encoder.ac();
	                        break;
	                    
	                    default: 
	                        byte[] buffer = new byte[20000];
	                        while ((read = encoder.mb.b8(buffer)) > 0)
	                        {
	                            encoder.mc.cj(buffer, 0, read);
	                        }
	                        break;
	                    
	                }
	            }
	            catch (System.IO.IOException)
	            {
	                throw new LibraryException(304, "Could not write to file.");
	            }
	            // The part already has its encoding and type from parsing, so e(String) only
	            // records the temp path here and sets no defaults.
	            if (toFile)
	            {
	                part.e(tempFile.d());
	            }
	            else
	            {
	                part.sr = ((ibp41l) encoder.mc).a();
	            }
	        }
	        finally
	        {
	            // The shared inputStream of action 6 is not closed, so other parts can still be
	            // loaded from it.
	            if (encoder.mb != null && 6 != lastAction)
	            {
	                try
	                {
	                    encoder.mb.cl();
	                }
	                catch (System.IO.IOException)
	                {
	                }
	            }
	            if (encoder.mc != null)
	            {
	                try
	                {
	                    encoder.mc.cl();
	                }
	                catch (System.IO.IOException)
	                {
	                }
	            }
	            if (6 == lastAction)
	            {
	                if (inputStream != null)
	                {
	                    try
	                    {
	                        // The stream is moved according to how far it advanced from
	                        // startPosition during this load.
	                        inputStream.b9(inputStream.b() - startPosition);
	                    }
	                    catch (System.IO.IOException)
	                    {
	                    }
	                }
	            }
	            // Both encoder streams are cleared so a later operation cannot pick up stale ones.
	            encoder.mb = null;
	            encoder.mc = null;
	        }
	    }
	    
	    public  int c(int index)
	    {
	        return e(index).j();
	    }
	    
	    /// <summary>
	    /// Progress for the whole source is reported from 0 to 100. Header bytes are read from the
	    /// stream only when none were supplied, which happens when the message had no headers
	    /// before the parse started.
	    /// </summary>
	    internal void  a(StreamConnection source, long length)
	    {
	        ibp41jd progressStream = new ibp41jd(source, length, 0, 100, this, x);
	        BoundaryStream reader = new BoundaryStream(progressStream, ibp41d4.m);
	        if (headerBytes.Length == 0)
	        {
	            ByteBuffer buffer = new ByteBuffer();
	            buffer.a(reader.g());
	            buffer.e(ibp41d4.l);
	            headerBytes = buffer.f();
	        }
	        versionHeaderFound = false;
	        ParseHeaders(message);
	        if (!versionHeaderFound && requireVersionHeader)
	        {
	            throw new LibraryException(281, "Unknown MIME type.");
	        }
	        // The message content starts at the reader's current position after the headers.
	        message.u = reader.f();
	        // Without a boundary, the message is a single part covering the rest of the source
	        // (length - u). Its headers are parsed again and the message itself is added as the
	        // only part.
	        if (e().Length == 0)
	        {
	            message.v = length - message.u;
	            headerBytes = TextUtil.f(b());
	            ParseHeaders(message);
	            parts.Add(message);
	        }
	        else
	        {
	            reader.a(TextUtil.f("--" + e()));
	            reader.a(t);
	            // The preamble length is the distance to the first boundary minus "--" and the
	            // boundary. For example, boundary "b1", position 50 and u 20 give v = 50 - 20 - 4
	            // = 26.
	            message.v = reader.f() - message.u - (e().Length + 2);
	            System.String boundary = "--" + e();
	            int boundaryLength = boundary.Length + 2;
	            // Parts are read until the closing delimiter or until maxParts parts exist.
	            while (maxParts == - 1 || parts.c() < maxParts)
	            {
	                reader.a(ibp41d4.m);
	                byte[] line = reader.g();
	                // A line after the boundary that begins with "--" marks the closing delimiter
	                // and ends the loop.
	                if (ByteBuffer.c(line, TextUtil.f("--")))
	                {
	                    break;
	                }
	                ibp41au part = f();
	                // When the line after the boundary begins with ibp41d4.l, the line minus its
	                // first two bytes, followed by ibp41d4.l, becomes the header text; otherwise
	                // the part gets no header bytes.
	                if (ByteBuffer.c(line, ibp41d4.l))
	                {
	                    ByteBuffer buffer = new ByteBuffer();
	                    buffer.a(line, 2, line.Length - 2);
	                    buffer.e(ibp41d4.l);
	                    headerBytes = buffer.f();
	                }
	                else
	                {
	                    headerBytes = ibp41d4.b;
	                }
	                ParseHeaders(part);
	                part.u = reader.f();
	                // The part ends at the next "--boundary". boundaryLength adds 2 to cover the
	                // line break before it. For example, "--b1" gives 6, so u 100 and position 206
	                // give v 100.
	                reader.a(TextUtil.e(boundary));
	                if (!reader.d())
	                {
	                    throw new LibraryException(282, "No MIME-boundary found.");
	                }
	                part.v = reader.f() - part.u - boundaryLength;
	                c(part);
	            }
	        }
	        try
	        {
	            // The source is moved back by reader.e() once parsing stops.
	            source.b9(- reader.e());
	        }
	        catch (System.IO.IOException ex)
	        {
	            throw new LibraryException(ex);
	        }
	    }
	    
	    /// <summary>
	    /// Factory methods for the message and for parts; overriding them lets subclasses supply
	    /// their own part type, still unloaded and owned by this parser.
	    /// </summary>
	    protected internal virtual ibp41au d()
	    {
	        return new ibp41au(false, this);
	    }
	    
	    protected internal virtual ibp41au f()
	    {
	        return new ibp41au(false, this);
	    }
	    
	    private System.String BuildHeaders(ibp41au part)
	    {
	        // The message gets a boundary only if it has none: four random non-zero bytes are run
	        // through the encoder and appended to boundaryPrefix.
	        if (part == message && e().Length == 0)
	        {
	            byte[] random = new byte[4];
	            u.GetNonZeroBytes(random);
	            encoder.a(random);
	            try
	            {
	                encoder.f(1);
	                encoder.e(2);
	            }
	            catch (LibraryException)
	            {
	            }
	            b(boundaryPrefix + TextUtil.a(encoder.m()));
	        }
	        if (part == message && part.i().Equals(""))
	        {
	            part.d("multipart/mixed");
	        }
	        ibp41a builder = new ibp41a();
	        ibp41d headers = part.d();
	        if (part == message)
	        {
	            // messageHeaders is the same list as headers, so MIME-Version 1.0 is inserted at
	            // the front of the list the loop below writes.
	            ibp41d messageHeaders = part.d();
	            if (!ibp41do.a(messageHeaders, "MIME-Version"))
	            {
	                messageHeaders.b(new ibp41lk("MIME-Version", "1.0"), 0);
	            }
	        }
	        for (int i = 0; i < headers.c(); i++)
	        {
	            ibp41lk header = (ibp41lk) headers.b(i);
	            System.String prefix = header.b() + ": ";
	            // Headers are folded at width 70 unless DontFoldHeaders is set, and each is
	            // followed by ibp41d4.hz.
	            if (!dontFoldHeaders)
	            {
	                builder.a(t.a(prefix, header.a(), 70));
	            }
	            else
	            {
	                builder.a(prefix + header.a());
	            }
	            builder.a(ibp41d4.hz);
	        }
	        return builder.b();
	    }
	    
	    private void  ParseHeaders(ibp41au part)
	    {
	        System.String text = t.a(headerBytes);
	        ibp41d headers = new ibp41d();
	        ibp41do.b(headers, text);
	        // The listener gets -1 for the message and otherwise parts.c(), which is the index the
	        // part will have once c(part) adds it.
	        int partIndex = parts.c();
	        if (part == message)
	        {
	            partIndex = - 1;
	        }
	        for (int i = 0; i < headers.c(); i++)
	        {
	            ibp41lk header = (ibp41lk) headers.b(i);
	            a(partIndex, header.b(), TextUtil.f(header.a()));
	        }
	        // The message itself is flagged so that its MIME-Version header is kept among the
	        // extras in sd.
	        part.a(headers, true, part == message);
	    }
	    
	    private void  WritePart(StreamConnection output, int index)
	    {
	        WritePartContent(output, e(index));
	    }
	    
	    private void  WritePartContent(StreamConnection output, ibp41au part)
	    {
	        StreamConnection input;
	        try
	        {
	            // Content source precedence is the part's stream, then its file path, then its
	            // bytes. For an unloaded part, l() first loads the content into a temp file.
	            if (part.f() != null)
	            {
	                input = part.f();
	            }
	            else if (part.l().Length > 0)
	            {
	                try
	                {
	                    input = new ibp41e(part.l());
	                }
	                catch (System.IO.IOException)
	                {
	                    throw new LibraryException(4, "Could not open file \"" + part.l() + "\" for read.");
	                }
	            }
	            else
	            {
	                input = new ibp41g(part.sr);
	            }
	            int size = part.j();
	            // Each part's share of the progress range is its size times 100 over totalSize.
	            // For example, sizes 300 and 700 give totalSize 1001 and shares 29 and 69, so the
	            // progress ranges are 0 to 29 and 29 to 98.
	            int share = (int) (size * 100 / totalSize);
	            encoder.mb = new ibp41jd(input, (long) size, progress, progress + share, this, x);
	            // mc is the caller's output, so only mb is closed in the finally block.
	            encoder.mc = output;
	            progress += share;
	            int read;
	            try
	            {
	                switch (part.q())
	                {
	                    
	                    case 1: 
	                        encoder.ag();
	                        break;
	                    
	                    case 2: 
	                        encoder.ae();
	                        break;
	                    
	                    default: 
	                        byte[] buffer = new byte[20000];
	                        while ((read = encoder.mb.b8(buffer)) > 0)
	                        {
	                            encoder.mc.cj(buffer, 0, read);
	                        }
	                        break;
	                    
	                }
	            }
	            catch (System.IO.IOException)
	            {
	                throw new LibraryException(304, "Could not write to file.");
	            }
	        }
	        finally
	        {
	            if (encoder.mb != null)
	            {
	                try
	                {
	                    encoder.mb.cl();
	                }
	                catch (System.IO.IOException)
	                {
	                }
	            }
	            encoder.mb = null;
	            encoder.mc = null;
	        }
	    }
	    
	    private void  WriteMessage(StreamConnection output)
	    {
	        System.String headerText = BuildHeaders(message);
	        try
	        {
	            if (includeHeaders)
	            {
	                output.ci(TextUtil.e(headerText));
	            }
	            if (parts.c() > 0)
	            {
	                byte[] separator = TextUtil.e(ibp41d4.hz + "--" + e());
	                // The same separator follows each part, so it also starts the next part. The
	                // final "--" plus ibp41d4.hz turns the last separator into the closing
	                // delimiter. With no parts, only the optional headers are written.
	                output.ci(newlineBeforeFirstBoundary?separator:TextUtil.e("--" + e()));
	                progress = 0;
	                // Starting at 1 keeps the share division in WritePartContent from dividing by
	                // zero when every part is empty.
	                totalSize = 1;
	                for (int i = 0; i < parts.c(); i++)
	                {
	                    totalSize += c(i);
	                }
	                for (int i = 0; i < parts.c(); i++)
	                {
	                    ibp41au part = e(i);
	                    output.ci(ibp41d4.l);
	                    output.ci(TextUtil.e(BuildHeaders(part)));
	                    output.ci(ibp41d4.l);
	                    WritePart(output, i);
	                    output.ci(separator);
	                }
	                output.ci(TextUtil.e("--" + ibp41d4.hz));
	            }
	        }
	        catch (System.IO.IOException)
	        {
	            throw new LibraryException(304, "Could not write to file.");
	        }
	    }
	    
	    public  void  f(int action)
	    {
	        PerformAction(action);
	    }
	    
	    private void  PerformAction(int action)
	    {
	        // The lock only guards the busy check, so a second call during an action throws 284
	        // instead of waiting.
	        lock (x)
	        {
	            if (currentAction != 0)
	            {
	                throw new LibraryException(284, "Busy performing current action.");
	            }
	            currentAction = action;
	        }
	        StreamConnection input = null;
	        StreamConnection output = null;
	        try
	        {
	            // Actions 1, 2 and 6 parse from the file named by message.sr, from message.sr
	            // itself and from inputStream. Actions 3, 4 and 7 write to the file named by
	            // message.sr, to memory stored back into message.sr and to outputStream. Action 5
	            // only resets.
	            switch (action)
	            {
	                
	                case 1: 
	                    // The message's current headers are captured before the reset so the parse
	                    // can use them in place of in-stream headers. sr is then restored so c()
	                    // and a(part, toFile) can find the source again.
	                    sourceData = message.sr;
	                    if (t.b().Length > 0)
	                    {
	                        headerBytes = TextUtil.a(b(), t.b());
	                    }
	                    else
	                    {
	                        headerBytes = TextUtil.f(b());
	                    }
	                    System.String fileName = TextUtil.b(sourceData);
	                    input = new ibp41e(fileName);
	                    this.a();
	                    message.sr = sourceData;
	                    a(input, new ibp41f(fileName).c());
	                    break;
	                
	                case 2: 
	                    sourceData = message.sr;
	                    if (t.b().Length > 0)
	                    {
	                        headerBytes = TextUtil.a(b(), t.b());
	                    }
	                    else
	                    {
	                        headerBytes = TextUtil.f(b());
	                    }
	                    input = new ibp41g(message.sr);
	                    this.a();
	                    message.sr = sourceData;
	                    a(input, sourceData.Length);
	                    break;
	                
	                case 6: 
	                    sourceData = message.sr;
	                    if (t.b().Length > 0)
	                    {
	                        headerBytes = TextUtil.a(b(), t.b());
	                    }
	                    else
	                    {
	                        headerBytes = TextUtil.f(b());
	                    }
	                    input = inputStream;
	                    this.a();
	                    message.sr = sourceData;
	                    a(input, input.b());
	                    break;
	                
	                case 3: 
	                    output = new ibp41j(TextUtil.b(message.sr));
	                    WriteMessage(output);
	                    break;
	                
	                case 4: 
	                    output = new ibp41l();
	                    WriteMessage(output);
	                    message.sr = ((ibp41l) output).a();
	                    break;
	                
	                case 7: 
	                    output = outputStream;
	                    WriteMessage(output);
	                    break;
	                
	                case 5: 
	                    this.a();
	                    break;
	                }
	        }
	        catch (System.IO.IOException)
	        {
	            // IOException from opening or reading a source is reported as error 303.
	            throw new LibraryException(303, "Could not open file.");
	        }
	        finally
	        {
	            if (input != null && 6 != action)
	            {
	                try
	                {
	                    input.cl();
	                }
	                catch (System.IO.IOException)
	                {
	                }
	            }
	            if (output != null)
	            {
	                try
	                {
	                    output.cl();
	                }
	                catch (System.IO.IOException)
	                {
	                }
	            }
	            input = null;
	            output = null;
	            // lastAction is recorded even when the action failed, and currentAction is reset
	            // so the next call is accepted.
	            lastAction = action;
	            currentAction = 0;
	        }
	    }
	    
	    public virtual void  a(int partIndex, System.String name, byte[] value)
	    {
	        if (listener != null)
	        {
	            listener.a(partIndex, name, value);
	        }
	    }
	    
	    public virtual void  d(int percent)
	    {
	        if (listener != null)
	        {
	            listener.a(percent);
	        }
	    }
	    
	    /// <summary>
	    /// Virtual, so a subclass can intercept each parsed part as it is added; parsing calls this
	    /// once per part.
	    /// </summary>
	    public virtual void  c(ibp41au part)
	    {
	        parts.Add(part);
	    }
	}
}
