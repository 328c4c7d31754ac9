/*
 * Holds one row of the card-type table: a type code, a display name, number prefixes, allowed
 * lengths padded with -1, and a tie-break priority.
 */
namespace nsoftware.core {
	using System;
	using System.Security.Cryptography;

	internal class CardTypeInfo {
		internal int Type;
		internal string Name;
		internal string[] Prefixes;
		internal int[] Lengths;
		internal int Priority;
		internal CardTypeInfo(int type, string name, string[] prefixes, int[] lengths, int priority) {
			Type = type;
			Name = name;
			Prefixes = prefixes;
			Lengths = lengths;
			Priority = priority;
		}
	}
}
