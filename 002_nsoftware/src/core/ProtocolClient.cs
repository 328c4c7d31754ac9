using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
internal class ProtocolClient : ibp41gf
{
    protected internal int mode;

    internal ProtocolClient(object callback, Object outputStream)
        : this(callback, null, outputStream)
    {
    }

    protected internal ibp41hy lineBuffer = new ibp41hy();
    protected internal String line = null;
    protected internal ibp41p inputStream = null;
    protected internal String inputFile = "";
    protected internal String localFile = "";
    protected internal int errorMode = 0;
    protected internal ibp41p outputStreamV = null;
    private ibp41m outputStream = null;
    protected internal String DomainName = ibp41d4.CR;
    internal long queryLen = 0;
    protected internal ibp41i3[] lineBuffers =
        {new ibp41i3(), new ibp41i3()};
    private ibp41k4 m_ntlm = null;
    internal int filterIndex = 0;

    internal ProtocolClient(object callback, System.Net.Sockets.Socket socket, Object outputStream)
        : base(callback, socket, outputStream)
    {
        setTimeout(60);
        ((ibp41hm)this).setAutoFlush(true);
    }

    protected internal override String config(ibp41w nd)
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
            return base.config(nd);
        }
        return ibp41d4.CR;
    }

    internal String doNTLM(String domain, String user, String pass, String hostname, String inBuf)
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
            inB = ibp41i.base64Decode(ibp41i.encode(inBuf));
            outB = m_ntlm.GenerateResponse(domain, user, DomainName, pass, hostname, inB);
            ret = ibp41i.decode(ibp41i.base64Encode(outB));
        }
        catch (Exception e)
        {
            throw new ibp41gl(0, ibp41gl.GetMessage(e));
        }
        return ret.Replace(ibp41d4.LF, ibp41d4.CR);      
    }

    internal override void loadTimeout()
    {
        timeout = getTimeout();
        if (timeout == 0)
        {
            timeout = (getConnection() == filterIndex) ? 2 : 1;
        }
    }

    public String getLocalFile()
    {
        return localFile;
    }

    public void setLocalFile(String newVal)
    {
        localFile = ibp41i.rtrim(newVal);
        if (localFile.Length != 0)
        {
            outputStreamV = null;
        }
    }

    internal void addLine()
    {
        base.addLine();
        lineType = 1;
    }

    internal void writeData(String data, int curFilter)
    {
        writeData(encoder.encode(data), curFilter);
    }

    internal void writeData(byte[] data)
    {
        writeData(data, 1);
    }

    private void writeData(byte[] data, int curFilter) 
    {
        this.writeFilteredData(data, 0, data.Length, curFilter, null);
    }

    internal void writeFilteredData(byte[] data, int offset, int len, int curFilter, ibp41p istream) 
    {
        if (istream != null)
        {
            try
            {
                istream.write(data, offset, len);
                if (curFilter != 1)
                    fireOnTransfer(len, data);
            }
            catch (System.IO.IOException e)
            {
                throw new ibp41gl(304, e.Message);
            }
        }
        else
        {
            base.writeFilteredData(data, offset, len, curFilter);
        }
    }

    internal void fwAbort()
    {
        lock(syncLock)
        {
            if (connected())
            {
                return;
            }
            fwNotifications(false);
            lineBuffer.clear();
            base.fwAbort(true, true);
        }
    }

    internal void fwReadAll()
    {
        lock(syncLock)
        {
            fwNotifications(true);
            do
            {
                attemptGetLine();
            }
            while (connected());
        }
    }

    protected internal static String fixupInput(String lines)
    {
        String ret;

        if (lines == null || lines.Length == 0)
        {
            return ibp41d4.CR;
        }

        ret = lines.EndsWith("\r") ? lines + "\n\r\n" : lines + "\r\n\r\n";
        int headersEnd = ret.IndexOf("\r\n\r\n");            

        return ibp41i.Substring(ret, 0, headersEnd + 2);
    }

    protected internal bool readToLocal()
    {
        return outputStreamV != null || localFile.Length != 0;
    }

    protected internal long tryRead()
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
                return inputStream.available();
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
                throw new ibp41gl(303, "Specified file does not exist.");
            }
            return fi.length();
        }
        return 0;
    }

    protected internal virtual void createLocalFile(long offset)
    {
        ibp41gl e;
        try
        {
            if (offset == 0 && System.IO.File.Exists(localFile))
                System.IO.File.Delete(localFile);

            outputStream = new ibp41m(localFile, "w");
            outputStream.seek(offset);
            if (offset > 0)
                outputStream.setLength(offset);
        }
        catch (System.IO.IOException)
        {
            e = new ibp41gl(304, "Cannot open/write file \"" + localFile + "\".");
            switch (errorMode)
            {
                case 0:
                    throw e;
                case 1:
                    filterException(e);
                    break;
            }
        }
    }

    protected internal void writeToLocal(byte[] inBuf, int start, int end, byte[] extraBuf)
    {
        if (outputStreamV != null)
        {
            try
            {
                outputStreamV.write(inBuf, start, end);
                if (extraBuf.Length > 0)
                {
                    outputStreamV.write(extraBuf);
                }
            }
            catch (System.IO.IOException)
            {
                cleanupLocal();
                throw new ibp41gl(304, "Cannot write to local stream.");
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
                throw new ibp41gl(304, "Cannot write file \"" + localFile + "\".");
            }
        }
    }

    protected internal void cleanupLocal()
    {
        if (outputStreamV != null && fullDuplex())
        {
            try
            {
                outputStreamV.close();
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

    internal bool readLine(bool useNL)
    {
        int read = -1;
        int NLSize = 0;
        byte[] NLBytes = getNL();


        if (NLBytes.Length > 0)
        {
            read = lineBuffer.find(NLBytes);
            NLSize = NLBytes.Length;
        }

        if (read != -1 && useNL)
        {
            byte[] temp = lineBuffer.getBuffer();
            line = this.decode(temp, 0, read);
            lineBuffer.remove(0, read + NLSize);
        }

        return (read != -1);
    }

    internal virtual void readData()
    {
        abortNotifications();
        line = null;

        if (lineBuffer.length() > 0 && readLine())
        {
            return;
        }

        fwNotifications(true);
        updateTimeout(0);

        while (line == null)
        {
            if (!connected())
            {
                throw (realThrow == null) ?
                    new ibp41gl(32000, "Connection closed.") : realThrow;
            }
            attemptGetLine();
        }
    }

    protected internal virtual String decode(byte[] inBuf, int start, int end)
    {
        return ibp41i.decode(inBuf, start, end);
    }
    
    public override void handleLine(byte[] line, bool useNL)
    {
        if (lineBuffer.length() == 0 && useNL)
        {
            this.line = decode(line, 0, line.Length);
        }
        else
        {
            lineBuffer.append(line);
            if (useNL) lineBuffer.appendTerminator(ibp41i.rtrim(getNL()));

            if (!readLine())
            {
                return;
            }
        }
        fwNotifications(false);
    }   

    public override void fireOnTransfer(int len, byte[] transferredData)
    {
        if (realThrow == null)
        {
            queryLen += len;
            fireOnTransfer(0, queryLen, transferredData);
        }
    }

    public override void fireOnError(int errorCode, String description)
    {
    }

    public virtual void fireOnSend(int offset) {}
    public virtual void fireOnTransfer(int offset, long totalSize, byte[] transferredData) {}
    public virtual void fireOnStartTransfer(int offset) {}

    protected internal static byte[] OPT_SEPARATOR = ibp41i.encode(" ");
    protected internal static byte[] KNIGHT_ON_NARROW_EDGE_1 = ibp41i.encode("-");
}
}
