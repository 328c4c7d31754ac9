namespace nsoftware.core
{
	internal class ibp41fq
	{
		public static ibp41kt[] a = new ibp41kt[68]
		{
		null, new ibp41bo(), new ibp41b(), new ibp41b0(), new ibp41bg(), new ibp41ax(), new ibp41la(), new ibp41a8(), new ibp41dq(), new ibp41ao(),
		new ibp41ln(), new ibp41j(), new ibp41d(), new ibp41s(), new ibp41kz(), new ibp41lj(), new ibp41lc(), new ibp41lt(), new ibp41ap(), new ibp41c6(),
		new ibp41f7(), new ibp41db(), new ibp41cv(), new ibp41c0(), new ibp41ce(), new ibp41co(), new ibp41by(), new ibp41b5(), new ibp41eq(), new ibp41ev(),
		new ibp41kr(), new ibp41lf(), new ibp41kf(), new ibp41k0(), new ibp41j1(), new ibp41kn(), new ibp41jo(), new ibp41ka(), new ibp41m(), new ibp41cr(),
		new ibp41he(), new ibp41f2(), new ibp41ga(), new ibp41kw(), new ibp41gk(), new ibp41gu(), new ibp41gy(), new ibp41g1(), new ibp41g6(), new ibp41kd(),
		new ibp41bx(), new ibp41a9(), new ibp41a3(), new ibp41c2(), new ibp41bi(), new ibp41b3(), new ibp41c8(), new ibp41cm(), new ibp41cb(), new ibp41cz(),
		new ibp41e1(), new ibp41e8(), new ibp41el(), new ibp41es(), new ibp41hs(), new ibp41fw(), new ibp41fd(), new ibp41fg()
		};
	}
}
