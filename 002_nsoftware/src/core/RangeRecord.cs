/*
 * Stores one begin, end and action triple, fixed at construction since no setters exist; the
 * getters return the stored strings exactly as given.
 */
using System;
using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
/// <summary><p>Holds one range record with its begin, end and action values.</p></summary>
internal class RangeRecord: ibp41j0 { 
	private string begin;
	private string end;
	private string action;
	
	/// <summary><p>Constructor for RangeRecord.</p></summary>
	public RangeRecord() : this("", "", "") {}
	
	/// <summary><p>Constructor for RangeRecord.</p></summary>
	///
	/// <param name="rangeBegin">range begin.</param>
	/// <param name="rangeEnd">range end.</param>
	/// <param name="rangeAction">range action.</param>
	protected internal RangeRecord(string rangeBegin, string rangeEnd, string rangeAction) {
		// Values are kept as passed, so a null argument stays null; only the parameterless
		// constructor guarantees empty strings instead.
		begin = rangeBegin;
		end = rangeEnd;
		action = rangeAction;
	}
	
	/// <summary><p>Range begin.</p></summary>
	public string GetBegin() {
		return begin;
	}
	
	/// <summary><p>Range end.</p></summary>
	public string GetEnd() {
		return end;	
	}
	
	/// <summary><p>Range action.</p></summary>
	public string GetAction() {
		return action;
	}
}
}
