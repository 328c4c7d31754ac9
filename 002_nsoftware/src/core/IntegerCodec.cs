/*
 * Abstract contract for writing and reading an integer of count bytes at an offset; Packet holds
 * one instance and sends every multi-byte integer through it.
 */
namespace nsoftware.core
{
    // Writes and reads integers of a given byte length in a buffer.
    internal abstract class IntegerCodec {
        // Methods/overrides...
        public abstract void Encode(long value, byte[] buffer, int offset, int count);
        public abstract long Decode(byte[] buffer, int offset, int count);
    }
}
