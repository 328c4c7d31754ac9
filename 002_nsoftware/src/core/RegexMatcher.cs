/*
 * Steps through the matches of one .NET regular expression. a(string) runs the search and moves to
 * the first match, b() moves to the next, a(int) reads a group of the current match, and a()
 * rewinds to the first match without searching again. matchStart, matchEnd and previousEnd track
 * positions as the matching advances.
 */
namespace nsoftware.core {
	using System;
	using System.Windows.Forms;
	using System.Text.RegularExpressions;
	
	internal class RegexMatcher {
		private RegexOptions options = RegexOptions.None;
		private String pattern = "";
		private MatchCollection matches = null;
		private int matchIndex = 0;
		private Match currentMatch = null;
		private int matchStart = 0;
		private int matchEnd = 0;
		private int previousEnd = 0;
		private bool found = false;
		private String input = "";

		/**
		*	@param sPattern:		pattern to match
		*	@param nFlags:		1 = singleline, 2 = multiline (ignored with singleline), 4 = case-insensitive
		*/
		public RegexMatcher(String sPattern, int nFlags) {
			options = RegexOptions.None;
			// Singleline takes precedence: flags 3 give Singleline only, while flags 6 give
			// Multiline with IgnoreCase.
			if ((nFlags & 1) == 1)
				options |= RegexOptions.Singleline;
			else if ((nFlags & 2) == 2)
				options |= RegexOptions.Multiline;
			if ((nFlags & 4) == 4)
				options |= RegexOptions.IgnoreCase;
			pattern = sPattern;
		}

		/**
		*	@param sInput:		The string to search
		*	@return true if a first match was found
		*/
		public bool a(String sInput) {
			input = sInput;
			// The matches are collected here once, and b() and a() then only index into this
			// collection. So a(string) must run before b() or a(), which read matches.
			matches = Regex.Matches(sInput, pattern, options);
			a();
			return found;
		}

		/**
		*	Advances the search to the next match.
		*	@return true if the next match was found
		*/
		public bool b() {
			bool result = false;
			if (matchIndex < matches.Count) {
				currentMatch = matches[matchIndex++];		// grab the current match, increment idx
				// previousEnd keeps the end of the preceding match and is 0 before the first one.
				// matchEnd is exclusive, so a 3-character match at index 5 gives matchStart 5 and
				// matchEnd 8.
				previousEnd = matchEnd;
				matchStart = currentMatch.Index;			// start of current match
				matchEnd = matchStart + currentMatch.Length;	// just after end of current match
				result = true;								// indicate we were able to advance
			} else {
				// The position fields keep the last match's values after the matches run out.
				currentMatch = null;						// pattern has no more matches
			}
			return result;
		}

		/**
		*	Returns the text of the specified group of the current match.
		*
		*	@param idx --	which match group do you want?
		*					the entire string is 0, and sub matches
		*					(i.e. grouped () expressions) are 1,2,... etc.
		*/
		public String a(int idx) {
			// Needs a current match, meaning a(string), a() or b() has just returned true.
			// Otherwise currentMatch is null.
			return currentMatch.Groups[idx].Value;
		}

		/**
		*	Resets the search to the first match.
		*/
		public void a() {
			matchIndex = 0;
			currentMatch = null;
			matchStart = 0;
			matchEnd = 0;
			previousEnd = 0;
			// found records whether the input has any match at all.
			found = b();						// advance to the first match
		}
	}
}
