/*
 * Holds one MIME message or part: header fields such as type, parameters, disposition, name,
 * filename, ID, transfer encoding and boundary, plus a raw header list and content kept as bytes,
 * a file path or a stream. The setters split incoming header values into these fields, and c()
 * rebuilds the header list from the fields plus the extra headers kept in sd, so d() returns
 * either the parsed list or a generated one. A part created unloaded with an owning ibp41e2
 * fetches its content lazily: LoadContent asks the owner to copy the source range starting at u
 * with length v. Until then j() estimates the size from that range.
 */
using System;
using System.Collections;
using System.IO;
using nsoftware.core.j2cs;


namespace nsoftware.core {
	
	
	internal class ibp41au : ibp41x, System.ICloneable {
	    /// <summary>
	    /// A default part is marked loaded and has no owner, so LoadContent never calls out and
	    /// content comes only from the setters.
	    /// </summary>
	    public ibp41au() : this(true, (ibp41e2) null)
	    {
	    }

        /// <summary>
        /// Passing loaded=false with a parser defers the content to that parser; ibp41e2 creates
        /// its message and every parsed part this way.
        /// </summary>
        public ibp41au(bool loaded, ibp41e2 parser)
        {
            contentLoaded = loaded;
            owner = parser;
        }
	    
	    /// <summary>
	    /// Indexed by the integer encoding held in r (0 7bit, 1 quoted-printable, 2 base64, 3 8bit,
	    /// 4 binary); a(int) and h(string) use it to keep r and the name in sk in step.
	    /// </summary>
	    private static string[] transferEncodings;

        /// <summary>
        /// Keyed by lower-case file extension, each value a two-element array of content type and
        /// an entry of transferEncodings; f(fileName) reads it when no type is set.
        /// </summary>
        private static Hashtable extensionTypes;
	    
	    static ibp41au()
	    {
	        string[] encodings = new string[5];
	        encodings[0] = "7bit";
	        encodings[1] = "quoted-printable";
	        encodings[2] = "base64";
	        encodings[3] = "8bit";
	        encodings[4] = "binary";
	        transferEncodings = encodings;
	        extensionTypes = new Hashtable();
            SystemHelper.a(extensionTypes, "htm", new string[] { "text/html", transferEncodings[1] });
            SystemHelper.a(extensionTypes, "txt", new string[] { "text/plain", transferEncodings[1] });
            SystemHelper.a(extensionTypes, "jpg", new string[] { "image/jpg", transferEncodings[2] });
            SystemHelper.a(extensionTypes, "gif", new string[] { "image/gif", transferEncodings[2] });
            SystemHelper.a(extensionTypes, "bmp", new string[] { "image/bmp", transferEncodings[2] });
            SystemHelper.a(extensionTypes, "pdf", new string[] { "application/pdf", transferEncodings[2] });
            SystemHelper.a(extensionTypes, "exe", new string[] { "application/stream", transferEncodings[2] });
	    }
	    
	    /// <summary>
	    /// Full header list returned by d(); it is rebuilt by c() only when empty.
	    /// </summary>
	    protected internal ibp41d sb = new ibp41d();
	    
	    /// <summary>
	    /// Holds only the headers the fields cannot regenerate, so c() can append them again after
	    /// the standard ones.
	    /// </summary>
	    protected internal ibp41d sd = new ibp41d();
	    
	    /// <summary>
	    /// All text fields start empty rather than null, because the builders and setters test
	    /// Length. se is the bare content type, sf the other Content-Type parameters, sg the
	    /// Content-ID, sh the disposition type, sj the other disposition parameters, sk the
	    /// encoding name, sl the filename, sm the name, sn the content file path and so the
	    /// boundary.
	    /// </summary>
	    protected internal String se = "";
	    
	    protected internal String sf = "";
	    
	    protected internal String sg = "";
	    
	    protected internal String sh = "";
	    
	    protected internal String sj = "";
	    
	    protected internal String sk = "";
	    
	    protected internal String sl = "";
	    
	    protected internal String sm = "";
	    
	    protected internal String sn = "";
	    
	    protected internal String so = "";
	    
	    /// <summary>
	    /// When set, this stream takes precedence as the content source for writing and for j().
	    /// </summary>
	    protected internal StreamConnection sp = null;
	    
	    protected internal StreamConnection sq = null;
	    
	    /// <summary>
	    /// Content bytes; ibp41e2 also keeps the source file name or the written output in its
	    /// message's sr.
	    /// </summary>
	    public byte[] sr = ibp41x.ho;
	    
	    /// <summary>
	    /// Index into transferEncodings, or -1 when the encoding name matched no entry.
	    /// </summary>
	    public int r = -1;
	    
	    private bool contentLoaded = true;
	    
	    private ibp41e2 owner = null;
	    
	    /// <summary>
	    /// u is the offset of the content in the parsed source and v its length; both stay -1 until
	    /// parsed, and LoadContent resets them to describe the loaded bytes.
	    /// </summary>
	    public long u = -1;
	    
	    public long v = -1;
	    
	    /// <summary> Returns the multipart-boundary.
	    /// </summary>
	    public String e()
	    {
	        return so;
	    }
	    
	    /// <summary> Sets the multipart-boundary.
	    /// </summary>
	    public void  i(String boundary)
	    {
	        // A null boundary is stored as empty so the Length checks in ar and in
	        // ibp41e2.BuildHeaders still work.
	        so = (boundary != null?boundary:"");
	    }
	    
	    /// <summary> Sets the Content-Disposition Disposition-Type.
	    /// </summary>
	    public void  k(String disposition)
	    {
	        // Only a ';' after position 0 splits the value; the text after it goes through l,
	        // which resets sj. A null value throws here.
	        int separator = disposition.IndexOf(";");
	        if (separator > 0)
	        {
	            sh = TextUtil.a(disposition, 0, separator);
	            l(TextUtil.a(disposition, separator + 1));
	        }
	        else
	        {
	            sh = disposition;
	        }
	    }
	    
	    /// <summary> Returns the Content-Disposition Disposition-Type.
	    /// </summary>
	    public String k()
	    {
	        return sh;
	    }
	    
	    /// <summary> Sets the Disposition-Parameters.
	    /// </summary>
	    public void  l(String parameters)
	    {
	        // sj is rebuilt from scratch on every call. sm is shared with the Content-Type name
	        // parameter, so whichever header is applied last wins.
	        sj = "";
	        ibp41d list = HeaderAttribute.a(parameters);
	        for (int i = 0; i < list.c(); i++)
	        {
	            HeaderAttribute parameter = (HeaderAttribute) list.b(i);
	            if (parameter.c("filename"))
	            {
	                sl = parameter.a();
	            }
	            else if (parameter.c("name"))
	            {
	                sm = parameter.a();
	            }
	            else
	            {
	                if (sj.Length > 0)
	                {
	                    sj += "; ";
	                }
	                sj += parameter.ToString();
	            }
	        }
	    }
	    
	    /// <summary> Returns the Content-Disposition Disposition-Parameters.
	    /// </summary>
	    public String n()
	    {
	        // o() puts name and filename back in front of the leftover parameters in sj.
	        return o();
	    }
	    
	    /// <summary> Sets the Content-ID.
	    /// </summary>
	    public void  g(String contentId)
	    {
	        sg = contentId;
	    }
	    
	    /// <summary> Returns the Content-ID.
	    /// </summary>
	    public String h()
	    {
	        return sg;
	    }
	    
	    /// <summary> Sets the Content-Type Content-Type.
	    /// </summary>
	    public void  d(String contentType)
	    {
	        // Same split rule as k(String): a ';' at index 0 or no ';' at all leaves the whole
	        // value in se.
	        int separator = contentType.IndexOf(";");
	        if (separator > 0)
	        {
	            se = TextUtil.a(contentType, 0, separator);
	            b(TextUtil.a(contentType, separator + 1));
	        }
	        else
	        {
	            se = contentType;
	        }
	    }
	    
	    /// <summary> Returns the Content-Type content-type.
	    /// </summary>
	    public String i()
	    {
	        return se;
	    }
	    
	    /// <summary> Returns the Content-Type Content-Type-Parameters.
	    /// </summary>
	    public String b()
	    {
	        return ar();
	    }
	    
	    /// <summary> Sets the Content-Type-Parameters.
	    /// </summary>
	    public void  b(String parameters)
	    {
	        // The boundary found here overrides any value given to i(String) earlier.
	        sf = "";
	        ibp41d list = HeaderAttribute.a(parameters);
	        for (int i = 0; i < list.c(); i++)
	        {
	            HeaderAttribute parameter = (HeaderAttribute) list.b(i);
	            if (parameter.c("name"))
	            {
	                sm = parameter.a();
	            }
	            else if (parameter.c("boundary"))
	            {
	                so = parameter.a();
	            }
	            else
	            {
	                if (sf.Length > 0)
	                {
	                    sf += "; ";
	                }
	                sf += parameter.ToString();
	            }
	        }
	    }
	    
	    /// <summary> Sets the content-transfer-encoding.
	    /// </summary>
	    public void  a(int encoding)
	    {
	        r = encoding;
	        // An out-of-range index keeps r but empties sk, so c() then emits no
	        // Content-Transfer-Encoding header.
	        sk = (encoding >= 0 && encoding < transferEncodings.Length?transferEncodings[encoding]:"");
	    }
	    
	    /// <summary> Retrieves the current content-transfer-encoding.
	    /// </summary>
	    public int q()
	    {
	        return r;
	    }
	    
	    /// <summary> Sets the Content-Transfer-Encoding.
	    /// </summary>
	    public void  h(String encoding)
	    {
	        sk = encoding;
	        // sk keeps the given name even when no entry matches and r stays -1.
	        r = - 1;
	        for (int i = 0; i < transferEncodings.Length; i++)
	        {
	            if (TextUtil.b(transferEncodings[i], encoding))
	            {
	                r = i;
	                break;
	            }
	        }
	    }
	    
	    /// <summary> Returns the Content-Transfer-Encoding.
	    /// </summary>
	    public String g()
	    {
	        return sk;
	    }
	    
	    /// <summary> Sets the Content-Disposition filename.
	    /// </summary>
	    public void  f(String fileName)
	    {
	        sl = fileName;
	        // Type inference runs only when no Content-Type is set yet and the name contains a
	        // '.'. For example, "Photo.JPG" lowers to "jpg", giving image/jpg and encoding name
	        // base64 with r 2. "notes.xyz" gives application/octet-stream and leaves the encoding
	        // unchanged. Exceptions are swallowed, leaving whatever was set before the failure.
	        int dot = fileName.LastIndexOf('.');
	        if (se.Length == 0 && dot > - 1)
	        {
	            try
	            {
	                String extension = TextUtil.a(fileName, dot + 1).ToLower();
	                String[] typeInfo = (String[]) SystemHelper.a(extensionTypes, extension);
	                if (typeInfo != null)
	                {
	                    d(typeInfo[0]);
	                    h(typeInfo[1]);
	                }
	                else
	                {
	                    d("application/octet-stream");
	                }
	            }
	            catch (System.Exception)
	            {
	            }
	        }
	        // Leftover disposition parameters are cleared on every call, whether or not a type was
	        // inferred.
	        sj = "";
	    }
	    
	    /// <summary> Sets the Content-Disposition name.
	    /// </summary>
	    public virtual void  c(String name)
	    {
	        sm = name;
	    }
	    
	    /// <summary> Returns the Content-Disposition name.
	    /// </summary>
	    public String m()
	    {
	        return sm;
	    }
	    
	    /// <summary> Sets the MIMEPart headers.
	    /// 
	    /// The Content-Type and Content-Disposition headers are parsed, and their properties are set appropriately.
	    /// </summary>
	    public void  a(ibp41d headers)
	    {
	        // applyProperties=true means Content-Type, Content-ID, Content-Disposition and
	        // Content-Transfer-Encoding also update the fields.
	        a(headers, true);
	    }
	    
	    /// <summary> Sets the MIMEPart headers.
	    /// </summary>
	    public void  a(ibp41d headers, bool applyProperties)
	    {
	        a(headers, applyProperties, false);
	    }
	    
	    /// <summary> Sets the MIMEPart headers.
	    /// </summary>
	    public void  a(ibp41d headers, bool applyProperties, bool isMessage)
	    {
	        // Both lists are emptied first, so the call replaces all headers rather than adding to
	        // them.
	        sd.Clear();
	        sb.Clear();
	        for (int i = 0; i < headers.c(); i++)
	        {
	            ibp41lk header = (ibp41lk) headers.b(i);
	            bool standard = true;
	            if (header.b("Content-Type"))
	            {
	                if (applyProperties)
	                {
	                    d(header.a());
	                }
	            }
	            else if (header.b("Content-ID"))
	            {
	                if (applyProperties)
	                {
	                    g(header.a());
	                }
	            }
	            else if (header.b("Content-Disposition"))
	            {
	                if (applyProperties)
	                {
	                    k(header.a());
	                }
	            }
	            else if (header.b("Content-Transfer-Encoding"))
	            {
	                if (applyProperties)
	                {
	                    h(header.a());
	                }
	            }
	            else if (!(header.b("MIME-Version") && !isMessage))
	            {
	                standard = false;
	            }
	            // Every header stays in sb in input order; non-standard ones are also copied to sd
	            // so c() can reproduce them.
	            if (standard)
	            {
	                sb.Add(header);
	            }
	            else
	            {
	                sd.a(header);
	                sb.Add(header);
	            }
	        }
	    }
	    
	    /// <summary> Returns the MIMEPart headers.
	    /// </summary>
	    public ibp41d d()
	    {
	        // The setters never clear sb, so after a(headers) the parsed list is returned even if
	        // fields change later; generation happens only while sb is empty.
	        if (sb.c() == 0)
	        {
	            c();
	        }
	        return sb;
	    }
	    
	    /// <summary> Sets the MIMEPart headers from a string.
	    /// </summary>
	    public void  j(String text)
	    {
	        ibp41d headers = new ibp41d();
	        // Parsed headers always apply to the fields and replace the existing list.
	        ibp41do.b(headers, text);
	        a(headers);
	    }
	    
	    /// <summary> Returns the MIMEPart headers in human-readable form.
	    /// </summary>
	    public String p()
	    {
	        return ibp41do.a(d());
	    }
	    
	    /// <summary> Sets the MIMEPart contents.
	    /// 
	    /// Input:
	    /// path -- a string containing the local path of the file to be used as the source for the contents.
	    /// </summary>
	    public void  e(String path)
	    {
	        // With no encoding or type yet, the part defaults to encoding index 2 and an
	        // attachment disposition, and the name derived from the path becomes both name and
	        // filename. Because a(2) runs before f, a known extension can still replace the
	        // encoding, while an unknown one keeps base64.
	        if (path == null)
	        {
	            sn = "";
	        }
	        else
	        {
	            sn = path;
	            if (sk.Length == 0 && se.Length == 0)
	            {
	                String fileName = new ibp41f(path).f();
	                a(2);
	                c(fileName);
	                k("attachment");
	                f(fileName);
	            }
	        }
	    }
	    
	    /// <summary> Gets the MIMEPart contents.
	    /// </summary>
	    public String l()
	    {
	        // For an unloaded part this first makes the owner write the content to a temp file,
	        // whose path then lands in sn through e(String).
	        LoadContent(true);
	        return sn;
	    }
	    
	    /// <summary> Sets the MIMEPart contents.
	    /// </summary>
	    public void  a(byte[] data)
	    {
	        // Null becomes ibp41x.ho. Classification runs only with no encoding or type set.
	        sr = data != null?data:ibp41x.ho;
	        if (sk.Length == 0 && se.Length == 0)
	        {
	            bool highBit = false, binary = false;
	            // The scan runs from the last byte backwards. Any control byte other than CR, LF
	            // or TAB marks the data binary and stops the scan; any byte above '~' sets
	            // highBit. For example, "Hi\r\n" sets neither, giving index 2 and text/plain. High
	            // bytes without control bytes give index 1 and text/plain. Binary data gives index
	            // 2 and application/octet-stream.
	            for (int i = sr.Length - 1; i >= 0; i--)
	            {
	                char ch = (char) sr[i];
	                if (ch < ' ' && ch != '\r' && ch != '\n' && ch != '\t')
	                {
	                    highBit = false;
	                    binary = true;
	                    break;
	                }
	                if (ch > '~')
	                {
	                    highBit = true;
	                }
	            }
	            a(highBit?1:2);
	            // se is assigned directly, not through d(String), so no parameter parsing happens
	            // here.
	            se = (binary?"application/octet-stream":"text/plain");
	        }
	        // Marking the part loaded stops LoadContent from later replacing these bytes with the
	        // owner's data.
	        contentLoaded = true;
	    }
	    
	    private void  LoadContent(bool toFile)
	    {
	        // Runs at most once, because the owner is dropped afterwards. u and v are reset so j()
	        // reports the loaded length instead of the source range.
	        if (!contentLoaded && owner != null)
	        {
	            owner.a(this, toFile);
	            contentLoaded = true;
	            owner = null;
	            u = 0;
	            v = sr.Length;
	        }
	    }
	    
	    /// <summary> Returns the MIMEPart size.
	    /// </summary>
	    public int j()
	    {
	        // Size precedence is the stream, then the content file's length, then v if positive,
	        // then sr. A failing stream size reports 0.
	        if (contentLoaded)
	        {
	            if (sp != null)
	            {
	                try
	                {
	                    return (int) sp.b();
	                }
	                catch (System.Exception)
	                {
	                    return 0;
	                }
	            }
	            else if (sn.Length > 0)
	            {
	                return (int) new ibp41f(sn).c();
	            }
	            else
	            {
	                return (int) (v > 0?v:sr.Length);
	            }
	        }
	        else
	        {
	            // For an unloaded part with r 2 (base64), the size is estimated as three quarters
	            // of the raw range: v 400 gives 300. Otherwise v is returned as is, which is -1 if
	            // the part was never parsed.
	            switch (r)
	            {
	                
	                case 2: 
	                    return (int) (v * 3 / 4);
	                
	                default: 
	                    return (int) v;
	                
	            }
	        }
	    }
	    
	    /// <summary> Returns the MIMEPart Content-Type headers as a human-readable string.
	    /// </summary>
	    protected internal virtual String ar()
	    {
	        // The order is boundary, then name, then the leftover parameters, with "; " added only
	        // after an earlier item. For example, so "b1" and sm "a.txt" give boundary="b1";
	        // name="a.txt".
	        ibp41a builder = new ibp41a();
	        if (so.Length > 0)
	        {
	            builder.a("boundary=\"" + so + "\"");
	        }
	        if (sm.Length > 0)
	        {
	            if (builder.a() > 0)
	            {
	                builder.a("; ");
	            }
	            builder.a("name=\"" + sm + "\"");
	        }
	        if (sf.Length > 0)
	        {
	            if (builder.a() > 0)
	            {
	                builder.a("; ");
	            }
	            builder.a(sf);
	        }
	        return builder.b();
	    }
	    
	    /// <summary> Returns the MIMEPart Content-Disposition headers as a human-readable string.
	    /// </summary>
	    protected internal virtual String o()
	    {
	        // Same pattern: name, then filename, then leftover disposition parameters.
	        String name = sm, fileName = sl;
	        ibp41a builder = new ibp41a();
	        if (name.Length > 0)
	        {
	            builder.a("name=\"" + name + "\"");
	        }
	        if (fileName.Length > 0)
	        {
	            if (builder.a() > 0)
	            {
	                builder.a("; ");
	            }
	            builder.a("filename=\"" + fileName + "\"");
	        }
	        if (sj.Length > 0)
	        {
	            if (builder.a() > 0)
	            {
	                builder.a("; ");
	            }
	            builder.a(sj);
	        }
	        return builder.b();
	    }
	    
	    /// <summary> Sets the header-fields for the MIMEPart based upon its attributes.
	    /// </summary>
	    protected internal virtual void  c()
	    {
	        // The header order is Content-Id, Content-Disposition, Content-Type and
	        // Content-Transfer-Encoding, each only when non-empty, followed by the extras from sd.
	        sb.Clear();
	        String contentId = h();
	        if (contentId.Length > 0)
	        {
	            sb.a(new ibp41lk("Content-Id", contentId));
	        }
	        String disposition = k();
	        if (disposition.Length > 0)
	        {
	            String dispositionParams = n();
	            if (dispositionParams.Length > 0)
	            {
	                disposition = disposition + "; " + dispositionParams;
	            }
	            sb.a(new ibp41lk("Content-Disposition", disposition));
	        }
	        String contentType = i();
	        if (contentType.Length > 0)
	        {
	            String typeParams = this.b();
	            if (typeParams.Length > 0)
	            {
	                contentType = contentType + "; " + typeParams;
	            }
	            sb.a(new ibp41lk("Content-Type", contentType));
	        }
	        String encoding = g();
	        if (encoding.Length > 0)
	        {
	            sb.a(new ibp41lk("Content-Transfer-Encoding", encoding));
	        }
	        for (int i = 0; i < sd.c(); i++)
	        {
	            ibp41lk header = (ibp41lk) sd.b(i);
	            sb.a(header);
	        }
	    }
	    
	    /// <summary> Returns a Stream object from which the MIMEPart contents can be read.
	    /// </summary>
	    public StreamConnection f()
	    {
	        return sp;
	    }
	    
	    public virtual Object Clone()
	    {
            // MemberwiseClone is shallow, so a clone shares sb, sd, sr and the streams with the
            // original.
            return MemberwiseClone();
	    }
	}
}
