namespace nsoftware.core
{
    // Packet that reads and writes integers with the alternate byte order.
    internal class ibp41lo : ibp41iy {
        // Constructors...
        internal ibp41lo() : base() {

        }
        // Creates a packet from a copy of part of an existing array.
        internal ibp41lo(byte[] source, int offset, int count) : this() {
            SetData(source, offset, count);
        }
        internal ibp41lo(byte[] source) : this(source, 0, source.Length) {
        }

        // Protected...
        protected internal override IntegerCodec CreateCodec() {
            return new AlternateIntegerCodec();
        }
    }
}
