using System;
using System.Security.Cryptography;

using ComponentBase = nsoftware.core.ibp41d4;

namespace nsoftware.core
{
    // Represents a packet of data that is written and read sequentially.
    internal class Packet {
        protected internal static RandomNumberGenerator random;

        static Packet() {
            random = null;
            try {
                // get a cryptographic random number generator
                random = RandomNumberGenerator.Create();
            } catch (Exception) {
            }
        }

        // The data stored by this packet.
        protected internal byte[] data = ComponentBase.EmptyBytes;
        // The number of bytes within the data array that are valid bytes of
        // this packet.
        protected internal int length = 0;
        // Helper object used to read/write integers of 2 .. 8 bytes in length.
        protected internal IntegerCodec codec = null;
        // The offset within the packet data where reading/writing will occur next.
        protected internal int position = 0;

        // Initializes an empty Packet.
        internal Packet() {
            codec = CreateCodec();
        }
        // Creates a packet from a copy of part of an existing array.
        internal Packet(byte[] source, int offset, int count) : this() {
            SetData(source, offset, count);
        }
        internal Packet(byte[] source) : this(source, 0, source.Length) {
        }
        internal Packet(int capacity) : this(new byte[capacity]) {
            length = 0;
        }
        protected internal virtual IntegerCodec CreateCodec() {
            return new StandardIntegerCodec();
        }
        // Sets the packet's data array without copying it.  The valid data
        // size is the length of the array.
        public void SetData(byte[] source)
        {
            data = source;
            length = source.Length;
        }
        public void SetData(byte[] source, int offset, int count) {
            SetData(TextUtil.h(source, offset, count));
        }
        // Returns the byte at the given index.
        public byte GetByte(int index) {
            return data[index];
        }
        // Writes a 2-byte value into the data array at the specified index.
        public void SetInt16At(int index, long value) {
            codec.Encode(value, data, index, 2);
        }
        // Reads a 2-byte value from the data array at the specified index.
        public int GetInt16At(int index) {
            return (short)codec.Decode(data, index, 2);
        }
        // Writes a 4-byte value into the data array at the specified index.
        public void SetInt32At(int index, long value) {
            codec.Encode(value, data, index, 4);
        }
        // Writes a 3-byte value into the data array at the specified index.
        public void SetInt24At(int index, int value) {
            codec.Encode(value, data, index, 3);
        }
        public byte[] GetBytes(int offset, int count) {
            return TextUtil.h(data, offset, count);
        }
        public virtual int GetLength() {
            return length;
        }

        public int GetPosition() {
            return position;
        }

        public virtual byte[] ToArray() {
            if (length == data.Length) {
                return data;
            } else {
                return TextUtil.h(data, 0, length);
            }
        }

        public byte[] GetBuffer() {
            return data;
        }

        public byte[] GetBytesFrom(int offset) {
            return TextUtil.h(data, offset, length - offset);
        }

        // Ensures that the packet's data array can hold the specified number
        // of additional bytes past the current position.
        protected internal void EnsureCapacity(int count) {
            int missing = position + count - data.Length;
            if (missing > 0) {
                byte[] grown = new byte[data.Length + missing];
                j2cs.ibp41o.a(data, 0, grown, 0, position);
                data = grown;
            }
        }

        // Appends the specified bytes to the packet.
        // The bytes are copied to the packet's buffer and the write position
        // of the packet is advanced by their number.
        public void Write(byte[] source) {
            Write(source, 0, source.Length);
        }
        // Writes part of an array into the packet data at the current position.
        public void Write(byte[] source, int offset, int count) {
            EnsureCapacity(count);
            j2cs.ibp41o.a(source, offset, data, position, count);
            position += count;
            length += count;
        }
        // Writes the string's bytes to the packet up to the first zero byte.
        // When the string holds no zero byte, a terminating zero is written
        // after it.
        public void WriteString(string value) {
            byte[] bytes = TextUtil.f(value);
            int count = 0;
            while (count < bytes.Length && bytes[count] != 0) {
                count++;
            }
            Write(bytes, 0, count);
            if (count == bytes.Length) {
                WriteUInt8(0);
            }
        }
        // Writes a 1-byte unsigned integer value into the packet data, starting
        // at the current position of the packet.
        public void WriteUInt8(int value) {
            WriteByte((byte)value);
        }

        // Writes a 1-byte value into the packet data, starting
        // at the current position of the packet.
        public void WriteByte(byte value) {
            EnsureCapacity(1);
            data[position++] = value;
            length++;
        }

        // Writes a 2-byte unsigned integer value.
        public void WriteUInt16(int value) {
            WriteInteger(value, 2);
        }
        // Writes a 2-byte value into the packet data, starting
        // at the current position of the packet.
        public void WriteInt16(short value) {
            WriteInteger(value, 2);
        }


        public void WriteInt24(int value) {
            WriteInteger(value, 3);
        }

        // Writes a 4 byte value into the packet data, starting
        // at the current position of the packet.
        public void WriteInt32(int value) {
            WriteInteger(value, 4);
        }

        // Writes a 4-byte unsigned integer value.
        public void WriteUInt32(long value) {
            WriteInteger(value, 4);
        }

        // Writes an 8-byte integer value.
        public void WriteInt64(long value) {
            WriteInteger(value, 8);
        }

        private void WriteInteger(long value, int size) {
            EnsureCapacity(size);
            codec.Encode(value, data, position, size);
            position += size;
            length += size;
        }
        // Writes the specified number of cryptographically random non-zero
        // bytes to the packet's data starting from the current position.
        public void WriteRandom(int count) {
            EnsureCapacity(count);
            byte[] bytes = new byte[count];
            random.GetNonZeroBytes(bytes);
            j2cs.ibp41o.a(bytes, 0, data, position, count);
            position += count;
            length += count;
        }

        protected internal void CheckAvailable(int count) {
            if (position + count > length) {
                throw new LibraryException(0, "Packet too short.");
            }
        }

        // Reads up to the given number of bytes from the packet's data.
        // Returns the actual number of bytes read.
        public int Read(byte[] target, int offset, int count) {
            count = Math.Min(length - position, count);
            j2cs.ibp41o.a(data, position, target, offset, count);
            position += count;
            return count;
        }

        // Reads the given number of bytes from packet data.
        public byte[] ReadBytes(int count) {
            CheckAvailable(count);
            byte[] bytes = new byte[count];
            Read(bytes, 0, count);
            return bytes;
        }

        // Reads a null terminated string.
        // The data is read up to the first 0 byte, which marks the end
        // of the string.  The position is then advanced to the first byte
        // after the null terminator.
        public string ReadCString() {
            int end = 0;
            for (end = position; end < length && data[end] != 0; end++) {
            }
            if (end > length) {
                string message = "Could not find null terminator for string.";
                throw new LibraryException(0, message);
            }
            string result = TextUtil.d(data, position, end - position);
            position = end + 1;
            return result;
        }
        // Reads a 1-byte value from packet data.
        public byte ReadByte() {
            CheckAvailable(1);
            return data[position++];
        }

        public long ReadInteger(int size) {
            CheckAvailable(size);
            long value = codec.Decode(data, position, size);
            position += size;
            return value;
        }

        // Reads a 2-byte value from packet data.
        public short ReadInt16() {
            return (short)ReadInteger(2);
        }

        public int ReadInt24() {
            return (int)ReadInteger(3);
        }

        // Reads a 4-byte value from packet data.
        public int ReadInt32() {
            return (int)ReadInteger(4);
        }

        // Reads a length-prefixed string from packet data.
        public string ReadString() {
            return TextUtil.b(ReadLengthPrefixedBytes());
        }
        // gets data from leading length indicator bytes
        public virtual byte[] ReadLengthPrefixedBytes() {
            return ReadBytes(ReadInt32());
        }
        // gets bytes from leading length indicator bits (length /8)
        public virtual byte[] ReadBitLengthPrefixedBytes() {
            return ReadBytes((ReadInt32() + 7) / 8);
        }
            // Names the TLS engine, the NTLM messages and the key readers use.
        public byte[] a() { return GetBuffer(); }
        public void a(byte value) { WriteByte(value); }
        public void a(short value) { WriteInt16(value); }
        public void a(long value) { WriteInt64(value); }
        public void a(string value) { WriteString(value); }
        public void a(byte[] source) { Write(source); }
        public void a(byte[] source, int offset, int count) { Write(source, offset, count); }
        public void a(int index, int value) { SetInt24At(index, value); }
        public void a(int index, long value) { SetInt16At(index, value); }
        public byte b() { return ReadByte(); }
        public void b(int value) { WriteInt24(value); }
        public void b(long value) { WriteUInt32(value); }
        public byte[] b(int offset, int count) { return GetBytes(offset, count); }
        public void b(int index, long value) { SetInt32At(index, value); }
        public string c() { return ReadString(); }
        public int d() { return ReadInt24(); }
        public void d(int value) { WriteInt32(value); }
        public int e() { return GetPosition(); }
        public byte[] e(int count) { return ReadBytes(count); }
        public short f() { return ReadInt16(); }
        public void f(int value) { WriteUInt16(value); }
        public byte g(int index) { return GetByte(index); }
        public int h() { return ReadInt32(); }
        public byte[] i() { return ReadLengthPrefixedBytes(); }
        public byte[] i(int offset) { return GetBytesFrom(offset); }
        public int j() { return GetLength(); }
        public void j(int value) { WriteUInt8(value); }
        public byte[] k() { return ToArray(); }
        public int k(int index) { return GetInt16At(index); }
        public string l() { return ReadCString(); }
        public void l(int count) { WriteRandom(count); }
    }
}
