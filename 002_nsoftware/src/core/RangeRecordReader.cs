/*
 * Collects begin, end and action text as names arrive through b5 and turns each CR name into a
 * record handed to the target. b6 keeps only the latest text, so text must arrive before its name;
 * nothing is recorded until SetTarget supplies a target.
 */
using System;
using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
/// <summary><p>Collects begin/end/action range records from parsed input.</p></summary>
internal class RangeRecordReader : XmlParser {
	private ibp41j9 target = null;
	private string currentText = "";
	private string begin = "";
	private string end = "";
	private string action = "";
	
	internal bool hasExtension = false;
	
	/// <summary><p>Constructor for RangeRecordReader.</p></summary>
	public RangeRecordReader(object owner) : base(null, owner) { 
		Reset();
	}
	
	internal void Reset()
	{
		target = null; hasExtension = false; currentText = ""; begin = ""; end = ""; action = "";
	}
	
	internal int Clear()
	{
		Reset();
		return 0;
	}
	
	internal bool HasExtension() { return hasExtension; }

	internal void SetTarget(ibp41j9 newTarget) {
		target = newTarget;
	}

	public override void b6(string text) {
		currentText = text;
	}

	public override void b5(string namespaceUri, string name, string qualifiedName, bool flag) {
	   if (target == null) return;
		// Names match case-sensitively, so "Begin" is ignored.
		if (name.Equals("begin")) begin = currentText;
		else if (name.Equals("end")) end = currentText;
		else if (name.Equals("action")) action = currentText;
		else if (name.Equals("CR")) {
			// Each record goes both into target.alm and through target.a; the pending values then
			// clear, so the next CR starts from empty strings and a missing begin, end or action
			// is sent as "".
			target.alm.Add(new ibp41ht(begin, end, action));
			target.a(begin, end, action);
			currentText = ""; begin = ""; end = ""; action = "";
		} else if (name.Equals("Extension")) hasExtension = true;
	}
}
}
