using nsoftware.Sys.Internal.Public;

namespace nsoftware.core {
    class CipherState {        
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
    }
}
