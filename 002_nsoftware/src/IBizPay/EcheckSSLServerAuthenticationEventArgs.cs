/*
 * Carries the server certificate's bytes, subject, issuer and validation status to
 * OnSSLServerAuthentication handlers. Echeck fills the internal fields from the engine's callback,
 * and after the handler returns it copies Accept back to the engine. Accept is therefore the only
 * value a handler can change.
 */
using System;
using nsoftware.core;
namespace nsoftware.IBizPay {
    public class EcheckSSLServerAuthenticationEventArgs : EventArgs {
        /// <summary>
        /// The certificate (PEM/Base64 encoded).
        /// </summary>
        public byte[] CertEncodedB {
            get  { return _CertEncodedB; }  
              
        }
        internal byte[] _CertEncodedB = null;
        
        /// <summary>
        /// The certificate (PEM/Base64 encoded).
        /// </summary>
        public string CertEncoded {
            // Converts the raw bytes to text through ByteText.Decode on every read; nothing is
            // cached.
            get  { return nsoftware.core.j2cs.ByteText.Decode(CertEncodedB); }  
              
        }
        
        /// <summary>
        /// Subject of the received certificate.
        /// </summary>
        public string CertSubject {
            get  { return _CertSubject; }  
              
        }
        internal string _CertSubject = null;
        
        /// <summary>
        /// Issuer of the received certificate.
        /// </summary>
        public string CertIssuer {
            get  { return _CertIssuer; }  
              
        }
        internal string _CertIssuer = null;
        
        /// <summary>
        /// Validation result message.
        /// </summary>
        public string Status {
            get  { return _Status; }  
              
        }
        internal string _Status = null;
        
        /// <summary>
        /// Set this to false to reject the cert and kill the connection.
        /// </summary>
        public bool Accept {
            get  { return _Accept; }  
            set  { _Accept = value;}
        }
        /// <summary>
        /// Overwritten from the engine's accept[0] before the handler runs, so this false default
        /// applies only to instances created elsewhere.
        /// </summary>
        internal bool _Accept = false;


        public EcheckSSLServerAuthenticationEventArgs() {
        }
    } // SSLServerAuthenticationEventArgs
}
