/*
 * Carries an error code and description to OnError handlers. Echeck fills the internal fields
 * before raising the event, and handlers can only read them. ErrorCode starts at 0 and Description
 * at null.
 */
using System;
using System.IO;
using nsoftware.core;
namespace nsoftware.IBizPay {
    public class EcheckErrorEventArgs : EventArgs {
        /// <summary>
        /// The error code.
        /// </summary>
        public int ErrorCode {
            get  { return _ErrorCode; }  
              
        }
        internal int _ErrorCode = 0;
        
        /// <summary>
        /// Text description of the error.
        /// </summary>
        public string Description {
            get  { return _Description; }  
              
        }
        internal string _Description = null;


        public EcheckErrorEventArgs() {
        }
    } // ErrorEventArgs
}
