namespace nsoftware.core
{
	internal class FieldFormatter
	{

        private bool option;
        public FieldFormatter()
        {
            option = false;
        }
		public int WriteLeft(ByteStringBuilder output, string value, int width)
		{
			return Write(output, value, width, ' ', 1);
		}

		public int WriteNumber(ByteStringBuilder output, long value, int width)
		{
			return Write(output, value, width, '0', 2);
		}

		public int WriteNumber(ByteStringBuilder output, int value, int width)
		{
			return Write(output, value, width, '0', 2);
		}

		public int WriteRight(ByteStringBuilder output, string value, int width)
		{
			return Write(output, value, width, '0', 2);
		}

		public int Write(ByteStringBuilder output, long value, int width, char fill, int mode)
		{
			string text = "" + value;
			return Write(output, text, width, fill, mode);
		}

		public int Write(ByteStringBuilder output, string value, int width, char fill, int mode)
		{
			int index = 0;
			int length = LengthOf(value);
			if (mode == 2) 
			{
				for (index = length; index < width;index++) 
				{
					output.Append(fill);
				}
			}
			for (index = 0; index < width && index < length;index++) 
			{
				output.Append(value[index]);
			}
			if (mode == 1) 
			{
				for (index = length; index < width;index++) 
				{
					output.Append(fill);
				}
			}
			return 0;
		}

		public int Write(ByteStringBuilder output, int value, int width, char fill, int mode)
		{
			return Write(output, (long) value, width, fill, mode);
		}

		public bool IsNumeric(string value)
		{
			int length = LengthOf(value);
			for (int i = 0; i < length;i++) 
			{
				if (!IsDigit(value[i])) return false;
			}
			return true;
		}

		public bool IsDigit(char value)
		{
			return value >= '0' && value <= '9';
		}

		public bool IsLetter(char value)
		{
			if (value >= 'a' && value <= 'z') return true;
			if (value >= 'A' && value <= 'Z') return true;
			return false;
		}

		public bool IsAlphanumeric(string value)
		{
			int length = LengthOf(value);
			for (int i = 0; i < length;i++) 
			{
				if (!IsLetterOrDigit(value[i])) return false;
			}
			return true;
		}

		public bool IsAlphabetic(string value)
		{
			int length = LengthOf(value);
			for (int i = 0; i < length;i++) 
			{
				if (!IsLetter(value[i])) return false;
			}
			return true;
		}

		public bool IsLetterOrDigit(char value)
		{
			if (value >= 'a' && value <= 'z') return true;
			if (value >= 'A' && value <= 'Z') return true;
			if (value >= '0' && value <= '9') return true;
			return false;
		}

		public int LengthOf(string value)
		{
			return value.Length;
		}
	}
}
