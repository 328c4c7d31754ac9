/*
 * Default codec returned by Packet.CreateCodec; it reads and writes count-byte integers by
 * delegating to the TextUtil.b overloads.
 */
namespace nsoftware.core
{
    internal class StandardIntegerCodec : IntegerCodec {
        public override void Encode(long value, byte[] buffer, int offset, int count) {
            TextUtil.b(value, buffer, offset, count);
        }

        public override long Decode(byte[] buffer, int offset, int count) {
            return TextUtil.b(buffer, offset, count);
        }
    }
}
