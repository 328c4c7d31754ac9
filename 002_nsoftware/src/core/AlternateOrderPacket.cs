/*
 * AlternateOrderPacket is a Packet that differs only in its integer codec. The base constructor
 * calls the virtual CreateCodec, and the override here runs during that call, so every integer
 * read and write uses AlternateIntegerCodec.
 */
namespace nsoftware.core
{
    // Packet that reads and writes integers with the alternate byte order.
    internal class AlternateOrderPacket : Packet {
        // Constructors...
        internal AlternateOrderPacket() : base() {

        }
        // Creates a packet from a copy of part of an existing array.
        internal AlternateOrderPacket(byte[] source, int offset, int count) : this() {
            // this() has already created the codec, so the copied data can be read at once.
            SetData(source, offset, count);
        }
        internal AlternateOrderPacket(byte[] source) : this(source, 0, source.Length) {
        }

        // Protected...
        protected internal override IntegerCodec CreateCodec() {
            return new AlternateIntegerCodec();
        }
    }
}
