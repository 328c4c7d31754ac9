/*
 * Public exception type for e-check failures; Echeck wraps each CoreException from its engine in
 * one through the internal constructor. The other constructors only forward to IBizPayException.
 * The serialization constructor and GetObjectData let instances be serialized with whatever state
 * the base stores.
 */
using System;
using System.Runtime.Serialization;
using nsoftware.core;
using CoreException = nsoftware.core.LibraryException;

namespace nsoftware.IBizPay {
    /// <summary>
    /// The exception that is thrown when an E-Check error occurs.
    /// </summary>
    [Serializable()]
    public class IBizPayEcheckException : IBizPayException {
        public IBizPayEcheckException() {
        }
        public IBizPayEcheckException(string msg): base(msg) {
        }
        public IBizPayEcheckException(string msg, Exception e): base(msg, e) {
        }
        protected IBizPayEcheckException(SerializationInfo info, StreamingContext context) : base(info, context) {}
        /// <summary>
        /// Demands serialization-formatter permission, then defers entirely to the base.
        /// </summary>
        [System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter = true)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context) {
            base.GetObjectData(info, context);
        }
        /// <summary>
        /// Internal, so only this assembly can create one from a CoreException; Echeck uses it for
        /// every engine failure.
        /// </summary>
        internal IBizPayEcheckException(CoreException e) : base(e) {}
    }
}
