/*
 * Holds one certificate's fields as mutable values: nine strings, an encoded byte array, an
 * integer and an item list, each with a named getter and setter. The one-letter methods at the end
 * only forward to those named accessors.
 */
using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class RecordData {
	/// <summary>
	/// Fields start from ibp41d4 values rather than null, so reads before any set still return a
	/// value.
	/// </summary>
	private byte[] data = ibp41d4.b;
	private int number = 0;
	private String text1 = ibp41d4.hx;
	private String text2 = ibp41d4.hx;
	private String text3 = ibp41d4.hx;
	private String text4 = ibp41d4.hx;
	private String text5 = ibp41d4.hx;
	private String text6 = ibp41d4.hx;
	private String text7 = ibp41d4.hx;
	private String text8 = ibp41d4.hx;
	private String text9 = ibp41d4.hx;
	private j2cs.ibp41d items = new j2cs.ibp41d();

	internal RecordData() {
	}

	public byte[] GetData() {
		return data;
	}

	public void SetData(byte[] value) {
		// Stores whatever TextUtil.h returns for value, not the caller's array reference itself.
		data = TextUtil.h(value);
	}

	public String GetText1() {
		return text1;
	}

	public void SetText1(String value) {
		text1 = value;
	}

	public String GetText2() {
		return text2;
	}

	public void SetText2(String value) {
		text2 = value;
	}

	public j2cs.ibp41d GetItems() {
		return items;
	}

	public void SetItems(j2cs.ibp41d value) {
		// Replaces the list reference; GetItems then returns that same list object to every
		// caller.
		items = value;
	}

	public String GetText3() {
		return text3;
	}

	public void SetText3(String value) {
		text3 = value;
	}

	public String GetText4() {
		return text4;
	}

	public void SetText4(String value) {
		text4 = value;
	}

	public String GetText5() {
		return text5;
	}

	public void SetText5(String value) {
		text5 = value;
	}

	public int GetNumber() {
		return number;
	}

	public void SetNumber(int value) {
		number = value;
	}

	public String GetText6() {
		return text6;
	}

	public void SetText6(String value) {
		text6 = value;
	}

	public String GetText7() {
		return text7;
	}

	public void SetText7(String value) {
		text7 = value;
	}

	public String GetText8() {
		return text8;
	}

	public void SetText8(String value) {
		text8 = value;
	}

	public String GetText9() {
		return text9;
	}

	public void SetText9(String value) {
		text9 = value;
	}

	// Names the certificate and its stores use: text1 issuer, text2 valid-from date, text3 key algorithm,
	// text4 subject, text5 version, text6 certificate id, text7 serial number, text8 valid-to date,
	// text9 signature algorithm; data the encoding, number the key length, items the extensions.
	public String a() { return GetText1(); }
	public String b() { return GetText2(); }
	public String c() { return GetText3(); }
	public byte[] d() { return GetData(); }
	public String e() { return GetText4(); }
	public String f() { return GetText5(); }
	public String g() { return GetText6(); }
	public String h() { return GetText7(); }
	public String i() { return GetText8(); }
	public int j() { return GetNumber(); }
	public j2cs.ibp41d k() { return GetItems(); }
	public String l() { return GetText9(); }
	/// <summary>
	/// Setter letters do not match the getter letters: i(String) writes text1 while i() reads
	/// text8, and a(String) writes text8 while a() reads text1, so check each alias's target before
	/// using it.
	/// </summary>
	public void a(byte[] value) { SetData(value); }
	public void a(int value) { SetNumber(value); }
	public void a(j2cs.ibp41d value) { SetItems(value); }
	public void i(String value) { SetText1(value); }
	public void e(String value) { SetText2(value); }
	public void f(String value) { SetText3(value); }
	public void b(String value) { SetText4(value); }
	public void g(String value) { SetText5(value); }
	public void d(String value) { SetText6(value); }
	public void c(String value) { SetText7(value); }
	public void a(String value) { SetText8(value); }
	public void h(String value) { SetText9(value); }
}
}
