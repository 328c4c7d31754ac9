/*
 * Puts errors into one exception type that carries a numeric code and a description. Wrapping
 * another exception keeps it as the inner exception and takes the code and text from it. A
 * LibraryException passes on its own code and description, a SocketException gives its socket
 * error code, and anything else gives code 700 with "System error: " before its message.
 */
using System;
using System.Net.Sockets;

namespace nsoftware.core {
    // LibraryException: the library's error (code + description); ibp41li derives from it.
    class LibraryException : Exception {
        public static string GetMessage(Exception error) {
            return error.Message;
        }




        private static int GetCode(Exception error) {
            if (error is LibraryException) {
                return ((LibraryException)error).Code();
            }
            else if (error is SocketException) {
                return ((SocketException)error).ErrorCode;
            }
            else return 700;
        }

        private static String GetDescription(Exception error) {
            if (error is LibraryException) {
                return ((LibraryException)error).Description();
            }
            else return "System error: " + GetMessage(error);
        }

        public LibraryException(int code, string message)
            : this((Exception)null, code, message) {
        }

        public LibraryException(Exception error)
            : this(error, GetCode(error), GetDescription(error)) {
        }

        int code = 0;
        public LibraryException(System.Exception inner, int code, String message) : base(message, inner) {
            this.code = code;
        }

        public virtual int Code() {
            return code;
        }

        /// <summary>
        /// Returns the message given to the base Exception, so wrapping one LibraryException in
        /// another keeps the inner text unchanged.
        /// </summary>
        public virtual String Description() {
            return Message;
        }

        public string a() {
            return Description();
        }

        public int b() {
            return Code();
        }

        public static string c(Exception error) {
            return GetMessage(error);
        }


    }
}
