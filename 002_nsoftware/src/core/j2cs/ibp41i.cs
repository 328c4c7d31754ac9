using System;

namespace nsoftware.core.j2cs
{
/// <summary>
/// Write-only System.IO.Stream over a compressing output stream (ibp41h0),
/// and the string and byte helpers the socket client uses, served by the text
/// helpers (nsoftware.core.TextUtil): text and bytes map one to one (ISO-8859-1).
/// </summary>
internal class ibp41i : System.IO.Stream
{
	private nsoftware.core.ibp41h0 target;
	private long position = 0;

	internal ibp41i(nsoftware.core.ibp41h0 target)
	{
		this.target = target;
	}

	public override bool CanRead { get { return false; } }
	public override bool CanSeek { get { return false; } }
	public override bool CanWrite { get { return true; } }
	public override long Length { get { return position; } }
	public override long Position
	{
		get { return position; }
		set { throw new NotSupportedException(); }
	}

	public override int Read(byte[] buffer, int offset, int count)
	{
		throw new NotSupportedException();
	}

	public override void Write(byte[] buffer, int offset, int count)
	{
		target.cj(buffer, offset, count);
		position += count;
	}

	public override long Seek(long offset, System.IO.SeekOrigin origin)
	{
		throw new NotSupportedException();
	}

	public override void SetLength(long value)
	{
		throw new NotSupportedException();
	}

	public override void Flush()
	{
		target.ck();
	}

	public override void Close()
	{
		target.cl();
		base.Close();
	}

	// substring from start to end (exclusive)
	public static string a(string text, int start, int end)
	{
		return nsoftware.core.TextUtil.Substring(text, start, end);
	}

	// substring from start to the end of the text
	public static string a(string text, int start)
	{
		return nsoftware.core.TextUtil.Substring(text, start);
	}

	public static string b(byte[] data)
	{
		return nsoftware.core.TextUtil.Latin1String(nsoftware.core.TextUtil.NotNull(data));
	}

	public static string c(byte[] data, int offset, int count)
	{
		return nsoftware.core.TextUtil.Latin1String(data, offset, count);
	}

	// decimal text of the number
	public static string b(int value)
	{
		return value.ToString(System.Globalization.CultureInfo.InvariantCulture);
	}

	// hex text of the bytes, for binary replies in messages
	public static string e(byte[] data)
	{
		return nsoftware.core.TextUtil.ToHexString(data, "");
	}

	public static byte[] f(string text)
	{
		return nsoftware.core.TextUtil.Latin1Bytes(nsoftware.core.TextUtil.NotNull(text));
	}

	// copy of the bytes (an empty array for null)
	public static byte[] h(byte[] data)
	{
		return nsoftware.core.TextUtil.Copy(data);
	}

	// the text, or an empty one for null
	public static string h(string text)
	{
		return nsoftware.core.TextUtil.NotNull(text);
	}
}
}
