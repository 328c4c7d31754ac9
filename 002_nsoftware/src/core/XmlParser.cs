using System;
using System.Collections;
using nsoftware.core.j2cs;

namespace nsoftware.core
{

class XmlParser : TimedComponent
{
	private int state = 0;
	private char lastChar = '\0';
	private char secondLastChar = '\0';
	private ibp41a contentBuffer = null;
	private ibp41a entityName = null;
	private ibp41a tokenBuffer = null;
	private ibp41a entityValue = null;
	protected internal ibp41a aff = null;
	private String tagName = null;
	private String attributeName = null;
	private bool checkMarkup = false;
	private bool buildDom = false;
	private bool htmlComments = false;
	protected internal ibp41d afl = null;
	protected internal ibp41d afm = null;
	protected internal ibp41d afn = null;
	protected internal Hashtable afo = new Hashtable();
	private String currentXPath = "";
	private bool resolveXPathOnSet = true;
	protected internal ibp41d afr = null;
	protected internal ibp41ha afs = null;
	protected internal ibp41ha x = null;
	private ibp41gs defaultNamespace = null;
	private String extraNameChars = "";
	private String extraWhitespaceChars = "";
	private int prefixErrorFlags = 0;
	private bool flushLines = true;
	private bool inScript = false;
	private int position = 0;
	private int tagStart = 0;
	private IContentHandler handler = null;

	public XmlParser(Object listener, Object owner) : base(owner)
	{
		if(listener is IContentHandler)
			handler = (IContentHandler)listener;
		aff = new ibp41a();
		InitializeState();
	}

	///<summary>
	///<para>Reads or changes one of the parser's configuration settings.
	///</para></summary>
	///<param name="query">
	///<para>The configuration query.
	///</para></param>
	///
	protected internal override String cw(ConfigSetting query)
	{
		if(query.a("IgnoreBadAttributePrefixes"))
		{
			if(query.a())
				return ""+ibp41d4.hx+w();
			else
				c(query.d());
		}
		else if(query.a("IgnoreBadElementPrefixes"))
		{
			if(query.a())
				return ""+ibp41d4.hx+y();
			else
				g(query.d());
		}
		else if(query.a("CacheContent"))
		{
			if(query.a())
				return ""+ibp41d4.hx+n();
			else
				f(query.d());
		}
		else if(query.a("HTMLComments"))
		{
			if(query.a())
				return ""+ibp41d4.hx+htmlComments;
			else
				htmlComments = query.d();
		}
		else if(query.a("ResolveXPathOnSet"))
		{
			if(query.a())
				return ""+ibp41d4.hx+resolveXPathOnSet;
			else
				resolveXPathOnSet = query.d();
		}
		else
			return base.cw(query);
		return ibp41d4.hx;
	}

	///<summary>
	///<para>Sets whether an attribute prefix that cannot be resolved throws an error.
	///</para></summary>
	public void c(bool value)
	{
		prefixErrorFlags = value ? prefixErrorFlags | 1 : prefixErrorFlags & ~1;
	}
	///<summary>
	///<para>Tells whether an attribute prefix that cannot be resolved throws an error.
	///</para></summary>
	public bool w()
	{
		return ((prefixErrorFlags & 1) != 0);
	}
	///<summary>
	///<para>Sets whether an element prefix that cannot be resolved is ignored instead of throwing an error.
	///</para></summary>
	public void g(bool value)
	{
		prefixErrorFlags = value ? prefixErrorFlags & ~2 : prefixErrorFlags | 2;
	}
	///<summary>
	///<para>Tells whether an element prefix that cannot be resolved is ignored instead of throwing an error.
	///</para></summary>
	public bool y()
	{
		return ((prefixErrorFlags & 2) == 0);
	}

	private void InitializeState()
	{
		state = 0;
		lastChar = ' ';
		secondLastChar = ' ';
		inScript = false;
		contentBuffer = new ibp41a();
		entityName = new ibp41a(16);
		tokenBuffer = new ibp41a(16);
		entityValue = new ibp41a(16);
		tagName = "";
		attributeName = "";
		position = 0;
		tagStart = 0;
		afl = new ibp41d();
		afm = new ibp41d();
		afs = null;
		x = null;
		afr = new ibp41d();
		afn = new ibp41d();
		defaultNamespace = new ibp41gs("", "");
		if(aff != null)
			aff.b(0);
		bi("utf-8");
	}

	///<summary>
	///<para>Returns the value of an attribute of the current node.
	///</para></summary>
	///<param name="name">
	///<para>The name of the attribute to return.
	///</para></param>
	///
	internal String s(String name)
	{
		int index = 0;
		while(index < afr.c())
		{
			ibp41je attribute = (ibp41je)afr.b(index);
			if(attribute.c().Equals(name))
				return attribute.b();
			index++;
		}
		return "";
	}

	///<summary>
	///<para>Returns the value of an attribute of the current node.
	///</para></summary>
	///<param name="name">
	///<para>An attribute name.
	///</para></param>
	///
	public String o(String name)
	{
		return s(name);
	}

	///<summary>
	///<para>Parses a document or fragment.
	///</para></summary>
	///<param name="text">
	///<para>The document or fragment to parse.
	///</para></param>
	///
	public void q(String text)
	{
		p(text);
	}

	///<summary>
	///<para>Resets the parser.
	///</para></summary>
	public void d()
	{
		s();
	}

	///<summary>
	///<para>Sets whether the parser keeps a copy of the raw content it reads.
	///</para></summary>
	///<param name="value">
	///<para><code>true</code> if the parser should keep the raw content; otherwise <code>false</code>.
	///</para></param>
	///
	public void f(bool value)
	{
		aff = value ? new ibp41a(65536) : null;
	}

	///<summary>
	///<para>Tells whether the parser keeps a copy of the raw content it reads.
	///</para></summary>
	///<returns>
	///<para><code>true</code> if the parser keeps the raw content; otherwise <code>false</code>.
	///</para></returns>
	///
	public bool n()
	{
		return (aff != null);
	}

	///<summary>
	///<para>Returns the list of attributes of the current node.
	///</para></summary>
	///<returns>
	///<para>An ibp41d containing the attributes of the current node, or of the element just parsed when no node is selected.
	///</para></returns>
	///
	public ibp41d q()
	{
		return ((x != null) ? x.g : afr);
	}

	internal void a(String localName, String namespaceUri, String prefix, String value)
	{
		afr.Add(new ibp41je(localName, namespaceUri, prefix, value));
	}

	///<summary>
	///<para>Returns the number of namespaces declared on the current element.
	///</para></summary>
	///<returns>
	///<para>The number of namespace declarations in the current element.
	///</para></returns>
	///
	public int r()
	{
		return afn.c();
	}

	///<summary>
	///<para>Enables building a node tree for new parse operations. Enabling it also turns on markup checking.
	///</para></summary>
	///<param name="value">
	///<para><code>true</code> to build a node tree for the parsed data; <code>false</code> not to build the tree.
	///</para></param>
	///
	public void d(bool value)
	{
		buildDom = value;
		if(value)
			checkMarkup = true;
	}
	///<summary>
	///<para>Sets whether the parser checks the markup and resolves namespaces.
	///</para></summary>
	///<param name="value">
	///<para>true if the parser should check the input.
	///</para></param>
	///
	public void e(bool value)
	{
		checkMarkup = value;
	}

	///<summary>
	///<para>Feeds a document or fragment to the parser.
	///</para></summary>
	///<param name="text">
	///<para>The document or fragment to parse.
	///</para></param>
	///
	public void p(String text)
	{
		int length = text.Length;
		for(int index = 0; index < length; index++)
			f(text[index]);
	}

	///<summary>
	///<para>Resets the object for a new parse operation.
	///</para></summary>
	public virtual void s()
	{
		FlushContent(0);
		InitializeState();
		currentXPath = "";
		d(null);
	}

	///<summary>
	///<para>Returns the raw inner content of the current element.
	///</para></summary>
	///<returns>
	///<para>The raw content of the current element, or an empty string if no node is selected or no raw content is kept.
	///</para></returns>
	///
	public String p()
	{
		if(x == null || aff == null)
			return "";
		return a(x.i, x.j);
	}

	///<summary>
	///<para>Returns a part of the kept raw content.
	///</para></summary>
	///<param name="start">
	///<para>An integer.
	///</para></param>
	///<param name="end">
	///<para>An integer.
	///</para></param>
	///
	public String a(int start, int end)
	{
		return TextUtil.a(aff, start, end);
	}

	///<summary>
	///<para>Returns the text of the current node.
	///</para></summary>
	///<returns>
	///<para>The text of the current node, or an empty string if no node is selected.
	///</para></returns>
	///
	public String u()
	{
		if(x == null)
			return "";
		return x.e();
	}

	///<summary>
	///<para>Returns the name of the current node.
	///</para></summary>
	///<returns>
	///<para>The name of the current node, or an empty string if no node is selected.
	///</para></returns>
	///
	public String o()
	{
		if(x == null)
			return "";
		return x.c();
	}

	///<summary>
	///<para>Returns the local name of the current node.
	///</para></summary>
	///<returns>
	///<para>The local name of the node, or an empty string if no node is selected.
	///</para></returns>
	///
	public String v()
	{
		if(x == null || x.b() == null)
			return "";
		return x.b().e();
	}

	///<summary>
	///<para>Returns the type of the current node.
	///</para></summary>
	///<returns>
	///<para>The node type, or 0 if no node is selected.
	///</para></returns>
	///
	public int m()
	{
		if(x == null)
			return 0;
		return x.a();
	}

	///<summary>
	///<para>Returns the content of the current node.
	///</para></summary>
	///<returns>
	///<para>The content of the current node, or an empty string if no node is selected.
	///</para></returns>
	///
	public String t()
	{
		if(x == null)
			return "";
		return x.h.b();
	}

	///<summary>
	///<para>Tests whether the specified node exists, without selecting it.
	///</para></summary>
	///<param name="path">
	///<para>A path expression pointing to the node to test.
	///</para></param>
	///<returns>
	///<para><code>true</code> if the node exists; otherwise <code>false</code>
	///</para></returns>
	///
	public bool i(String path)
	{
		if(path == null || path.Equals("") || path.Equals("."))
			return false;
		if(afs == null)
			return false;
		return (l(path) != null);
	}

	///<summary>
	///<para>Finds the node at the given path, starting at the root for absolute paths or when no node is selected.
	///</para></summary>
	///<param name="path">
	///<para>A path expression pointing to the node.
	///</para></param>
	///
	public ibp41ha l(String path)
	{
		ibp41r steps = new ibp41r(path, "/");
		bool fromRoot = path.StartsWith("/") || x == null;
		ibp41ha node = x;
		if(fromRoot)
			node = afs;
		if(steps.c() && node != null)
			node = node.a(steps, fromRoot);
		return node;
	}

	///<summary>
	///<para>Selects the specified node and throws an error if it does not exist.
	///</para></summary>
	///<param name="path">
	///<para>A path expression pointing to the node to select.
	///</para></param>
	///
	public void j(String path)
	{
		if(!h(path))
			throw new LibraryException(207, "Invalid XPath.");
	}

	///<summary>
	///<para>Tests whether the specified node exists.
	///</para><para>If the node exists, it becomes the current node.
	///</para></summary>
	///<param name="path">
	///<para>A path expression pointing to the node to select.
	///</para></param>
	///<returns>
	///<para><code>true</code> if the node exists; otherwise <code>false</code>
	///</para></returns>
	///
	public bool h(String path)
	{
		if(path == null || path.Equals("") || path.Equals("."))
			return false;
		if(afs == null)
			throw new LibraryException(210, "DOM tree unavailable (set BuildDOM to true and reparse).");
		ibp41ha node = l(path);
		if(node != null)
		{
			x = node;
			afr = x.g;
			afn = x.amo;
			if(resolveXPathOnSet)
				path = node.d();
			currentXPath = path;
		}
		return (node != null);
	}

	///<summary>
	///<para>Used to determine if a character is whitespace.
	///</para></summary>
	///<param name="ch">
	///<para>The character to test
	///</para></param>
	///<returns>
	///<para>true if the given character is whitespace and false otherwise.
	///</para></returns>
	///
	private bool IsWhitespace(char ch)
	{
		switch(ch)
		{
		case ' ':
		case '\t':
		case '\n':
		case '\r':
		case '\f':
			return true;
		}
		return (extraWhitespaceChars.IndexOf(ch)) != -1;
	}

	///<summary>
	///<para>Used to determine if a character may be part of a name.
	///</para></summary>
	///<param name="ch">
	///<para>The character to test
	///</para></param>
	///<returns>
	///<para>true if the given character may be part of a name.
	///</para></returns>
	private bool IsNameChar(char ch)
	{
		return (ch >= 'A' && ch <= 'Z') || (ch >= 'a' && ch <= 'z') ||
			(ch >= '0' && ch <= '9') || ch == '.' || ch == '-' || ch == '_' || ch == ':' ||
			(extraNameChars.IndexOf(ch) != -1);
	}

	///<summary>
	///<para>Used to determine if a buffered name is valid; every name is accepted.
	///</para></summary>
	///<param name="name">
	///<para>The buffer to check
	///</para></param>
	private bool IsValidName(ibp41a name)
	{
		return true;
	}

	///<summary>
	///<para>Adds a character to the content buffer.
	///</para></summary>
	///<param name="ch">
	///<para>The character to add.
	///</para></param>
	private void AppendContent(char ch)
	{
		contentBuffer.a(ch);
	}

	///<summary>
	///<para>Adds a string to the content buffer.
	///</para></summary>
	///<param name="text">
	///<para>The string to add.
	///</para></param>
	private void AppendContent(String text)
	{
		contentBuffer.a(text);
	}

	///<summary>
	///<para>Reports the buffered content.
	///</para></summary>
	///<param name="mode">
	///<para>0 = character data, 1 = whitespace, 2 = character data followed by its trailing whitespace reported separately, 3 = character data without its trailing whitespace, which stays buffered
	///</para></param>
	private void FlushContent(int mode)
	{
		if(contentBuffer.a() == 0)
			return;
		String text;
		switch(mode)
		{
		case 0:
			text = contentBuffer.b();
			b6(text);
			if(buildDom && afs != null)
				afs.h.a(text);
			break;
		case 1:
			b7(contentBuffer.b());
			break;
		case 2:
		{
			///<var>Iterate backwards the buffer and exclude whitespaces from the end of content</var>
			int end;
			for(end = contentBuffer.a(); end > 0 && IsWhitespace(TextUtil.b(contentBuffer, end - 1)); end = end - 1);
			if(end > 0)
			{
				text = TextUtil.a(contentBuffer, 0, end);
				b6(text);
				if(buildDom && afs != null)
					afs.h.a(text);
			}
			if(end < contentBuffer.a())
				b7(TextUtil.a(contentBuffer, end));
			break;
		}
		case 3:
		{
			///<var>Iterate backwards the buffer and exclude whitespaces from the end of content</var>
			int end;
			for(end = contentBuffer.a(); end > 0 && IsWhitespace(TextUtil.b(contentBuffer, end - 1)); end = end - 1);
			if(end > 0)
			{
				text = TextUtil.a(contentBuffer, 0, end);
				b6(text);
				if(buildDom && afs != null)
					afs.h.a(text);
			}
			contentBuffer = new ibp41a(TextUtil.a(contentBuffer, end));
			return;
		}
		}
		contentBuffer.b(0);
	}

	///<summary>
	///<para>Flush an entity reference.
	///</para></summary>
	///<param name="ch">
	///<para>The character that ended the entity reference.
	///</para></param>
	private void FlushEntity(char ch)
	{
		///<var>Flush eventual content before this entity.</var>
		FlushContent(0);
		entityValue.b(0);
		String name = entityName.b();
		if(buildDom)
		{
			///<var>Resolve character that corresponds to entity.</var>
			if(name.Equals("lt"))
				entityValue.a("<");
			else if(name.Equals("gt"))
				entityValue.a(">");
			else if(name.Equals("amp"))
				entityValue.a("&");
			else if(name.Equals("apos"))
				entityValue.a("'");
			else if(name.Equals("quot"))
				entityValue.a("\"");
			else if(name.StartsWith("#"))
			{
				try
				{
					char value = (char)(int.Parse(TextUtil.a(name, 1)));
					entityValue.a(value);
				}
				catch(Exception)
				{
				}
			}
		}
		if(entityValue.a() == 0)
		{
			///<var>Don't resolve the entity, keep it as written; the ';' is kept only if it was present.</var>
			entityValue.a('&');
			entityValue.a(name);
			if(ch == ';')
				entityValue.a(ch);
		}
		a(name, entityValue);
		entityName.b(0);
	}

	private void StartTag()
	{
		FlushContent(0);
		///<var>Capture the tag name</var>
		tagName = tokenBuffer.b();
		tokenBuffer.b(0);
		attributeName = "";
		PushScope();
		if(checkMarkup)
			afl.a(tagName);
	}

	private void EndAttributeName()
	{
		attributeName = tokenBuffer.b();
		tokenBuffer.b(0);
	}

	private void EndAttribute()
	{
		///<var>Check for namespace declaration</var>
		if(checkMarkup && attributeName.StartsWith("xmlns"))
		{
			///<var>Determine the attribute prefix</var>
			String prefix = "";
			int colon = attributeName.IndexOf(":");
			if(colon > 0)
				prefix = TextUtil.a(attributeName, colon + 1);
			///<var>Get namespace URI without resolving default namespace "xmlns="</var>
			String uri = tokenBuffer.b();
			ibp41gs mapping = new ibp41gs(uri, prefix);
			if(prefix.Equals("xmlns"))
				defaultNamespace = mapping;
			afn.Add(mapping);
			AddNamespace(mapping);
			///<var>Report the namespace mapping to the app</var>
			b(prefix, uri);
		}
		else
		{
			///<var>Resolve attribute qualified name</var>
			ibp41iu qname = null;
			try
			{
				qname = ResolveAttributeName(attributeName);
			}
			catch(LibraryException)
			{
				qname = new ibp41iu(attributeName);
			}
			a(qname.amd, qname.c, qname.b, tokenBuffer.b());
		}
		attributeName = "";
		tokenBuffer.b(0);
	}

	private void EmptyTag()
	{
		///<var>Flush tag name</var>
		tokenBuffer.b(0);
		tokenBuffer.a(tagName);
		///<var>Report callback event</var>
		OpenElement(EmptyElement);
		///<var>Close the node right away as it is an empty tag: "<foo/>"</var>
		CloseElement(EmptyElement);
	}

	///<param name="isEmpty">
	///<para>Determines whether this element is an empty element.
	///</para></param>
	///
	private void OpenElement(bool isEmpty)
	{
		///<var>Flush node name and resolve namespace</var>
		ibp41iu qname = null;
		if(checkMarkup)
			qname = ResolveElementName(tagName);
		else
			qname = new ibp41iu(tagName); // resolving namespaces is optional
		///<var>Remember if this node is a script block</var>
		if(TextUtil.b(tagName, "SCRIPT"))
			inScript = true;
		///<var>Fire callback</var>
		b4(qname.c, qname.amd, tagName, isEmpty);
		///<var>Provide the newly parsed node to the DOM tree</var>
		if(buildDom)
		{
			afs = new ibp41ha(afs, qname, afr, afn, tagStart, position);
		}
		///<var>Get a new list of attributes for the next node</var>
		afr = new ibp41d();
		afn = new ibp41d();
		///<var>We don't need the name anymore so just clear the variable.</var>
		tagName = "";
	}

	///<summary>
	///<para>Closes an element node.
	///</para></summary>
	///<param name="isEmpty">
	///<para>Determines whether the element is an empty element.
	///</para></param>
	///
	private void CloseElement(bool isEmpty)
	{
		///<var>Flush the element's text content</var>
		FlushContent(0);
		///<var>Get the node name from the token buffer</var>
		String name = tokenBuffer.b();
		///<var>Resolve namespace URI and determine local name</var>
		ibp41iu qname = null;
		if(checkMarkup)
			qname = ResolveElementName(name);
		else
			qname = new ibp41iu(name); // resolving namespaces is optional
		///<var>Turn off script flag</var>
		if(inScript && TextUtil.b(name, "SCRIPT"))
			inScript = false;
		///<var>Fire the closing element callback event</var>
		b5(qname.c, qname.amd, name, isEmpty);
		if(buildDom)
		{
			///<var>If we have a DOM tree to build, populate it</var>
			afs.j = position;
			if(isEmpty)
				afs.l = afs.k;
			else
				afs.l = tagStart;
			if(afs.b() != null)
			{
				afs.b().b(afs);
				afs = afs.b();
			}
		}
		if(checkMarkup)
		{
			///<var>Validate nesting of closing elements</var>
			if(afl.b() || !name.Equals(afl.a()))
				throw new LibraryException(201, "Unbalanced element tag.");
			afl.c(afl.c() - 1);
			///<var>Report the end of the element's namespace declarations</var>
			ibp41d scope = (ibp41d)afm.d(afm.c() - 1);
			if(scope != null)
			{
				for(int index = 0; index < scope.c(); index++)
				{
					ibp41gs mapping = (ibp41gs)scope.d(index);
					n(mapping.a());
				}
			}
		}
		///<var>Remove the element's namespace scope</var>
		PopScope();
		///<var>Clear last default namespace mapping</var>
		defaultNamespace = FindNamespace("");
		///<var>Done with the cached variables</var>
		tokenBuffer.b(0);
	}

	private void FlushComment()
	{
		///<var>Flush characterdata</var>
		FlushContent(0);
		///<var>Report the event</var>
		m(tokenBuffer.b());
		///<var>Flush eventual leftovers</var>
		tokenBuffer.b(0);
	}

	private void FlushProcessingInstruction()
	{
		///<var>Flush characterdata</var>
		FlushContent(0);
		///<var>Report the event</var>
		k(tokenBuffer.b());
		///<var>Flush eventual leftovers</var>
		tokenBuffer.b(0);
	}

	private void FlushDeclaration()
	{
		///<var>Flush characterdata</var>
		FlushContent(0);
		///<var>Report the event</var>
		r(tokenBuffer.b());
		///<var>Flush eventual leftovers</var>
		tokenBuffer.b(0);
	}

	private void FlushMarkedSection()
	{
		a(tokenBuffer.b().Trim(), contentBuffer.b());
		///<var>If DOM building mode is ON then update node content with CDATA</var>
		if(buildDom && tokenBuffer.b().Equals("CDATA") && afs != null)
			afs.h.a(contentBuffer);
		///<var>Ok, done with these so reset the buffers.</var>
		tokenBuffer.b(0);
		contentBuffer.b(0);
	}

	///<summary>
	///<para>Resolves the prefix of an element name.
	///</para></summary>
	///<param name="name">
	///<para>The element's qualified name.
	///</para></param>
	///<returns>
	///<para>An ibp41iu containing the fully resolved qualified name.
	///</para></returns>
	///
	private ibp41iu ResolveElementName(String name)
	{
		///<var>Retrieve node name from cache</var>
		ibp41iu qname = GetCachedName(name);
		if(qname != null)
		{
			///<var>Resolve namespace URI</var>
			String uri = ResolveElementPrefix(qname.b);
			if(uri != qname.c)
				qname = b(name, qname.b, qname.amd, uri);
		}
		else
		{
			///<var>Determine prefix and localname of qualified name</var>
			String text = name;
			int colon = text.IndexOf(':');
			String localName = TextUtil.a(text, colon + 1);
			String prefix = "";
			if(colon > 0)
				prefix = TextUtil.a(text, 0, colon);
			///<var>Resolve namespace URI</var>
			String uri = ResolveElementPrefix(prefix);
			qname = b(name, prefix, localName, uri);
		}
		return qname;
	}

	///<summary>
	///<para>Resolves an element's namespace prefix to a namespace URI.
	///</para></summary>
	///<param name="prefix">
	///<para>The prefix to resolve.
	///</para></param>
	///<returns>
	///<para>A String containing the namespace URI associated with the prefix.
	///</para></returns>
	///
	private String ResolveElementPrefix(String prefix)
	{
		ibp41gs mapping = FindNamespace(prefix);
		if(mapping == null)
		{
			///<var>Fire error event</var>
			LibraryException error = new LibraryException(202, "Unknown element prefix (can't find namespace).");
			if((prefixErrorFlags & 2) != 0)
				throw error;
			g(error);
			return "";
		}
		return mapping.a();
	}

	///<summary>
	///<para>Resolves an attribute's namespace prefix to a namespace URI.
	///</para></summary>
	///<param name="prefix">
	///<para>The prefix to resolve.
	///</para></param>
	///<returns>
	///<para>A String containing the namespace URI associated with the prefix.
	///</para></returns>
	///
	private String ResolveAttributePrefix(String prefix)
	{
		if(prefix == null || prefix.Length == 0)
			return "";
		if(prefix.Equals("xml"))
			return "http://www.w3.org/XML/1998/namespace";
		///<var>Retrieve last namespace prefix mapping</var>
		ibp41gs mapping = FindNamespace(prefix);
		if(mapping == null)
		{
			///<var>Fire error event</var>
			LibraryException error = new LibraryException(203, "Unknown attribute prefix (can't find namespace).");
			if((prefixErrorFlags & 1) != 0)
				throw error;
			g(error);
			return "";
		}
		return mapping.a();
	}

	///<summary>
	///<para>Retrieves a qualified name from the name cache.
	///</para></summary>
	///<param name="name">
	///<para>The element or attribute name.
	///</para></param>
	///<returns>
	///<para>The ibp41iu corresponding to the name key.
	///</para></returns>
	///
	private ibp41iu GetCachedName(String name)
	{
		return (ibp41iu)SystemHelper.a(afo, name);
	}

	///<summary>
	///<para>Builds a qualified name.
	///</para></summary>
	///<param name="name">
	///<para>The name as written.
	///</para></param>
	///<param name="prefix">
	///<para>The prefix.
	///</para></param>
	///<param name="localName">
	///<para>The local name.
	///</para></param>
	///<param name="uri">
	///<para>The namespace URI.
	///</para></param>
	///<returns>
	///<para>An ibp41iu corresponding to the Strings passed-in.
	///</para></returns>
	///
	internal ibp41iu b(String name, String prefix, String localName, String uri)
	{
		String key = name;
		if(uri != null && uri.Length > 0)
			key = key + ":" + uri;
		ibp41iu qname = (ibp41iu)SystemHelper.a(afo, key);
		if(qname == null)
		{
			///<var>Allocate a qualified name</var>
			qname = new ibp41iu(prefix, localName, uri, name);
			SystemHelper.a(afo, key, qname);
			///<var>Also cache it under the name alone</var>
			if(uri != null && uri.Length > 0)
				SystemHelper.a(afo, name, qname);
		}
		return qname;
	}

	private void PopScope()
	{
		if(afm.c() > 0)
			afm.c(afm.c() - 1);
	}

	private void PushScope()
	{
		afm.Add(null);
	}

	private void AddNamespace(ibp41gs mapping)
	{
		int last = afm.c() - 1;
		ibp41d scope = (ibp41d)afm.d(last);
		if(scope == null)
		{
			scope = new ibp41d();
			afm.a(scope, last);
		}
		scope.Add(mapping);
	}

	private ibp41gs FindNamespace(String prefix)
	{
		prefix = (prefix == null ? "" : prefix);
		for(int level = afm.c() - 1; level >= 0; level--)
		{
			ibp41d scope = (ibp41d)afm.d(level);
			if(scope != null)
			{
				for(int index = 0; index < scope.c(); index++)
				{
					ibp41gs mapping = (ibp41gs)scope.d(index);
					if(prefix.Equals(mapping.b()))
						return mapping;
				}
			}
		}
		return null;
	}

	///<summary>
	///<para>Resolves the namespace of an attribute found inside an element tag.
	///</para></summary>
	///<param name="name">
	///<para>The qualified attribute name.
	///</para></param>
	///<returns>
	///<para>A resolved attribute name as an ibp41iu.
	///</para></returns>
	///
	private ibp41iu ResolveAttributeName(String name)
	{
		ibp41iu qname = GetCachedName(name);
		if(qname != null)
		{
			///<var>Resolve namespace URI</var>
			String uri = ResolveAttributePrefix(qname.b);
			if(uri != qname.c)
			{
				qname = b(name, qname.b, qname.amd, uri);
			}
		}
		else
		{
			///<var>Determine prefix and localname of qualified name</var>
			String localName = name;
			String prefix = "";
			int colon = name.IndexOf(':');
			if(colon > 0)
			{
				prefix = TextUtil.a(name, 0, colon);
				localName = TextUtil.a(name, colon + 1);
			}
			///<var>Resolve namespace URI</var>
			String uri = ResolveAttributePrefix(prefix);
			qname = b(name, prefix, localName, uri);
		}
		return qname;
	}

	///<summary>
	///<para>Processes the next character of the input.
	///</para></summary>
	///<param name="ch">
	///<para>The current character.
	///</para></param>
	///
	protected internal virtual void f(char ch)
	{
		if(aff != null)
			aff.a(ch);
		position++;
		ProcessChar(ch);
	}

	private void ProcessChar(char ch)
	{
		///<var>Whitespace after a tag ends at the first other character</var>
		if(state == 8 && !IsWhitespace(ch))
		{
			FlushContent(1);
			state = 0;
		}
		///<var>First character after '<'</var>
		else if(state == 2)
		{
			if(checkMarkup && !IsNameChar(ch) && ch != '/' && ch != '?' && ch != '!')
			{
				///<var>Not a tag, treat the '<' as character data</var>
				AppendContent('<');
				state = 0;
				ProcessChar(ch);
				return;
			}
			state = 1;
		}
		switch(state)
		{
		///<var>Handles whitespace following a tag</var>
		case 8:
		{
			AppendContent(ch);
			break;
		}
		///<var>Handles character data</var>
		case 0:
		{
			switch(ch)
			{
			case '&':
				///<var>Found possible entity reference</var>
				entityName.b(0);
				state = 14;
				break;
			case '<':
				tagStart = position - 1;
				FlushContent(2);
				tokenBuffer.b(0);
				state = 2;
				break;
			case '\n':
				AppendContent(ch);
				if(flushLines)
					FlushContent(3);
				break;
			default:
				AppendContent(ch);
				break;
			}
			break;
		}
		///<var>Handles entity and character references found inside character data</var>
		case 14:
		///<var>Handles entity reference found inside unquoted attribute values</var>
		case 15:
		///<var>Handles entity reference found inside single quoted attribute values</var>
		case 16:
		///<var>Handles entity reference found inside double quoted attribute values</var>
		case 17:
		{
			if(!IsNameChar(ch) && ch != '#')
			{
				///<var>Flush entity reference</var>
				FlushEntity(ch);
				///<var>Set the appropriate state</var>
				if(state == 15)
				{
					tokenBuffer.a(entityValue.b());
					state = 7;
				}
				else if(state == 16)
				{
					tokenBuffer.a(entityValue.b());
					state = 11;
				}
				else if(state == 17)
				{
					tokenBuffer.a(entityValue.b());
					state = 12;
				}
				else
				{
					AppendContent(entityValue.b());
					state = 0;
				}
				///<var>Re-process this char now</var>
				if(ch != ';')
				{
					ProcessChar(ch);
					return;
				}
			}
			else
			{
				///<var>Name char, concat possible entity reference</var>
				entityName.a(ch);
			}
			break;
		}
		///<var>Handles tag names</var>
		case 1:
		{
			///<var>Capture tag name</var>
			if(IsNameChar(ch))
			{
				tokenBuffer.a(ch);
				break;
			}
			if(ch == '!')
			{
				///<var>Comment, declaration or marked section</var>
				tokenBuffer.b(0);
				FlushContent(0);
				state = 22;
				break;
			}
			if(ch == '?')
			{
				///<var>Processing instruction (PI)</var>
				tokenBuffer.b(0);
				FlushContent(0);
				state = 21;
				break;
			}
			if(ch == '/' && lastChar == '<')
			{
				///<var>Closing tag</var>
				state = 13;
				break;
			}
			if(!inScript)
			{
				///<var>Check tag name validity</var>
				if(!IsValidName(tokenBuffer))
				{
					///<var>Not a valid tag name, process as character data</var>
					AppendContent('<');
					AppendContent(tokenBuffer.b());
					state = 0;
					ProcessChar(ch);
					return;
				}
				///<var>Process open tag</var>
				StartTag();
				if(ch == '>')
				{
					///<var>There are no attributes for this element</var>
					if(lastChar == '/')
					{
						///<var>Tag was like "<foo/>"</var>
						EmptyTag();
					}
					else
					{
						///<var>Valid open tag</var>
						OpenElement(NotEmptyElement);
					}
					state = 8;
				}
				else
				{
					///<var>There are attributes</var>
					state = 3;
				}
			}
			else
			{
				///<var>Found open tag inside script block, process as character data</var>
				AppendContent('<');
				AppendContent(tokenBuffer.b());
				state = 0;
				ProcessChar(ch);
				return;
			}
			break;
		}
		///<var>Handles the space between attributes</var>
		case 3:
		{
			if(!IsWhitespace(ch) && ch != '/')
			{
				if(ch == '>')
				{
					///<var>Close</var>
					if(lastChar == '/')
					{
						///<var>Close this tag right away</var>
						EmptyTag();
					}
					else
						///<var>Valid open tag</var>
						OpenElement(NotEmptyElement);
					state = 8;
					break;
				}
				else
					tokenBuffer.a(ch);
				state = 4;
				break;
			}
			else
				break;
		}
		///<var>Handles attribute names</var>
		case 4:
		{
			if(IsWhitespace(ch) || ch == '>' || ch == '=' || ch == '/')
			{
				///<var>Finished capturing attribute name</var>
				EndAttributeName();
				if(IsWhitespace(ch))
				{
					state = 5;
					break;
				}
				if(ch != '=')
					EndAttribute();
				if(ch == '>')
				{
					if(lastChar == '/')
					{
						///<var>Close this tag right away</var>
						EmptyTag();
					}
					else
						///<var>Valid open tag</var>
						OpenElement(NotEmptyElement);
					state = 8;
					break;
				}
				state = ch == '=' ? 6 : 3;
			}
			else
				tokenBuffer.a(ch);
			break;
		}
		///<var>Handles the space after an attribute name</var>
		case 5:
		{
			if(IsWhitespace(ch))
			{
				break;
			}
			switch(ch)
			{
			case '>':
			{
				///<var>Attribute without a value, as in <foo attr></var>
				EndAttribute();
				if(lastChar == '/')
				{
					///<var>Close this tag right away</var>
					EmptyTag();
				}
				else
					///<var>Valid open tag</var>
					OpenElement(NotEmptyElement);
				state = 8;
				break;
			}
			case '=':
			{
				state = 6;
				break;
			}
			default:
			{
				///<var>Valid attribute name; i.e. no attribute value</var>
				EndAttribute();
				tokenBuffer.a(ch);
				state = 4;
				break;
			}
			}
			break;
		}
		///<var>Handles the start of attribute values</var>
		case 6:
		{
			if(IsWhitespace(ch))
				break;
			switch(ch)
			{
			case '>':
			{
				///<var>Attribute with '=' but no value</var>
				if(checkMarkup)
					throw new LibraryException(204, "Invalid XML markup.");
				EndAttribute();
				if(lastChar == '/')
				{
					///<var>Close this tag right away</var>
					EmptyTag();
				}
				else
					///<var>Valid open tag</var>
					OpenElement(NotEmptyElement);
				state = 8;
				break;
			}
			case '\'':
			{
				state = 11;
				break;
			}
			case '"':
			{
				state = 12;
				break;
			}
			case '&':
			{
				entityName.b(0);
				state = 15;
				break;
			}
			default:
			{
				///<var>Unquoted attribute value</var>
				tokenBuffer.a(ch);
				state = 7;
				break;
			}
			}
			break;
		}
		///<var>Handles unquoted attributes</var>
		case 7:
		{
			if(ch == '&')
			{
				entityName.b(0);
				state = 15;
				break;
			}
			if(!IsWhitespace(ch) && ch != '>')
			{
				tokenBuffer.a(ch);
				break;
			}
			if(ch == '>' && lastChar == '/')
			{
				///<var>Clean-up extraneous '/'</var>
				tokenBuffer.b(tokenBuffer.a() - 1);
			}
			///<var>Report callback event</var>
			EndAttribute();
			if(ch == '>')
			{
				if(lastChar == '/')
				{
					///<var>Close this tag right away</var>
					EmptyTag();
				}
				else
					///<var>Valid open tag</var>
					OpenElement(NotEmptyElement);
				state = 8;
			}
			else
				///<var>There's another attribute coming so continue at state 3</var>
				state = 3;
			break;
		}
		///<var>Handles single quoted attribute values</var>
		case 11:
		{
			switch(ch)
			{
			default:
			{
				///<var>Valid text for attribute value so store it for the callback.</var>
				tokenBuffer.a(ch);
				break;
			}
			case '&':
			{
				entityName.b(0);
				state = 16;
				break;
			}
			case '\'':
			{
				EndAttribute();
				state = 3;
				break;
			}
			}
			break;
		}
		///<var>Handles double quoted attribute values</var>
		case 12:
		{
			switch(ch)
			{
			default:
			{
				tokenBuffer.a(ch); ///<var>Valid text for attribute value so store it for the callback.</var>
				break;
			}
			case '&':
			{
				entityName.b(0);
				state = 17;
				break;
			}
			case '"':
			{
				EndAttribute();
				state = 3;
				break;
			}
			}
			break;
		}
		///<var>Handles "</"</var>
		case 13:
		{
			if(IsNameChar(ch))
			{
				///<var>Found valid tag name</var>
				tokenBuffer.a(ch);
			}
			else
			{
				///<var>End of the tag name, check the close tag</var>
				state = 29;
				ProcessChar(ch);
			}
			break;
		}
		///<var>Check the close tag validity</var>
		case 29:
		{
			if(!IsWhitespace(ch))
			{
				if(!IsValidName(tokenBuffer))
				{
					///<var>Process tag as CharacterData</var>
					AppendContent("</");
					AppendContent(tokenBuffer.b());
					state = 0;
					ProcessChar(ch);
					return;
				}
				///<var>Clean up cached member variables</var>
				CloseElement(NotEmptyElement);
				state = ch != '>' ? 18 : 8;
			}
			break;
		}
		///<var>Handles garbage inside closing tags</var>
		case 18:
		{
			if(checkMarkup)
				throw new LibraryException(204, "Invalid XML markup.");
			if(ch == '>')
			{
				state = 0;
			}
			break;
		}
		///<var>Handles processing instructions</var>
		case 21:
		{
			if(ch == '>' && lastChar == '?')
			{
				///<var>End of PI found, remove the '?'</var>
				tokenBuffer.b(tokenBuffer.a() - 1);
				FlushProcessingInstruction();
				state = 8;
				break;
			}
			tokenBuffer.a(ch);
			break;
		}
		///<var>Handles "&lt;!" constructs</var>
		case 22:
		{
			if(ch == '[')
			{
				state = 25;
				break;
			}
			if(ch == '-')
			{
				tokenBuffer.a(ch);
				state = 19;
				break;
			}
			else if(ch == '>')
			{
				state = 8;
				break;
			}
			state = 23;
			tokenBuffer.a(ch);
			break;
		}
		///<var>Handles the second '-' that opens a comment</var>
		case 19:
		{
			if(ch == '-')
			{
				tokenBuffer.b(0);
				state = 20;
				break;
			}
			state = 23;
			tokenBuffer.a(ch);
			break;
		}
		///<var>Handles comments</var>
		case 20:
		{
			if(ch == '-')
			{
				state = 30;
			}
			else
				tokenBuffer.a(ch);
			break;
		}
		case 30:
		{
			if(ch == '-')
			{
				///<var>End of comment state achieved.</var>
				FlushComment();
				state = 31;
			}
			else
			{
				tokenBuffer.a(lastChar);
				tokenBuffer.a(ch);
				state = 20;
			}
			break;
		}
		case 31:
		{
			if(htmlComments)
			{
				if(ch == '-')
				{
					state = 19;
					break;
				}
				if(char.IsWhiteSpace(ch))
					break;
			}
			if(ch != '>')
				throw new LibraryException(204, "Invalid XML: extra characters in comment declaration.");
			state = 8;
			break;
		}
		///<var>Handles markup declarations such as DOCTYPE</var>
		case 23:
		{
			if(ch == '>')
			{
				state = 8;
				FlushDeclaration();
				break;
			}
			else if(ch == '[')
				state = 28;
			else if(ch == '"')
				state = 27;
			else if(ch == '\'')
				state = 26;
			tokenBuffer.a(ch);
			break;
		}
		case 28:
		{
			if(ch == ']')
				state = 23;
			tokenBuffer.a(ch);
			break;
		}
		case 26:
		{
			if(ch == '\'')
				state = 23;
			tokenBuffer.a(ch);
			break;
		}
		case 27:
		{
			if(ch == '"')
				state = 23;
			tokenBuffer.a(ch);
			break;
		}
		///<var>Handles the keyword of marked sections such as CDATA</var>
		case 25:
		{
			if(ch == '[')
				state = 24;
			else if(ch == '>' && lastChar == ']')
			{
				tokenBuffer.b(tokenBuffer.a() - 1);
				FlushMarkedSection();
				state = 0;
			}
			else
				tokenBuffer.a(ch);
			break;
		}
		///<var>Handles the content of marked sections</var>
		case 24:
		{
			if(ch == '>' && lastChar == ']' && secondLastChar == ']')
			{
				contentBuffer.b(contentBuffer.a() - 2);
				FlushMarkedSection();
				state = 0;
				break;
			}
			contentBuffer.a(ch);
			break;
		}
		}
		///<var>Remember the two previous chars (they are of use to comments, cdata)</var>
		secondLastChar = lastChar;
		lastChar = ch;
		dh();
	}

	///<summary>
	///<para>Reports character data.
	///</para></summary>
	///<param name="text">
	///<para>Text contained in node.
	///</para></param>
	///
	public virtual void b6(String text)
	{
		if(handler != null)
			handler.aa(TextUtil.f(text));
	}

	///<summary>
	///<para>Reports a namespace declaration.
	///</para></summary>
	///<param name="prefix">
	///<para>The declared prefix.
	///</para></param>
	///<param name="uri">
	///<para>The namespace URI.
	///</para></param>
	///
	public virtual void b(String prefix, String uri)
	{
		if(handler != null)
			handler.aj(prefix, uri);
	}

	///<summary>
	///<para>Reports the end of a namespace declaration's scope.
	///</para></summary>
	///<param name="uri">
	///<para>The namespace URI.
	///</para></param>
	///
	public virtual void n(String uri)
	{
		if(handler != null)
			handler.ac(uri);
	}

	///<summary>
	///<para>Reports whitespace that is not part of the character data.
	///</para></summary>
	///<param name="text">
	///<para>The whitespace.
	///</para></param>
	///
	public virtual void b7(String text)
	{
		if(handler != null)
			handler.af(text);
	}

	///<summary>
	///<para>Reports an entity reference; the handler may change its value.
	///</para></summary>
	///<param name="name">
	///<para>The name of the entity.
	///</para></param>
	///<param name="value">
	///<para>A buffer holding the entity's value.
	///</para></param>
	///
	public virtual void a(String name, ibp41a value)
	{
		if(handler != null)
		{
			String[] text = new String[1];
			text[0] = value.b();
			handler.ae(name, text);
			value.b(0);
			value.a(text[0]);
		}
	}

	///<summary>
	///<para>Reports the start of an element.
	///</para></summary>
	///<param name="uri">
	///<para>The element's namespace URI.
	///</para></param>
	///<param name="localName">
	///<para>The element's local name.
	///</para></param>
	///<param name="name">
	///<para>The element's qualified name.
	///</para></param>
	///<param name="isEmpty">
	///<para>Specifies if the element is an empty element (for example: &lt;p/&gt;).
	///</para></param>
	///
	public virtual void b4(String uri, String localName, String name, bool isEmpty)
	{
		if(handler != null)
			handler.y(uri, localName, name, isEmpty);
	}

	///<summary>
	///<para>Reports the end of an element.
	///</para></summary>
	///<param name="uri">
	///<para>The element's namespace URI.
	///</para></param>
	///<param name="localName">
	///<para>The element's local name.
	///</para></param>
	///<param name="name">
	///<para>The element's qualified name.
	///</para></param>
	///<param name="isEmpty">
	///<para>Specifies if the element is an empty element (for example: &lt;p/&gt;).
	///</para></param>
	///
	public virtual void b5(String uri, String localName, String name, bool isEmpty)
	{
		if(handler != null)
			handler.z(uri, localName, name, isEmpty);
	}

	///<summary>
	///<para>Reports a processing instruction.
	///</para></summary>
	///<param name="text">
	///<para>The text of the processing instruction.
	///</para></param>
	///
	public virtual void k(String text)
	{
		if(handler != null)
			handler.ah(text);
	}

	///<summary>
	///<para>Reports a comment.
	///</para></summary>
	///<param name="text">
	///<para>The text of the comment.
	///</para></param>
	///
	public virtual void m(String text)
	{
		if(handler != null)
			handler.ab(text);
	}

	///<summary>
	///<para>Reports a marked section such as CDATA.
	///</para></summary>
	///<param name="keyword">
	///<para>The keyword of the section.
	///</para></param>
	///<param name="text">
	///<para>The content of the section.
	///</para></param>
	///
	public virtual void a(String keyword, String text)
	{
		if(handler != null)
			handler.ai(keyword, text);
	}

	///<summary>
	///<para>Reports a markup declaration such as DOCTYPE.
	///</para></summary>
	///<param name="text">
	///<para>The text of the declaration.
	///</para></param>
	///
	public virtual void r(String text)
	{
		if(handler != null)
			handler.ag(text);
	}

	public override void bz(int code, String description)
	{
		if(handler != null)
			handler.ad(code, description);
	}	
	
	private static bool EmptyElement = true;
	
	private static bool NotEmptyElement = false;

}

}
