/*
 * Wraps one CipherSuite together with an integer kind, an active flag and a sequence counter.
 * Start marks the state active and restarts the numbering, and NextSequence hands out numbers from
 * there. The key setters pass straight through to the held cipher. The short-named members at the
 * end forward one for one to the named methods.
 */
using nsoftware.Sys.Internal.Public;

namespace nsoftware.core {
    class CipherState {        
        public CipherSuite cipher;

        private int kind = 0;
        private bool active = false;
        private long sequence = 0;


        public void CreateCipher(int type) {
            cipher = CipherSuite.a(type);
        }

        public void CopyCipher(CipherSuite source) {
            cipher = source.q();
        }


        public int GetKind() {
            return kind;
        }


        public void SetKind(int value) {
            kind = value;
        }


        public void Start() {
            active = true;
            sequence = 0;
        }


        public bool IsActive() {
            return active;
        }


        public long NextSequence() {
            // Post-increment: after Start, the calls return 0, 1, 2 and so on.
            return sequence++;
        }


        /// <summary>
        /// cipher must already be set by CreateCipher, CopyCipher or abf.
        /// </summary>
        public void SetKey(byte[] key) {
            cipher.c(key);
        }


        public void SetKeyAndIv(byte[] key, byte[] iv) {
            cipher.a(key, iv);
        }
            // Names the TLS engine and the handshake parameters use.
        public CipherSuite abf { get { return cipher; } set { cipher = value; } }
        public void a(CipherSuite value) { cipher = value; }
        public void b(int type) { CreateCipher(type); }
        public void a(int value) { SetKind(value); }
        public int d() { return GetKind(); }
        public void c() { Start(); }
        public bool b() { return IsActive(); }
        public long a() { return NextSequence(); }
        public void a(byte[] key) { SetKey(key); }
        public void a(byte[] key, byte[] iv) { SetKeyAndIv(key, iv); }
    }
}
