/*
 * Keeps session entries in a table keyed by a string built from each entry's id bytes, and each
 * entry pairs an id with a key. SessionCache locks every Add and Get on one shared object. Get
 * drops an entry once IsValid fails, and Add calls Purge when the count exceeds maxSize. Purge
 * removes the entry with the smallest createdAt and every invalid one. Short-named methods forward
 * to the named ones, so callers can use either set.
 */
using System;
using System.Collections;
using nsoftware.Sys.Internal.Public;

namespace nsoftware.core {
    class SessionEntry {

        private byte[] sessionId;
        private byte[] key;
        /// <summary>
        /// Set once in the constructor; IsValid and IsOlderThan both compare against it.
        /// </summary>
        private long createdAt;
        private String owner;

        public SessionEntry(byte[] sessionId, byte[] key) {
            this.sessionId = sessionId;
            this.key = key;
            createdAt = nsoftware.core.j2cs.ibp41o.a();
        }


        public byte[] GetSessionId() {
            return sessionId;
        }


        public byte[] GetKey() {
            return key;
        }


        public void SetOwner(String value) {
            owner = value;
        }


        public bool IsOwner(String value) {
            // A null argument never matches, even when no owner has been set.
            if (value != null) {
                return value.Equals(owner);
            }
            return false;
        }


        public String GetCacheKey() {
            return ToCacheKey(sessionId);
        }


        public bool IsValid() {
            long now = nsoftware.core.j2cs.ibp41o.a();
            // Valid while the current reading is below createdAt plus Lifetime; for createdAt 100
            // the entry stops being valid once the reading reaches 36000100.
            return now < createdAt + Lifetime;
        }


        public bool IsOlderThan(SessionEntry other) {
            if (other == null) {
                // A null other counts as newer, so the first entry Purge scans becomes its initial
                // oldest candidate.
                return true;
            }
            return createdAt < other.createdAt;
        }


        /// <summary>
        /// Add, through GetCacheKey, and Get both build their table keys through this method.
        /// </summary>
        public static String ToCacheKey(byte[] id) {
            byte[] encoded = ibp41i6.a(id, true);
            String text = TextUtil.a(encoded);
            return text;
        }


        public bool MatchesSessionId(byte[] id) {
            // Checking lengths first lets the loop index both arrays without running past either,
            // and the first differing byte ends the comparison.
            if (id.Length != sessionId.Length) return false;
            for (int i = 0; i < id.Length; i++)
                if (id[i] != sessionId[i])
                    return false;
            return true;
        }

        /// <summary>
        /// Static and shared by every entry, so changing it also changes the validity of entries
        /// already cached.
        /// </summary>
        public static long Lifetime = 36000000;

        // Names the TLS engine and the handshake parameters use.
        public bool a() { return IsValid(); }
        /// <summary>
        /// The overloads are told apart by parameter list: b() returns the id, b(String) sets the
        /// owner and b(byte[]) compares ids.
        /// </summary>
        public bool a(String value) { return IsOwner(value); }
        public void b(String value) { SetOwner(value); }
        public byte[] b() { return GetSessionId(); }
        public bool b(byte[] id) { return MatchesSessionId(id); }
        public byte[] d() { return GetKey(); }
    }


    class SessionCache {

        private Hashtable sessions = new Hashtable(); // map from session id to session entry

        object lockObject = new Object();
        int maxSize;

        
        public void Add(SessionEntry entry) {
            lock (lockObject) {
                SystemHelper.a(sessions, entry.GetCacheKey(), entry);
                // Purge runs inside this lock and takes none of its own, so it must only be called
                // with lockObject held.
                if (SystemHelper.a(sessions) > maxSize)
                    Purge();

            }
        }


        // This gets the session corresponding to the session Id. If the session is not found or is expired, return null. 
        public SessionEntry Get(byte[] sessionId) {
            lock (lockObject) {
                String key = SessionEntry.ToCacheKey(sessionId);
                SessionEntry entry = (SessionEntry)SystemHelper.a(sessions, key);
                if (entry != null) {
                    if (!entry.IsValid()) {
                        // An expired entry is cleared from its slot on lookup, so callers get null
                        // just as for an unknown id.
                        SystemHelper.a(sessions, key, null);
                        entry = null;
                    }
                }
                return entry;
            }
        }

        // Names the TLS engine uses.
        public void a(SessionEntry entry) { Add(entry); }
        public SessionEntry a(byte[] sessionId) { return Get(sessionId); }

        private void Purge() {
            nsoftware.core.j2cs.ibp41d expired = new nsoftware.core.j2cs.ibp41d();
            SessionEntry oldest = null; // cache entry to be removed (the oldest one)

            // Invalid keys are only collected during the scan and are cleared after the loop ends.
            IEnumerator keys = SystemHelper.b(sessions);
            while (keys.MoveNext()) {
                String key = (String)keys.Current;
                SessionEntry entry = (SessionEntry)SystemHelper.a(sessions, key);
                if (!entry.IsValid()) {
                    expired.Add(key);
                }
                // The strict comparison keeps the earlier-scanned entry when two share a
                // createdAt.
                if (entry.IsOlderThan(oldest)) oldest = entry; // cache entry to be removed
            }
            // At most one entry is removed for size, and it may also be on the expired list.
            if (oldest != null) { // remove the oldest entry
                SystemHelper.a(sessions, oldest.GetCacheKey(), null);
            }
            for (int i = 0; i < expired.c(); i++) {
                SystemHelper.a(sessions, (String)expired.d(i), null);
            }
        }


    }


    /// <summary>
    /// Adds only a constructor, which calls ax with an asterisk after base construction.
    /// </summary>
    class WildcardEntry : ibp41gm {
        
 
        public WildcardEntry(Object first, Object second) : base(first, second) {            
            ax("*");
        }
    }
}
