/*
 * Implements IntegerCodec by handing every encode and decode call, with its buffer, offset and
 * count, to TextUtil.a.
 */
namespace nsoftware.core
{
    internal class AlternateIntegerCodec : IntegerCodec {
        public override void Encode(long value, byte[] buffer, int offset, int count) {
            TextUtil.a(value, buffer, offset, count);
        }
        public override long Decode(byte[] buffer, int offset, int count) {
            return TextUtil.a(buffer, offset, count);
        }
    }
}
