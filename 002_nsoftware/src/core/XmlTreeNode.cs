using System;

using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class XmlTreeNode : System.ICloneable
	{

		private XmlTreeNode parent;
		private XmlTreeNode previous;
		private XmlTreeNode next;
		private XmlTreeNode firstChild;
		private XmlTreeNode lastChild;
        internal j2cs.ibp41d namespaces;
        internal j2cs.ibp41d attributes;
		internal int startPosition;
		internal int startLength;
		internal int endPosition;
		internal int endLength;
		internal j2cs.ibp41a text = new j2cs.ibp41a(16);

		private int childCount;
		private bool closed;
		private QualifiedName name;
        internal XmlTreeNode(XmlTreeNode parentNode, QualifiedName nodeName, j2cs.ibp41d attributeList, j2cs.ibp41d namespaceList, int start, int end)
        {
            parent = parentNode;
            name = nodeName;
            closed = false;
            attributes = attributeList;
            namespaces = namespaceList;
            startPosition = start;
            endPosition = end;
        }

		public string GetQualifiedName()
		{
			return name.qualifiedName;
		}

		public string GetNamespaceUri()
		{
			return name.namespaceUri;
		}

		public string GetFullName()
		{
			return name.GetFullName();
		}

		public string GetPath()
		{
			string path = "";
			if (parent != null) 
			{
				path = parent.GetPath();
			}
			return path + "/" + GetQualifiedName();
		}

		public XmlTreeNode GetParent()
		{
			return parent;
		}

		public int GetChildCount()
		{
			return childCount;
		}

		public string ResolveNamespace(string prefixOrUri)
		{
			for (int index = 0; index < namespaces.c(); index++) 
			{
				XmlNamespaceEntry entry = (XmlNamespaceEntry) namespaces.d(index);
				if (entry.GetPrefix().Equals(prefixOrUri) || entry.GetUri().Equals(prefixOrUri)) return entry.GetUri();
			}
			return parent != null?parent.ResolveNamespace(prefixOrUri):"";
		}

		public XmlTreeNode Select(ibp41r step, bool matchSelf)
		{
			XmlTreeNode node = null;
			string stepName = step.b();
			if (stepName.Equals(".")) 
			{
				node = this;
			}
			else if (stepName.Equals("..")) 
			{
				node = parent;
			}
			else 
			{
				int index = 0;
				int end = 0;
				string predicate = "";
				if ((index = stepName.IndexOf("[")) > - 1) 
				{
					end = stepName.IndexOf("]", index);
					predicate = TextUtil.a(stepName, index + 1, end).Trim();
					stepName = TextUtil.a(stepName, 0, index).Trim();
				}
				string uri = "";
				if ((index = stepName.IndexOf(":")) != - 1) 
				{
					uri = ResolveNamespace(TextUtil.a(stepName, 0, index).Trim());
					if (matchSelf && !uri.Equals(GetNamespaceUri())) 
					{
						return null;
					}
					if (uri.Length == 0) 
					{
						return null;
					}
					stepName = TextUtil.a(stepName, index + 1).Trim();
				}
				if (stepName.Length > 0 && uri.Length > 0) 
				{
					if (!uri.EndsWith("/")) 
					{
						stepName = uri + "/" + stepName;
					}
					else 
					{
						stepName = uri + stepName;
					}
					if (matchSelf && !stepName.Equals(GetFullName())) 
					{
						return null;
					}
				}
				if (predicate.Length > 0 && firstChild != null) 
				{
					if (IsNumber(predicate)) 
					{
						index = ParseNumber(predicate);
						if (index < 1 || index > childCount) 
						{
							return null;
						}
						if (!matchSelf) 
						{
							for (node = firstChild; node != null; node = node.next) 
							{
								if (node.NameMatches(stepName)) 
								{
									index--;
								}
								if (index == 0) break;
							}
						}
						else 
						{
							if (index != 1) 
							{
								return null;
							}
						}
					}
					else if (predicate.StartsWith("@")) 
					{
						string attributeName = "";
						string attributeValue = "";
						if ((index = predicate.IndexOf("=", 1)) > 1) 
						{
							attributeName = TextUtil.a(predicate, 1, index).Trim();
							index++;
							end = predicate.Length - 1;
							char quote = predicate[end];
							if (quote == '"' || quote == '\'') 
							{
								while (predicate[index] == quote) 
								{
									index++;
								}
							}
							quote = predicate[end];
							if (quote == '"' || quote == '\'') 
							{
								while (predicate[end] == quote) 
								{
									end--;
								}
							}
							attributeValue = TextUtil.a(predicate, index, end + 1).Trim();
						}
						else 
						{
							attributeName = TextUtil.a(predicate, 1).Trim();
							attributeValue = null;
						}
						if (!matchSelf) 
						{
							for (node = firstChild; node != null; node = node.next) 
							{
								if (node.NameMatches(stepName) && node.HasAttribute(attributeName, attributeValue)) break;
							}
						}
						else 
						{
							if (!this.HasAttribute(attributeName, attributeValue)) 
							{
								return null;
							}
						}
					}
					else if (predicate.StartsWith("last()")) 
					{
						end = 0;
						if ((index = predicate.IndexOf("-")) > - 1) 
						{
							string offsetText = TextUtil.a(predicate, index + 1).Trim();
							if (IsNumber(offsetText)) 
							{
								end = ParseNumber(offsetText);
							}
							else 
							{
								return null;
							}
						}
						for (node = lastChild; node != null; node = node.previous) 
						{
							if (node.NameMatches(stepName)) 
							{
								if (end == 0) break;
								end--;
							}
						}
					}
					else 
					{
						return null;
					}
				}
				else 
				{
					if (!matchSelf) 
					{
						for (node = firstChild; node != null; node = node.next) 
						{
							if (node.NameMatches(stepName)) break;
						}
					}
				}
			}
			if (matchSelf) 
			{
				node = this;
			}
			if (step.c() == true && node != null) 
			{
				return node.Select(step, false);
			}
			else return node;
		}

		public bool NameMatches(string pattern)
		{
			if (pattern.Length == 0 || pattern.Equals("*")) 
			{
				return true;
			}
			else return name.Matches(pattern);
		}

		private static bool IsNumber(string value)
		{
			for (int index = 0; index < value.Length; index++) 
			{
				if (!char.IsDigit(value[index])) 
				{
					return false;
				}
			}
			return true;
		}

		private static int ParseNumber(string value)
		{
			int result = 0;
			for (int index = 0; index < value.Length; index++) 
			{
				result = result * 10 + (value[index] - 48);
			}
			return result;
		}

		// A null attributeValue asks only that the attribute is there.
		public bool HasAttribute(string attributeName, string attributeValue)
		{
			string prefix = "";
			int colon = attributeName.IndexOf(":");
			if (colon >= 0) 
			{
				prefix = TextUtil.a(attributeName, 0, colon);
				attributeName = TextUtil.a(attributeName, colon + 1);
			}
			for (int index = 0; index < attributes.c(); index++) 
			{
				XmlAttributeEntry attribute = (XmlAttributeEntry) attributes.b(index);
				if (prefix.Length > 0 && !attribute.GetPrefix().Equals(prefix)) 
				{
					continue;
				}
				if (attribute.GetName().Equals(attributeName) && (attributeValue == null || attribute.GetValue().Equals(attributeValue))) 
				{
					return true;
				}
			}
			return false;
		}

		public void AddChild(XmlTreeNode child)
		{
			child.parent = this;
			this.InsertAfter(lastChild, child);
		}

		private void InsertAfter(XmlTreeNode after, XmlTreeNode child)
		{
			childCount++;
			if (firstChild == null || lastChild == null || after == null) 
			{
				this.InsertFirst(child);
			}
			else 
			{
				XmlTreeNode following = after.next;
				after.next = child;
				child.previous = after;
				child.next = following;
				if (following == null) 
				{
					lastChild = child;
				}
			}
		}

		private void InsertFirst(XmlTreeNode child)
		{
			if (firstChild == null) 
			{
				lastChild = firstChild = child;
				child.next = child.previous = null;
			}
			else 
			{
				child.next = firstChild;
				firstChild.previous = child;
				firstChild = child;
			}
		}

		public object Clone()
		{
			return this.MemberwiseClone();
		}
	}
}
