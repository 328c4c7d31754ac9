/*
 * Passes one progress message from Echeck to OnSSLStatus handlers; the message is set before the
 * event is raised and is read-only to handlers.
 */
using System;
using nsoftware.core;
namespace nsoftware.IBizPay {
    public class EcheckSSLStatusEventArgs : EventArgs {
        /// <summary>
        /// A message describing the current state of the connection.
        /// </summary>
        public string Message {
            get  { return _Message; }  
              
        }
        internal string _Message = null;


        public EcheckSSLStatusEventArgs() {
        }
    } // SSLStatusEventArgs
}
