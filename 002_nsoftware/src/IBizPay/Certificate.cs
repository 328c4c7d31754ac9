using System;                                            
using System.Collections;                                
using System.Collections.Generic;                        
using System.ComponentModel;                             
using System.ComponentModel.Design.Serialization;                             
using System.Drawing.Design;  
using System.Runtime.InteropServices;                              
using System.Windows.Forms;
using System.Windows.Forms.Design;                       
using nsoftware.core;

namespace nsoftware.IBizPay {
	#pragma warning disable 1591

	///<summary>An incoming or outgoing certificate (includes public key and other info).</summary>
	///<remarks><para>
	///This structure is used to represent a X509 certificate (public and private). Use one of the constructors to load the certificate.
	/// </para></remarks>
	[DesignerSerializer(typeof(ObjectIstanceSerializer), typeof(CodeDomSerializer))]
	[TypeConverterAttribute(typeof(ObjectInstanceConverter))]
	public class Certificate : ICloneable, IDisposable, IStringListSource {
		private ibp41km obj = null;

        ///<summary>Creates a new, empty certificate record.</summary>
        ///<remarks><para>This constructor initializes a new, empty certificate record. You may then set the properties and send it to another party.</para></remarks>
        public Certificate() {
			obj = new ibp41km();
		}
        
        ///<summary>Creates a Certificate from the ASN.1 or OpenPGP encoded certificate in the specified <i>certificateFile</i>.</summary>
        ///<remarks><para>The <b>EncodedFile</b> parameter must contain the name (and path if need be) of the file from which the certificate is to be imported.
        ///If the file does not exist or is of a wrong type, an error is thrown. Automatically detects DER-encoded, base64-encoded (.cer), and PGP-encoded (.asc) files. </para></remarks>
        ///<param name="certificateFile">The file being referenced.</param>
        public Certificate(string certificateFile) {
			try {
				obj = new ibp41km(certificateFile);
			}
			catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
        
        ///<summary>Creates a Certificate from the ASN.1 or OpenPGP encoded certificate stored in <i>certificateData</i>.</summary>
        ///<remarks><para>This constructor imports the X509 certificate contained in the byte array provided by the <i>certificateData</i> parameter.</para></remarks>
        ///<param name="certificateData">The certificate data to be encoded.</param>
        public Certificate(byte[] certificateData) {
			try {
				obj = new ibp41km(certificateData != null ? (byte[])certificateData.Clone() : null);
			}
			catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}

	/// <summary>Creates a Certificate using the specified certificate store, store password, and subject.</summary>
	/// <remarks>
	/// This constructor imports an X509 certificate from the certificate store specified by <i>CertStoreType</i> and <i>Store</i>. The subject
	/// of the certificate is specified by the <i>Subject</i> parameter. The certificate store is decrypted with the password specified by the
	/// <i>StorePassword</i> parameter.
	/// <b>Note:</b> On Windows, LocalMachine certificate stores may require the process to be running with local administrative privileges.
	/// </remarks>
	/// <param name="certStoreType">The type of certificate store.</param>
	/// <param name="store">The certificate store to be opened.</param>
	/// <param name="storePassword">The password that was used to open the specified certificate store.</param>
	/// <param name="subject">The subject of the certificate to be imported.</param>
	public Certificate(CertStoreTypes certStoreType, string store, string storePassword, string subject) 
	{
		try {
			obj = new ibp41km((int)certStoreType, store != null ? (String)store : null, storePassword != null ? (String)storePassword : null, subject != null ? (String)subject : null);
		}
		catch(LibraryException ex) {
			throw new IBizPayException(ex);
		}
	}

	/// <summary>Creates a Certificate using the specified certificate store, store password, and subject.</summary>
	/// <remarks>
	/// This constructor imports an encoded (PEM/base64) X509 certificate from the certificate store blob specified by <i>CertStoreType</i> and <i>Store</i>.
	/// The certificate store is decrypted with the password specified by the <i>StorePassword</i> parameter. The certificate to be used is specified
	/// by the <i>Encoded</i> parameter.
	/// </remarks>
	/// <param name="certStoreType">The type of certificate store.</param>
	/// <param name="store">The certificate store to be opened.</param>
	/// <param name="storePassword">The password that was used to open the specified certificate store.</param>
	/// <param name="encoded">The encoded (PEM/base64) version of the certificate to be imported from the store.</param>
	public Certificate(CertStoreTypes certStoreType, string store, string storePassword, byte[] encoded) 
	{
		try {
			obj = new ibp41km((int)certStoreType, store != null ? (String)store : null, storePassword != null ? (String)storePassword : null, encoded != null ? (byte[])encoded.Clone() : null);
		}
		catch(LibraryException ex) {
			throw new IBizPayException(ex);
		}
	}

	/// <summary>	  
	/// Creates a Certificate using the specified certificate store, store password, and subject.
	/// </summary>
	/// <remarks>
	/// This constructor imports an X509 certificate from the certificate store blob specified by <i>CertStoreType</i> and <i>Store</i>. The subject 
	/// of the certificate is specified by the <i>Subject</i> parameter. The certificate store is decrypted with the password specified by the <i>StorePassword</i>
	/// parameter.
	/// </remarks>
	/// <param name="certStoreType">The type of certificate store.</param>
	/// <param name="storeBlob">A byte array containing the certificate store to be opened.</param>
	/// <param name="storePassword">The password used to open the specified certificate store.</param>
	/// <param name="subject">The subject of the certificate to be imported.</param>
	public Certificate(CertStoreTypes certStoreType, byte[] storeBlob, string storePassword, string subject)
	{
		try {
			obj = new ibp41km((int)certStoreType, storeBlob != null ? (byte[])storeBlob.Clone() : null, storePassword != null ? (String)storePassword : null, subject != null ? (String)subject : null);
		}
		catch(LibraryException ex) {
			throw new IBizPayException(ex);
		}
	}

	/// <summary>Creates a Certificate using the specified certificate store, store password, and subject.
	/// </summary>
	/// <remarks>
	/// This constructor imports an encoded (PEM/base64) X509 certificate from the certificate store blob specified by <i>CertStoreType</i> and <i>Store</i>.
	/// The certificate store is decrypted with the password specified by the <i>StorePassword</i> parameter. The certificate to be used is specified
	/// by the <i>Encoded</i> parameter.
	/// </remarks>
	/// <param name="certStoreType">The type of certificate store.</param>
	/// <param name="storeBlob">A byte array containing the certificate store to be opened.</param>
	/// <param name="storePassword">The password that was used to open the specified certificate store.</param>
	/// <param name="encoded">The encoded (PEM/base64) version of the certificate to be imported from the store.</param>
	public Certificate(CertStoreTypes certStoreType, byte[] storeBlob, string storePassword, byte[] encoded) 
	{
		try {
			obj = new ibp41km((int)certStoreType, storeBlob != null ? (byte[])storeBlob.Clone() : null, storePassword != null ? (String)storePassword : null, encoded != null ? (byte[])encoded.Clone() : null);
		}
		catch(LibraryException ex) {
			throw new IBizPayException(ex);
		}
	}

		internal Certificate(ibp41km obj) {
			this.obj = obj;
		}

		internal ibp41km Unwrap() {
			return obj;
		}
		
        ///<summary>The effective date(s) of certificate. This value is meaningful only for Open PGP certificate.</summary>
        ///<remarks><para>If multiple selfsigned signatures exist, this property contains all the effective dates separated with a semicolon.</para></remarks>
		[DefaultValue("")]
		public string EffectiveDate {
			get { return obj.a(); }
		}
		
        ///<summary>The certificate (DER Encoded binary X509).</summary>
        ///<remarks><para>
        ///In C#, <b>Encoded</b> is the String representation of the certificate object and <b>EncodedB</b> is the Byte Array representation. 
        ///</para></remarks>
		public byte[] EncodedB 
		{
			get { return obj.r(); }
			set {
				try {
					obj.a(value != null ? (byte[])value.Clone() : null);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}
		
		/// <summary>
		/// The certificate (DER Encoded binary X509).
		/// </summary>
        ///<remarks><para>
        ///In C#, <b>Encoded</b> is the String representation of the certificate object and <b>EncodedB</b> is the Byte Array representation. 
		/// </para></remarks>
		public string Encoded 
		{
            get { return core.j2cs.ibp41h.a(obj.r()); }
			set { 
				try {
					obj.a(core.j2cs.ibp41h.a(value));
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}

        /// <summary>
        ///The certificate (DER Encoded binary X509).
        /// </summary>
        ///<remarks><para>
        ///Sets the certificate from <i>length</i> bytes of <i>encoded</i>, starting at <i>offset</i>.
        /// 
		///</para></remarks>
		public void SetEncoded(byte[] encoded, int offset, int length) {
			try {
				obj.a(encoded, offset, length);
			}
			catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
		
        ///<summary>The certificate's expiration date.</summary>
        ///<remarks><para>When importing a certificate based on thumbprint, this property may be used to specify the expiration date of the desired certificate, otherwise the one with the farthest expiration date will be used.</para><para>*Time values are based on GMT unless otherwise noted.</para></remarks>
		[DefaultValue("")]
		public string ExpirationDate {
			get { return obj.f(); }
		}
		
        ///<summary>Comma separated extended key usage.</summary>
		[DefaultValue("")]
		public string ExtendedKeyUsage {
			get { return obj.ae(); }
			set {
				try {
					obj.g(value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}

        ///<summary>The certificate issuer's standard distinguished name.</summary>
        ///<remarks><para>The issuer of a certificate is the entity that signed the certificate. An issuer name is typically a string in the form of "CN=Service Name, C=Country, S=State or Province, L=Locality, O=Organization, OU=Organizational Unit, E=Email Address", with the organization name (O) being the most relevant field for our purpose.</para></remarks>
		[DefaultValue("")]
		public string Issuer {
			get { return obj.i(); }
		}
		
        ///<summary>The certificate's private key in PEM/base64 encoded format.</summary>
		[DefaultValue("")]
		public string PrivateKey {
			get { return obj.af(); }
		}
		
        ///<summary>Whether the private key is available for this certificate. Read-only.</summary>
        ///<remarks><para>This property indicates whether <see cref="PrivateKey">PrivateKey</see> is available for use with the complete TLS or SSL handshake. The value will be true only for complete certificates that have their private key present in the specified store.</para></remarks>
		[DefaultValue(false)]
		public bool PrivateKeyAvailable {
			get { return obj.u(); }
		}
		
        ///<summary>The key container of the certificate if its private key is secured by a cryptographic service provider.</summary>
		[DefaultValue("")]
		public string PrivateKeyContainer {
			get { return obj.j(); }
		}
		
        ///<summary>The certificate's public key in PEM/base64 encoded format.</summary>
        ///<remarks><para>A public key is embedded within a certificate. certificates are typically issued by a commercial certificate authority or an authorized system administrator pursuant to standards defined in the X.509 specification.</para></remarks>
		[DefaultValue("")]
		public string PublicKey {
			get { return obj.c(); }
		}
		
        ///<summary>The algorithm of certificate's public key, valid only if file is an OpenPGP certificate.</summary>
		[DefaultValue("")]
		public string PublicKeyAlgorithm {
			get { return obj.aj(); }
			set {
				try {
					obj.e(value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}

        ///<summary>The bit length of the public key.</summary>
        ///<remarks><para>Use this property to get the length, in bits, of the certificate's public key.</para></remarks>
		[DefaultValue(0)]
		public int PublicKeyLength {
			get { return obj.ab(); }
		}
				
        ///<summary>The certificate serial number.</summary>
        ///<remarks><para>All certificates issued by a certificate authority have a unique serial number.</para></remarks>
		[DefaultValue("")]
		public string SerialNumber {
			get { return obj.o(); }
		}
		
        ///<summary>The algorithm used to sign the certificate.</summary>
        ///<remarks><para>The certificate authority that issues certificates uses the signature algorithm to sign a certificate.</para><para>This is the algorithm the certificate provider (Certification Authority) used to sign the certificate.</para></remarks>
		[DefaultValue("")]
		public string SignatureAlgorithm {
			get { return obj.g(); }
		}
		
        ///<summary>The data in the certificate store.</summary>
        ///<remarks><para>
        ///In C#, <b>Store</b> is the String representation of the certificate object and <b>StoreB</b> is the Byte Array representation.
        ///</para></remarks>
        public byte[] StoreB {
			get { return obj.ah(); }
			set { 
				try {
					obj.b(value != null ? (byte[])value.Clone() : null);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}
		
        ///<summary>The data in the certificate store.</summary>
        ///<remarks><para>
        ///In C#, <b>Store</b> is the String representation of the certificate object and <b>StoreB</b> is the Byte Array representation.
        ///</para></remarks>
        public string Store {
            get { return core.j2cs.ibp41h.a(obj.ah()); }
            set { 
				try {
                    obj.b(core.j2cs.ibp41h.a(value));
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}

        /// <summary>
        ///The data in the certificate store.
        /// </summary>
        ///<remarks><para>
        ///Sets the store from <i>length</i> bytes of <i>store</i>, starting at <i>offset</i>.
        /// 
		///</para></remarks>
		public void SetStore(byte[] store, int offset, int length) {
			try {
				obj.b(store, offset, length);
			}
			catch(LibraryException ex) {
				throw new IBizPayException(ex);
			}
		}
		
        ///<summary>The password that was used to open the specified certificate store.</summary>
        ///<remarks><para>Data stored in the certificate store is usually encrypted.</para></remarks>
		[DefaultValue("")]
		public string StorePassword {
			get { return obj.ac(); }
			set {
				try {
					obj.d(value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}
		
        ///<summary>The type of the certificate store.</summary>
        ///<remarks><para>Indicates the type of certificate store the certificate is loaded from. The name or data of the store is given in the Store property, and its password in the StorePassword property.
        /// </para></remarks>
		[DefaultValue(CertStoreTypes.cstUser)]
		public CertStoreTypes StoreType {
			get { return (CertStoreTypes)obj.m(); }
			set { 
				try {
					obj.b((int)value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}

        ///<summary>The subject of the certificate used for client authentication.</summary>
        ///<remarks><para>The subject of a certificate is the entity the certificate belongs to, such as a person or some other unique entity represented by a Common Name (CN). Attributes like Organization (O) and Organizational Unit (OU) may not be unique and are not suitable for search. This property is required when the type is cstUser, cstLocalMachine, cstPFXFile or cstPFXBlob.</para></remarks>
		[DefaultValue("")]
		public string Subject {
			get { return obj.w(); }
			set {
				try {
					obj.c(value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}
		
        ///<summary>Comma separated subject alternative names.</summary>
        ///<remarks><para>Subject alternative names is a standard (X.509) extension which allows various literal values to be included in the subject alternative name field.</para></remarks>
		[DefaultValue("")]
		public string SubjectAltNames {
			get { return obj.d(); }
		}
		
        ///<summary>The MD5 hash of the certificate.</summary>
		[DefaultValue("")]
		public string ThumbprintMD5 {
			get { return obj.ai(); }
		}
		
        ///<summary>The SHA-1 thumbprint of the certificate.</summary>
		[DefaultValue("")]
		public string ThumbprintSHA1 {
			get { return obj.k(); }
		}
		
        ///<summary>Comma separated key usage flags of the certificate.</summary>
        ///<remarks><para>NonRepudiation,DigitalSignature,KeyEncipherment</para></remarks>
		[DefaultValue("")]
		public string Usage {
			get { return obj.y(); }
			set {
				try {
					obj.b(value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}
		
        ///<summary>TLS Extension Key Usage flags.</summary>
        ///<remarks><para>The UsageFlags property is a collection of Key Usage Flag values.</para>
        ///<list type="table"><listheader><term>Value</term><description>Meaning</description></listheader><item><term>0x00000001 </term><description>Digital Signature</description></item><item><term>0x00000002 </term><description>Non-Repudiation</description></item><item><term>0x00000004 </term><description>Key Encipherment</description></item><item><term>0x00000008 </term><description>Data Encipherment</description></item><item><term>0x00000010 </term><description>Key Agreement</description></item><item><term>0x00000020 </term><description>Certificate Signature</description></item><item><term>0x00000040 </term><description>CRL Signature</description></item></list></remarks>
        [DefaultValue(0)]
		public int UsageFlags {
			get { return obj.p(); }
			set {
				try {
					obj.a(value);
				}
				catch(LibraryException ex) {
					throw new IBizPayException(ex);
				}
			}
		}
			
        ///<summary>The version of the certificate.</summary>
        ///<remarks><para>Version is a standard X.509 field. The possible values are V1, V2, V3 and DSA.</para></remarks>
		[DefaultValue("")]
		public string Version {
			get { return obj.l(); }
		}

		/// <summary>
		/// Clean up the Certificate Record.
		/// </summary>
		/// <remarks>
        /// Use this method to clean up the Certificate Record.
        /// </remarks>
		public void Dispose() {
			if (!(obj == null) && !(obj == null))
				((IDisposable)obj).Dispose();
			obj = null;
		}

		/// <summary>
		/// Copy this Certificate object.
		/// </summary>
		/// <remarks>
        /// Use this method to create a copy of the current Certificate object.
        /// </remarks>
		public object Clone() {
			return new Certificate((ibp41km)obj.Clone());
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

	/// <summary>
	/// A dynamically allocatable array of Certificate structures.
	/// </summary>
	/// <remarks><para>This class is used as a list of Certificate structures
	/// </para></remarks>
	public sealed class CertificateList : ICloneable, IList<Certificate>, IList {
		private IList m_List = null;
		private bool readOnly = false;

		internal CertificateList(IList list, bool readOnly) {
			m_List = list;
			this.readOnly = readOnly;
		}

		/// <summary>
		/// Appends a Certificate object to the list.
		/// </summary>
		/// <remarks>
        /// Use this method to append a Certificate object to the list.
        /// </remarks>
        /// <param name="value">New value to be inserted.</param>
		public void Add(Certificate value) { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Add(UnwrapHelper(value)); 
		}
		
		/// <summary>
		/// Indicates whether or not a Certificate object is present in the list.
		/// </summary>
		/// <remarks>
        /// Use this method to determine whether or not a Certificate object is present in the list.
        /// </remarks>
        /// <param name="value">The value to be located in the collection.</param>
		public bool Contains(Certificate value) { 
			return m_List.Contains(UnwrapHelper(value)); 
		}

		/// <summary>
		/// Returns the index of a Certificate object in the list.
		/// </summary>
		/// <remarks>
        /// Use this method to retrieve the index of a Certificate object in the list.
        /// </remarks>
        /// <param name="value">The value to be located in the collection.</param>
		public int IndexOf (Certificate value) { 
			return m_List.IndexOf(UnwrapHelper(value)); 
		}

		/// <summary>
		/// Inserts a Certificate object into the list.
		/// </summary>
		/// <remarks>
        /// Use this method to insert a Certificate object into the list.
        /// </remarks>
        /// <param name="index">Position at which to add the new value.</param>
        /// <param name="value">New value to be inserted.</param>
		public void Insert (int index, Certificate value) {
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Insert(index, UnwrapHelper(value)); 
		}

		/// <summary>
		/// Removes a Certificate object from the list.
		/// </summary>
		/// <remarks>
        /// Use this method to remove a Certificate object from the list.
        /// </remarks>
        /// <param name="value">The value to be removed from the collection.</param>
		public bool Remove (Certificate value) {
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			bool retVal = m_List.Contains(UnwrapHelper(value));
			m_List.Remove(UnwrapHelper(value));
			return retVal;
		}		
		
		/// <summary>
		/// Copies a list of Certificate objects to an array.
		/// </summary>
		/// <remarks>
        /// Use this method to retrieve the list of Certificate objects.
        /// </remarks>
        /// <param name="array">The array to which the collection will be copied.</param>
        /// <param name="index">The starting index of the target array.</param>
		public void CopyTo (Certificate[] array, int index) {
			IEnumerator e = GetEnumerator();
			while (e.MoveNext() && index < array.Length)
				array.SetValue(WrapHelper(e.Current), index++);
		}
		#region IList<Certificate> Members
		/// <summary>
		/// Returns an enumerator for a CertificateList object.
		/// </summary>
		/// <remarks>
        /// Use this method to retrieve an enumerator for the CertificateList object.
		///
		/// <para><b>Example:</b></para>
        /// <code>
        /// //-- C#
        /// //Assume certificateList has been instantiated
        ///  
        /// IEnumerator&lt;Certificate&gt; en = certificateList.GetEnumerator();
        /// while (en.MoveNext())
        ///     Console.WriteLine(en.Current.ToString());
        /// 
        /// -- VB.NET
        /// 'Assume certificateList has been instantiated
        /// 
        /// Dim en As IEnumerator(Of Certificate) = certificateList.GetEnumerator()
        /// While en.MoveNext()
        ///     Console.WriteLine(en.Current.ToString())
        /// End While
        /// 
        /// </code>
        /// </remarks>
		public IEnumerator<Certificate> GetEnumerator() {
			return new CertificateEnumerator(m_List.GetEnumerator(), new ObjectHandler(Wrap));
		}
		#endregion
		#region IList Members

		public int Add (object value) { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			return m_List.Add(UnwrapHelper(value)); 
		}

		public bool Contains (object value) { 
			return m_List.Contains(UnwrapHelper(value)); 
		}

		public int IndexOf (object value) { 
			return m_List.IndexOf(UnwrapHelper(value)); 
		}

		public void Insert (int index, object value) { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Insert(index, UnwrapHelper(value)); 
		}

		object IList.this[int index] { // apparently can't satisfy a get/set of interface w/a non-object x-face
			get { return WrapHelper(m_List[index]); }
			set { 
				if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
				m_List[index] = UnwrapHelper(value); }
		}

		public void Remove (object value) { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Remove(UnwrapHelper(value)); 
		}

		public void CopyTo (Array array, int index) {
			IEnumerator e = m_List.GetEnumerator();
			while (e.MoveNext() && index < array.Length)
				array.SetValue(WrapHelper(e.Current), index++);
		}	

		// encapsulation/unencapsulation helpers - use 'em for functions that work in
		// terms of list-type objects, e.g. ObjectCollection
		private static object Wrap(object o) {
			if (o is Certificate) return o;
			return new Certificate((ibp41km)o);
		}

		private static object Unwrap(object o) {
			if (o is ibp41km) return o;
			return ((Certificate)o).Unwrap();
		}

		// each of these simply deal w/'common' list wrapping and unwrapping operations
		// given an object that may or might not be a wrapper around ibp41 object - 
		// remember that nulls need to pass unimpeded
		private object WrapHelper(object o) { return o == null ? null : Wrap(o); }
		private object UnwrapHelper(object o) { return o == null ? null : Unwrap(o); }
		#endregion
		#region ICollection Members

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/Count/*' />
		public int Count { get { return m_List.Count; } }

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/IsSynchronized/*' />
		public bool IsSynchronized { get { return m_List.IsSynchronized; } }

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/SyncRoot/*' />
		public object SyncRoot { get { return m_List.SyncRoot; } }
		#endregion

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/AddRange/*' />
		public void AddRange(CertificateList coll) {
			foreach (Certificate u in coll) {
				Add((Certificate)u.Clone());
			}
		}
		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/Clear/*' />
		public void Clear () { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Clear(); 
		}
		#region IList Members

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/IsFixedSize/*' />
		public bool IsFixedSize { get { return m_List.IsFixedSize; } }

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/IsReadOnly/*' />
		public bool IsReadOnly { get { return readOnly; } }

		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/RemoveAt/*' />
		public void RemoveAt (int index) { 
			if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
			m_List.RemoveAt(index); 
		}
		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/Indexer/*' />
		public Certificate this [int index] {
			get { return (Certificate)WrapHelper(m_List[index]); }
			set { 
				if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
				m_List[index] = UnwrapHelper(value); }
		}
		#endregion		
		#region IEnumerable Members

		IEnumerator IEnumerable.GetEnumerator() {
			return new MappingEnumerator(m_List.GetEnumerator(), new ObjectHandler(Wrap));
		}

		#endregion
		#region ICloneable Members
		/// <include file='../../../nsoftware/docs/IBizPay.xml' path='docs/internalclass/IList/Clone/*' />
		public object Clone() {
			core.j2cs.ibp41d retCol = new core.j2cs.ibp41d();
			for (int i = 0; i < Count; ++i) {
				retCol.Add(UnwrapHelper(this[i].Clone()));
			}
			return new CertificateList(retCol, readOnly);
		}
		#endregion
	}
    public class CertificateEnumerator : IEnumerator<Certificate> {
        private ObjectHandler Wrap;
		private IEnumerator m_Enumerator = null;
		internal CertificateEnumerator(IEnumerator enumerator, ObjectHandler wrap) {
			m_Enumerator = enumerator;
			Wrap = wrap;
		}
		protected object WrapHelper(object o) { return o == null ? null: Wrap(o); }
		public Certificate Current 
		{
			get { return (Certificate) WrapHelper(m_Enumerator.Current); }
        }
		object IEnumerator.Current 
 		{
			get { return WrapHelper(m_Enumerator.Current); }
		}
		public bool MoveNext() { return m_Enumerator.MoveNext(); }
		public void Reset() { m_Enumerator.Reset(); }
        public void Dispose() { m_Enumerator = null; }
	}
 	#pragma warning restore 1591
}
