/*
 * Routes integer encoding and decoding through the ibp41i.b overloads; Packet uses this codec
 * unless CreateCodec is overridden.
 */
namespace nsoftware.core
{
    internal class StandardIntegerCodec : IntegerCodec {
        public override void Encode(long value, byte[] buffer, int offset, int count) {
            ibp41i.b(value, buffer, offset, count);
        }

        public override long Decode(byte[] buffer, int offset, int count) {
            return ibp41i.b(buffer, offset, count);
        }
    }
}
