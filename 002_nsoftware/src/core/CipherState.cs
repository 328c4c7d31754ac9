using nsoftware.Sys.Internal.Public;

namespace nsoftware.core {
    class ibp41fo {        
        public ibp41cf cipher;

        private int kind = 0;
        private bool active = false;
        private long sequence = 0;


        public void CreateCipher(int type) {
            cipher = ibp41cf.a(type);
        }

        public void CopyCipher(ibp41cf source) {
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
            return sequence++;
        }


        public void SetKey(byte[] key) {
            cipher.c(key);
        }


        public void SetKeyAndIv(byte[] key, byte[] iv) {
            cipher.a(key, iv);
        }
            // Names the TLS engine and the handshake parameters use.
        public ibp41cf abf { get { return cipher; } set { cipher = value; } }
        public void a(ibp41cf value) { cipher = value; }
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
