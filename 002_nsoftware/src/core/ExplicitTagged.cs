/*
 * Wraps one inner value under a tag that the caller passes to the constructor.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class ExplicitTagged : ibp41g2 {
	internal ibp41g2 inner = new ibp41g2();

	public ExplicitTagged(int tag) : base()
	{
		ug = tag;
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		inner.dv(content);

		content.b(ug);
		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		// Plain dw reads through input.j() and never calls content.z(). The inner value keeps
		// whatever ibp41g2 object it already holds.
		ibp41de content = input.j();
		c(content);
		inner.dw(content);
	}

	/// <summary>
	/// Installs the caller's typed object as inner before reading, so that later type checks on
	/// inner see that concrete type.
	/// </summary>
	public void DecodeAs(ibp41de input, ibp41g2 value) {
		ibp41de content = input.x();
		c(content);

		inner = value;
		inner.dw(content);

		content.z();
	}

	// Names as the callers use them.
	internal ibp41g2 xg { get { return inner; } set { inner = value; } }
	public void a(ibp41de input, ibp41g2 value) { DecodeAs(input, value); }
}
}
