using System;

namespace nsoftware.core
{
	internal class ibp41ed : XmlParser
	{
		private j2cs.ibp41a pageText = new j2cs.ibp41a();
		private bool collectingText = false;
		private ibp41ai inputNames = new ibp41ai();
		private ibp41ai inputValues = new ibp41ai();

		internal ibp41ed(object owner)
            : base(null, owner)
		{
			this.collectingText = true;
		}

		public override void s()
		{
			this.inputNames.a(0);
			this.inputValues.a(0);
			this.pageText.b(0);
			this.collectingText = false;
			try
			{
				this.d();
			}
			catch (LibraryException)
			{
			}
		}

		internal string b(int index)
		{
			return this.inputNames.b(index);
		}

		internal string a(int index)
		{
			return this.inputValues.b(index);
		}

		internal int b()
		{
			return this.inputNames.a();
		}

		internal string a()
		{
			return this.pageText.b();
		}

		public override void b6(string text)
		{
			if (!this.collectingText)
			{
				return;
			}
			this.pageText.a(text + " ");
		}

		public override void b4(string namespaceUri, string tagName, string rawName, bool isEmpty)
		{
			if (TextUtil.b(tagName, "script"))
			{
				this.collectingText = false;
				return;
			}
			if (TextUtil.b(tagName, "input"))
			{
				int nameIndex = this.q().IndexOf("name");
				int valueIndex = this.q().IndexOf("value");
				if (nameIndex == -1)
				{
					nameIndex = this.q().IndexOf("NAME");
				}
				if (valueIndex == -1)
				{
					valueIndex = this.q().IndexOf("VALUE");
				}
				if (nameIndex != -1)
				{
					this.inputNames.a(((ibp41je)this.q().d(nameIndex)).b());
				}
				if (valueIndex == -1)
				{
					this.inputValues.a(ibp41d4.hx);
					return;
				}
				this.inputValues.a(((ibp41je)this.q().d(valueIndex)).b());
			}
		}

		public override void b5(string namespaceUri, string tagName, string rawName, bool isEmpty)
		{
			if (TextUtil.b(tagName, "script"))
			{
				this.collectingText = true;
			}
		}
	}

	internal class ibp41ai
	{
        private string[] items;

		internal ibp41ai()
            : this(0)
		{
		}

		internal ibp41ai(int size)
		{
			this.a(size);
		}

		public string b(int index)
		{
            if ((index < 0 || index >= this.items.Length))
			{
				return "";
			}
			return this.items[index];
		}

		public int b(string value)
		{
			for (int i = 0; i < this.items.Length; i++)
			{
				if (TextUtil.b(this.items[i], value))
				{
					return i;
				}
			}
			return -1;
		}

		public void a(string value)
		{
			int count = this.a();
            this.a(count + 1);
            this.items[count] = value;
		}

		public void a(int size)
		{
			if (this.items == null)
			{
				this.items = new string[size];
				return;
			}
			string[] resized = new string[size];
			j2cs.ibp41o.a(this.items, 0, resized, 0, (this.a() < size) ? this.a() : size);
            this.items = resized;
		}

		public int a()
		{
            return this.items != null ? this.items.Length : 0;
		}
	}

	internal class ibp41k5 : ibp41hu
	{
		public ibp41k5(object owner, object context)
            : base(owner, context)
		{
			this.ax("*");
		}
    }
}
