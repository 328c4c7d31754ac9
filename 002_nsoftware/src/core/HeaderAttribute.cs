/*
 * Parses delimiter-separated name=value parameter text into a list of HeaderAttribute objects and
 * looks parameters up by name. ParseAttributes scans the characters with a two-state loop and
 * trims names and values through trim. It then merges RFC 2231 continuation segments and
 * percent-decodes them in their declared charset. hasParam and getParamValue walk the list in
 * order, so the first match wins.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{

/* This is an internal class and is subject to change without notice. */
internal class HeaderAttribute
{
    /// <summary>
    /// Narrows the range [start, end) before building the string. Whitespace is trimmed before
    /// quotes so that quotes behind spaces are still found, and only one leading and one trailing
    /// quote are removed: for buf ` "a b" ` with both flags the result is a b.
    /// </summary>
    private static String trim(char[] buf, int start, int end,
                               bool trimWhitespace, bool trimQuotes)
    {
        if (trimWhitespace)
        {
            while (start < buf.Length && Char.IsWhiteSpace(buf[start])) start++;
            while (end > start && Char.IsWhiteSpace(buf[end - 1])) end--;
        }
        
        if (trimQuotes)
        {
            if (start < end && buf[start] == '\"') start++;
            if (start < end && buf[end - 1] == '\"') end--;
        }
        
        return (new string(buf, start, end - start));
    }
    
    public static ibp41d ParseAttributes(String s)
    {
        return ParseAttributes(s, ';');
    }
    
    public static ibp41d ParseAttributes(String s, char delimiter)
    {
        ibp41d ret = new ibp41d();
        // INIT collects a name up to '=', and IN_NAME collects a value up to an unquoted
        // delimiter. Delimiters seen in INIT are not split on, so "a; b=c" yields a single
        // attribute named "a; b".
        const int INIT = 0, IN_NAME = 1;
        int state = INIT;
        bool inQuotes = false;
        int startChar = 0;
        String name = "", value;
        char[] cBody = new char[0];
        
        if (s != null && s.Length > 0) cBody = s.ToCharArray();

        startChar = 0;
        for (int i = 0; i < cBody.Length; i++)
        {
            char c = cBody[i];
            
            switch (state)
            {   
            case INIT:
                if (c == '=')
                {
                    name = trim(cBody, startChar, i, true, false);
                    startChar = i + 1;
                
                    state = IN_NAME;
                }
                break;

            case IN_NAME:
                // Quotes are tracked only inside values, so x="a;b";y=1 keeps a;b as the value of
                // x.
                if (c == '\"')
                {
                    inQuotes = !inQuotes;
                }
                else if (c == delimiter && !inQuotes)
                {
                    value = trim(cBody, startChar, i, true, true);
                    ret.Add(new HeaderAttribute(name, value));
                    startChar = i + 1;
                    state = INIT;
                }        
                break;
            }
        }
        
        // A value ended by the end of input is added here, while a trailing name with no '=' is
        // dropped.
        if (state == IN_NAME)
        {
            value = trim(cBody, startChar, cBody.Length, true, true);
            ret.Add(new HeaderAttribute(name, value));
        }
        
        // Decode RFC 2231 extended values split over separate attributes
        for (int i = 0; i < ret.Count; i++)
        {
            HeaderAttribute attribute = ((HeaderAttribute)ret.Get(i));
            // Only a name ending in *0* starts a merge. For example, t*0*=us-ascii'en'A and t*1*=B
            // become t=AB.
            if (attribute.GetName().EndsWith("*0*"))
            {
                name = attribute.GetName();
                name = TextUtil.Substring(name, 0, name.Length - 3);
                value = attribute.GetValue();
                int segment = 1;
                // One pass over the list appends name*1*, name*2* and so on as they are met and
                // removes each merged segment. Decrementing i when an earlier entry is removed
                // keeps i on the attribute being rebuilt.
                for (int j = 0; j < ret.Count; j++) {
                    HeaderAttribute attrSegment = ((HeaderAttribute)ret.Get(j));
                    if (attrSegment.nameEquals(name + "*" + segment + "*")) {
                        value += attrSegment.GetValue();
                        ret.Remove((object)j);
                        if (j < i)
                            i--;
                        segment++;
                    }
                }
            
                // The merged text is split at its first two apostrophes into charset, language and
                // encoded data.
                int pos = value.IndexOf('\'', 0);
                int pos2 = value.IndexOf('\'', pos + 1);
                
                String charset = TextUtil.Substring(value, 0, pos);
                String lang = TextUtil.Substring(value, pos + 1, pos2);
                byte[] bytes = TextUtil.encode(TextUtil.Substring(value, pos2 + 1));
                
                ByteBuffer parser = new ByteBuffer();
                parser.setSourceCharset(charset);
                
                // Each %XX sequence becomes one byte through parseHexDigit, and every other byte
                // passes through unchanged. The ByteBuffer, given the charset above, then turns
                // the collected bytes into the new value.
                for (int b = 0; b < bytes.Length; ) {
                    byte c = bytes[b++];
                    if (c == '%') {
                        c = ibp41i6.parseHexDigit(bytes, b);
                        b+= 2;
                    }
                    parser.append((int)c);
                }
            
                attribute.setName(name);
                attribute.setValue(parser.toString());
            }
        }
        
        return (ret);
    }
    
    public static bool hasParam(ibp41d parameters, String name)
    {
        for (int i = 0; i < parameters.Count; i++)
        {
            HeaderAttribute param = (HeaderAttribute)parameters.Get(i);
            if (param.nameEquals(name))
            {
                return true;
            }
        }
        return false;
    }       
    
    /// <summary>
    /// Returns an empty string when no parameter matches, so a missing parameter looks the same as
    /// an empty one unless hasParam is checked.
    /// </summary>
    public static String getParamValue(ibp41d parameters, String param)
    {
        for (int i = 0; i < parameters.Count; i++)
        {
            HeaderAttribute p = (HeaderAttribute)parameters.Get(i);
            if (p.nameEquals(param))
            {
                return p.GetValue();
            }
        }
        return "";
    }   

    private String name = "";
    private String value = "";

    public HeaderAttribute(String name, String value)
    {
        this.name = name;
        this.value = value;
    }

    public void setName(String name)
    {
        this.name = name;
    }

    public String GetName()
    {
        return name;
    }
    
    public void setValue(String value)
    {
        this.value = value;
    }

    public String GetValue()
    {
        return value;
    }

    public bool nameEquals(String n)
    {
        return TextUtil.equals(n, name);
    }

    /// <summary>
    /// Always wraps the value in quotes, without escaping any quotes already in it.
    /// </summary>
    public override String ToString()
    {
        return name + "=\"" + value + "\"";
    }

    // Names the callers use.
    public static ibp41d a(String s)
    {
        return ParseAttributes(s);
    }

    public static String a(ibp41d parameters, String param)
    {
        return getParamValue(parameters, param);
    }

    public static bool b(ibp41d parameters, String name)
    {
        return hasParam(parameters, name);
    }

    public String a()
    {
        return GetValue();
    }

    public String b()
    {
        return GetName();
    }

    public bool c(String n)
    {
        return nameEquals(n);
    }
}
}
