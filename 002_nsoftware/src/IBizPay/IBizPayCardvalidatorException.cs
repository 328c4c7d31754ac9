/*
 * Serializable exception type that Cardvalidator throws for engine failures. Every constructor
 * defers to IBizPayException.
 */
using System.Runtime.Serialization;
using nsoftware.core;

namespace nsoftware.IBizPay {
  using System;
  
  [Serializable]
  public class IBizPayCardvalidatorException : IBizPayException {
    public IBizPayCardvalidatorException(): base() {
		}
    public IBizPayCardvalidatorException(string msg): base(msg) {
		}
    public IBizPayCardvalidatorException(string msg, Exception e): base(msg, e) {
		}	
		/// <summary>
		/// Deserialization constructor, which is required for [Serializable] exceptions.
		/// </summary>
		protected IBizPayCardvalidatorException(SerializationInfo info, StreamingContext context): base(info, context) {
    }

    [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter=true)]
    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      base.GetObjectData(info, context);
    }
    /// <summary>
    /// Wraps an engine LibraryException. Cardvalidator uses it for each failure it catches.
    /// </summary>
    internal IBizPayCardvalidatorException(LibraryException e) : base(e) { }
  }

}
