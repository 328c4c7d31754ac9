using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class IntegerCollector
	{

        private ibp41d items = new ibp41d();
		public int Add(int value)
		{
            items.c(value);
			return 0;
		}
	}
}
