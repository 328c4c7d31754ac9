
namespace nsoftware.core.j2cs
{
/// <summary>
/// StreamConnection wraps a Stream and offers simple methods to read and write
/// bytes and byte arrays. By default it works on a memory stream.
/// </summary>

internal class StreamConnection
{


	/// <summary>
	/// The stream that data are read from and written to.
	/// </summary>

	protected internal System.IO.Stream stream;

	internal StreamConnection(System.IO.Stream stream)
	{
	  this.stream = stream;
	}

	internal StreamConnection() : this(new System.IO.MemoryStream()) {}

	public static System.IO.Stream GetStream(StreamConnection connection) {
	  return connection.stream;
	}

	public virtual int Available() {
	  return (int)(stream.Length - stream.Position & 0xfffffff); }

	public virtual long Skip(long count) {
	  return stream.Seek(count, System.IO.SeekOrigin.Current); }

	public virtual int ReadByte() {
	  return stream.ReadByte(); }

	public virtual int Read(byte[] buffer) {
	  return Read(buffer, 0, buffer.Length); }

	public virtual int Read(byte[] buffer, int offset, int length){
	  int count = stream.Read(buffer, offset, length);
	  return count == 0 ? -1 : count; }

	public virtual void WriteByte(int value) {
	  stream.WriteByte((byte)value); }

	public virtual void WriteLong(long value) {
	  stream.WriteByte((byte)value); }

	public virtual void WriteChar(char value) {
	  stream.WriteByte((byte)value); }

	public virtual void Write(byte[] buffer, int offset, int length) {
	  stream.Write(buffer, offset, length); }

	public virtual void Write(byte[] buffer) {
	  Write(buffer, 0, buffer.Length); }

	public virtual byte[] ToByteArray() {
	  return stream is System.IO.MemoryStream ? ((System.IO.MemoryStream) stream).ToArray() : null; }

	public virtual void Close() {
	  if (stream != null) {
		stream.Close (); }}

	// Names the callers use; each passes to the method above it names, so a
	// class may override either.
	public virtual int b() {
	  return Available(); }

	public virtual long b9(long count) {
	  return Skip(count); }

	public virtual int ca() {
	  return ReadByte(); }

	public virtual int b8(byte[] buffer) {
	  return cb(buffer, 0, buffer.Length); }

	public virtual int cb(byte[] buffer, int offset, int length) {
	  return Read(buffer, offset, length); }

	public virtual void cm(int value) {
	  WriteByte(value); }

	public virtual void cg(uint value) {
	  WriteLong(value); }

	public virtual void ch(char value) {
	  WriteChar(value); }

	public virtual void cj(byte[] buffer, int offset, int length) {
	  Write(buffer, offset, length); }

	public virtual void ci(byte[] buffer) {
	  cj(buffer, 0, buffer.Length); }

	public virtual void cl() {
	  Close(); }

	public virtual void ck() {
	  Flush(); }

	public virtual void Flush() {
	  stream.Flush (); }}
}
