/*
 * Subclass of IBizPayException that adds no state; its constructors pass straight to the base.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;
namespace nsoftware.IBizPay{
[Serializable] public class IBizPayAchconverterException : IBizPayException {
    public IBizPayAchconverterException() : base() { }
    public IBizPayAchconverterException(String msg) : base(msg) { }
    public IBizPayAchconverterException(String msg, Exception e) : base(msg, e) { }

    /// <summary>
    /// This constructor and GetObjectData let the [Serializable] type round-trip. GetObjectData
    /// only calls the base because no fields are added.
    /// </summary>
    protected IBizPayAchconverterException(SerializationInfo info, StreamingContext context) : base(info, context) { }

    [SecurityPermissionAttribute(SecurityAction.Demand, SerializationFormatter=true)]
    override public void GetObjectData (SerializationInfo info, StreamingContext context) {
        base.GetObjectData(info, context);
    }
    /// <summary>
    /// Lets code in the assembly wrap a LibraryException directly.
    /// </summary>
    internal IBizPayAchconverterException(nsoftware.core.LibraryException e) : base(e) {}
  }

}
