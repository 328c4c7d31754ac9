/*
 * Implements a two-party Diffie-Hellman exchange over values of type ibp41fs, with a client
 * subclass and a server subclass. A caller sets the group, either from bytes through SetPrime and
 * SetGenerator or with SelectGroup, then generates or sets a private key, which derives and stores
 * the local public key. After the peer's public key arrives through SetRemotePublicKey,
 * GetSharedSecret computes the secret once and caches it. The client keeps its own public key in
 * publicKeyA and the server keeps its own in publicKeyB, so each role reads the opposite slot as
 * the remote key.
 */
using System;
using System.Text;

namespace nsoftware.core {
    internal abstract class DiffieHellman {

        /// <summary>
        /// Length in bits used by the parameterless GeneratePrivateKey; it stays 0 until SetPrime
        /// or SelectGroup runs.
        /// </summary>
        private int keyLength;


        /////////////////////////////////////////////////////////////
        // Abstract methods

        public abstract byte[] GetLocalPublicKey();  // get local public key
        public abstract void StoreLocalPublicKey(ibp41fs key); // set local public key
        public abstract void StoreRemotePublicKey(ibp41fs key); // set remote public key
        /// <summary>
        /// Reads the remote slot and the private key, so both must be stored before the first call.
        /// </summary>
        public abstract void ComputeSharedSecret();  // compute shared secret
        /////////////////////////////////////////////////////////////


        public byte[] GetGenerator() {
            return generator.l(); // convert generator to bytes
        }


        public void SetGenerator(byte[] value) {
            generator = new ibp41fs(value);
        }


        public byte[] GetPrime() {
            return prime.l(); // convert prime to bytes
        }


        public void SetPrime(byte[] value) {
            // Follows the byte count of the prime, so a 256-byte prime gives 2048.
            keyLength = value.Length * 8; //keylength in bits

            //convert prime (bytes) to a positive number
            prime = new ibp41fs(1, value);
        }


        public void GeneratePrivateKey() {

            // Depends on SetPrime or SelectGroup having run first; otherwise keyLength is 0 and
            // the key is built from an empty array.
            this.GeneratePrivateKey(keyLength); // use keylength
        }


        public void GeneratePrivateKey(int bits) {
            // Integer division drops any partial byte; for example, 2047 bits gives 255 bytes.
            byte[] bytes = new byte[bits/8];
            random.GetBytes(bytes);
            this.SetPrivateKey(new ibp41fs(bytes));
        }


        public void SetPrivateKey(ibp41fs key) {
            privateKey = key;
            // The generator and prime must already be set, since calling b on a null generator
            // throws; the result becomes the local public key.
            this.StoreLocalPublicKey(generator.b(privateKey, prime));
        }


        public void SetRemotePublicKey(byte[] key) {
            // The leading 1 is passed the same way SetPrime passes it, so the remote key is built
            // like the prime rather than like the private key.
            ibp41fs r = new ibp41fs(1, key);
            StoreRemotePublicKey(r);
        }


        public void SelectGroup(bool useShortPrime)
        {
            // Both branches load the same generator 2, the same 2048-bit prime and the same key
            // length, so the flag does not change the group.
            if (useShortPrime)
            {
                // A 512-bit group can be broken: the short-prime (export) choice gets the 2048-bit group too.
                this.generator = new ibp41fs("2", 10);
                this.prime = new ibp41fs(Prime2048Hex, 16);
                this.keyLength = 2048;
            }
            else {
                this.generator = new ibp41fs("2", 10);
                this.prime = new ibp41fs(Prime2048Hex, 16);
                this.keyLength = 2048;
            }
            // A new private key, and with it a new local public key, is produced on every call.
            this.GeneratePrivateKey();
        }


        public byte[] GetSharedSecret() {

            // The secret is computed only on the first call; a remote key stored later does not
            // change what is returned.
            if (sharedSecret == null) ComputeSharedSecret();
            return sharedSecret.l(); // convert shared secret to bytes
        }


        public int GetKeyLength() {
            return keyLength;
        }


        public static DiffieHellman CreateClient() {
            
            DiffieHellman r = new ClientRole();
            return r;
        }


        public static DiffieHellman CreateServer() {

            DiffieHellman r = new ServerRole();
            return r;
        }


        /////////////////////////////////////////////////////////////

        protected internal ibp41fs prime = null; // p  (modulus)
        protected internal ibp41fs generator = null; // generator  (base)
        protected internal ibp41fs privateKey = null; // private key  (exponent)
        protected internal ibp41fs sharedSecret = null; // shared secret  (only one shared secret per object)
        /// <summary>
        /// Holds the client's public key: the local key in ClientRole and the remote key in
        /// ServerRole.
        /// </summary>
        protected internal ibp41fs publicKeyA = null;
        /// <summary>
        /// Holds the server's public key: the local key in ServerRole and the remote key in
        /// ClientRole.
        /// </summary>
        protected internal ibp41fs publicKeyB = null;
        protected internal ibp41fs unusedKey = null;

        protected DiffieHellman() { }


        /////////////////////////////////////////////////////////////
        //  Derived classes

        class ClientRole : DiffieHellman {


            public override byte[] GetLocalPublicKey() { // get local public key
                return publicKeyA.l();
            }


            public override void StoreLocalPublicKey(ibp41fs key) { // set local public key
                publicKeyA = key;
            }


            public override void StoreRemotePublicKey(ibp41fs key) { // set remote public key
                publicKeyB = key;
            }


            public override void ComputeSharedSecret() { // compute shared secret
                // Combines the server's key with this side's private key and the prime.
                sharedSecret = publicKeyB.b(privateKey, prime);
            }
        }


        class ServerRole : DiffieHellman {


            public override byte[] GetLocalPublicKey(){ // get local public key
        
                // Returns the key that StoreLocalPublicKey put into publicKeyB.
                return publicKeyB.l();
            }


            public override void StoreLocalPublicKey(ibp41fs key) { // set local public key

                publicKeyB = key;
            }


            public override void StoreRemotePublicKey(ibp41fs key){ // set remote public key

                publicKeyA = key;
            }


            public override void ComputeSharedSecret() { // compute shared secret

                // Mirrors the client, using the client's key found in publicKeyA.
                sharedSecret = publicKeyA.b(privateKey, prime);
            }
        }



        /// <summary>
        /// One shared static generator fills the bytes of every private key.
        /// </summary>
        private static System.Security.Cryptography.RandomNumberGenerator random = new System.Security.Cryptography.RNGCryptoServiceProvider();
        public static String Prime2048Hex = "FFFFFFFFFFFFFFFFC90FDAA22168C234C4C6628B80DC1CD129024E088A67CC74020BBEA63B139B22514A08798E3404DDEF9519B3CD3A431B302B0A6DF25F14374FE1356D6D51C245E485B576625E7EC6F44C42E9A637ED6B0BFF5CB6F406B7EDEE386BFB5A899FA5AE9F24117C4B1FE649286651ECE45B3DC2007CB8A163BF0598DA48361C55D39A69163FA8FD24CF5F83655D23DCA3AD961C62F356208552BB9ED529077096966D670C354E4ABC9804F1746C08CA18217C32905E462E36CE3BE39E772C180E86039B2783A2EC07A28FB5C55DF06F4C52C9DE2BCBF6955817183995497CEA956AE515D2261898FA051015728E5A8AACAA68FFFFFFFFFFFFFFFF";
        public static String Prime512Hex = "ADFD5C434D5AD94D0A7A5C58678D02AE6B1FE7887373951C5AD5C061B28B673E9B61883E77E148D214F2ACB0F753FDE39B33419D82B073F3E7A04D341A269C5B";
            // Names the TLS engine and the handshake parameters use.
        public static DiffieHellman a() { return CreateServer(); }
        /// <summary>
        /// Each short-named member forwards to one full-named method; static a and b are the
        /// factories, while the instance overloads reach SelectGroup, SetPrime and the other
        /// methods.
        /// </summary>
        public static DiffieHellman b() { return CreateClient(); }
        public void a(bool useShortPrime) { SelectGroup(useShortPrime); }
        public void a(byte[] value) { SetPrime(value); }
        public void b(byte[] value) { SetGenerator(value); }
        public void c(byte[] key) { SetRemotePublicKey(key); }
        public byte[] c() { return GetSharedSecret(); }
        public byte[] c3() { return GetLocalPublicKey(); }
        public void e() { GeneratePrivateKey(); }
        public byte[] d() { return GetGenerator(); }
        public byte[] g() { return GetPrime(); }
        public int f() { return GetKeyLength(); }
}
}
