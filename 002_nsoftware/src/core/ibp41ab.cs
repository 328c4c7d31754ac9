namespace nsoftware.core
{
	//*****************************************************************************
	//*                                                                           *
	//* ibp41ab Class                                                     *
	//*                                                                           *
	//* Description: This file declares the ibp41ab class.  This class is used   *
	//* as a struct to hold the RoutingAccountNumber and BankAccountNumber and    *
	//* BankAccountType.															*
	//*                                                                           *
	//*****************************************************************************
	internal class ibp41ab : ibp41j0
	{
		private string routingNumber = "";
		private string accountNumber = "";
		private int accountType = 0;
		private string additionalInfo = "";
		private string accountHolder = "";

		/******************
		 * Constructor(s) *
		 *****************/
		public ibp41ab() : this("", "", 0, "", "")
		{ }

		public ibp41ab(string routing, string account, int type) : this(routing, account, type, "", "")
		{ }

		public ibp41ab(string routing, string account, int type, string info, string holder)
		{
			//Sets and validates fields
			b(routing);
			a(account);
			a(type);
			d(info);
			c(holder);
		}

		/*************
		 ** Methods **
		 *************/

		public object c()
		{
			return MemberwiseClone();
		}

		/**************
		 ** Accessors **
		 **************/
		public string f()
		{
			return routingNumber;
		}

		public string e()
		{
			return accountNumber;
		}

		public int b()
		{
			return accountType;
		}

		public string d()
		{
			return additionalInfo;
		}

		public string a()
		{
			return accountHolder;
		}

		/**************
		 ** Mutators **
		 **************/
		public void b(string value)
		{
			routingNumber = value;
		}

		public void a(string value)
		{
			accountNumber = value;
		}

		public void a(int value)
		{
			if (value < 0 || value > 1) throw new LibraryException(503, "Invalid AccountType.");
			accountType = value;
		}

		public void d(string value)
		{
			additionalInfo = value;
		}

		public void c(string value)
		{
			accountHolder = value;
		}
	}
}
