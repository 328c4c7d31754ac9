using System.Runtime.Serialization;
using nsoftware.core;

namespace nsoftware.IBizPay {
  using System;

  [Serializable]
  public class IBizPayThreedsecureException : IBizPayException {
    public IBizPayThreedsecureException(): base() {
    }
    public IBizPayThreedsecureException(string msg): base(msg) {
    }
    public IBizPayThreedsecureException(string msg, Exception e): base(msg, e) {
    }
    protected IBizPayThreedsecureException(SerializationInfo info, StreamingContext context): base(info, context) {
    }

    [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter=true)]
    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      base.GetObjectData(info, context);
    }
    internal IBizPayThreedsecureException(LibraryException e) : base(e) { }
  }

}
