using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class RecordData {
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
		data = ibp41i.h(value);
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
}
}
