using System;                                            
using System.ComponentModel;                             
using System.Drawing.Design;  
using System.Windows.Forms;
using System.Windows.Forms.Design;                       
using nsoftware.core;

namespace nsoftware.IBizPay {
	#pragma warning disable 1591

	///<summary>Structure for inputting information regarding the Electronic Payor.</summary>
	///<remarks><para>
	/// This structure is used to define information regarding the electronic payor. Use the EPBank's constructor to initialize the structure, then pass this structure to other properties and methods.
	/// </para></remarks>
	[TypeConverterAttribute(typeof(ExpandableObjectConverter))]
	public class EPBank : ICloneable, IDisposable, IStringListSource {
		private ibp41ab obj = null;

        ///<summary>Creates a new, empty EPBank record.</summary>
        ///<remarks><para>
        ///This constructor intializes a new, empty EPBank structure. You may then set the properties and send it to another party.
        /// 
        ///</para></remarks>
        public EPBank() {
			obj = new ibp41ab();
		}
        ///<summary>Creates a new EPBank with the specified routing number, account number, and account type.</summary>
        ///<remarks><para>
        ///This constructor is used to define information regarding the Electronic Payor.
        /// </para></remarks>
        ///<param name="routingNumber">The routing number of the electronic payor.</param>
        ///<param name="accountNumber">The account number of the electronic payor.</param>
        ///<param name="accountType">The account type of the electronic payor.</param>
        public EPBank(string routingNumber, string accountNumber, AccountTypes accountType) {
			obj = new ibp41ab(routingNumber, accountNumber, (int)accountType);
		}

        ///<summary>Creates a new EPBank with the specified routing number, account number, account type, name, and account holder name.</summary>
        ///<remarks><para>
        ///This constructor is used to define information regarding the Electronic Payor.
        /// </para></remarks>
        ///<param name="routingNumber">The routing number of the electronic payor.</param>
        ///<param name="accountNumber">The account number of the electronic payor.</param>
        ///<param name="accountType">The account type of the electronic payor.</param>
        ///<param name="name">The friendly name on the account of the electronic payor.</param>
        ///<param name="accountHolderName">The name of the account holder of the electronic payor.</param>
		public EPBank(string routingNumber, string accountNumber, AccountTypes accountType, string name, string accountHolderName) {
			obj = new ibp41ab(routingNumber, accountNumber, (int)accountType, name, accountHolderName);
		}

		internal EPBank(ibp41ab obj) {
			this.obj = obj;
		}

		internal ibp41ab Unwrap() {
			return obj;
		}
		
        ///<summary>The electronic payor's account holder name.</summary>
        ///<remarks><para>
        /// 
        /// Example:
        /// C#
        /// EPBank EPBank1 = new EPBank("011000010","11111111",AccountTypes.acctChecking);
        ///
        /// EPBank1.AccountHolderName = "Example Account";
        /// 
        ///</para></remarks>
		[DefaultValue("")]
		public string AccountHolderName {
			get { return obj.a(); }
			set { 
				try {
					obj.c(value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}
		
        ///<summary>The electronic payor's account number.</summary>
        ///<remarks><para>
        /// 
        /// Example:
        /// C#
        /// EPBank EPBank1 = new EPBank("011000010","11111111",AccountTypes.acctChecking);
        /// 
        /// EPBank1.AccountNumber = "011111111";
        /// 
        ///</para></remarks>
		[DefaultValue("")]
		public string AccountNumber {
			get { return obj.e(); }
			set { 
				try {
					obj.a(value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}
		
        ///<summary>The electronic payor's account type.</summary>
        ///<remarks><para>
        ///
        /// 
        ///Value	Description
        ///AccountType.acctChecking (0) Checking (DDA)
        ///AccountType.acctSavings (1) Savings
        /// 
        ///Example:
        /// C#
        /// EPBank EPBank1 = new EPBank("011000010","11111111",AccountTypes.acctChecking);
        ///
        /// EPBank1.AccountType = AccountTypes.acctChecking;
        /// 
        ///</para></remarks>
        [DefaultValue(AccountTypes.acctChecking)]
		public AccountTypes AccountType {
			get { return (AccountTypes)obj.b(); }
			set { 
				try {
					obj.a((int)value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}

        ///<summary>The electronic payor's account name.</summary>
        ///<remarks><para>
        /// 
        /// Example:
        /// C#
        /// EPBank EPBank1 = new EPBank("011000010","11111111",AccountTypes.acctChecking);
        ///
        /// EPBank1.Name = "Example Account";
        /// 
        ///</para></remarks>
        [DefaultValue("")]
		public string Name {
			get { return obj.d(); }
			set { 
				try {
					obj.d(value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}
		
        ///<summary>The electronic payor's routing number.</summary>
        ///<remarks><para>
        ///
        /// 
        /// Example:
        /// C#
        /// EPBank EPBank1 = new EPBank("011000010","11111111",AccountTypes.acctChecking);
        ///
        /// EPBank1.RoutingNumber = "011000010";
        /// 
        ///</para></remarks>
        [DefaultValue("")]
		public string RoutingNumber {
			get { return obj.f(); }
			set { 
				try {
					obj.b(value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}
		
		/// <summary>
		/// Clean up the EPBank Record.
		/// </summary>
		/// <remarks>
        /// Clean up the EPBank Record.
        /// </remarks>
		public void Dispose() {
			if (!(obj == null) && (obj is IDisposable))
				((IDisposable)obj).Dispose();
			obj = null;
		}

		/// <summary>
		/// Copy this EPBank object.
		/// </summary>
		/// <remarks>
        /// Copy this EPBank object. Use this method to create a clone of the EPBank object.
        /// </remarks>
		public object Clone() {
			return new EPBank((ibp41ab)obj.c());
		}

		string[] IStringListSource.a() 
		{
			if (obj is IStringListSource) return ((IStringListSource)obj).a ();
			return new string[] {};
		}
		
		bool IStringListSource.b() {
			if (obj is IStringListSource) return ((IStringListSource)obj).b();
			return false;
		}
	}
 	#pragma warning restore 1591
}
