using System.Runtime.Serialization;
using nsoftware.core;

namespace nsoftware.IBizPay {
  using System;
  
  [Serializable]
  public class IBizPayAchconverterException : IBizPayException {
    public IBizPayAchconverterException(): base() {
		}
    public IBizPayAchconverterException(string msg): base(msg) {
		}
    public IBizPayAchconverterException(string msg, Exception e): base(msg, e) {
		}	
		protected IBizPayAchconverterException(SerializationInfo info, StreamingContext context): base(info, context) {
    }

    [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter=true)]
    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      base.GetObjectData(info, context);
    }
    internal IBizPayAchconverterException(ibp41gl e) : base(e) { }
  }

}
