/*
 * Reads one file, or a series of numbered files when the name holds a run of '?' after its first
 * character. OpenNext closes the open part and opens the next name, built from the template and
 * partCount. ReadByte and Available call it once the open part has no bytes left. A failed open
 * ends the series, after which reads return -1.
 */
using System;
using System.IO;
using nsoftware.core.j2cs;


namespace nsoftware.core
{


	/// <summary>
	/// SplitFileInputStream reads a file. When the file name contains a run of '?'
	/// characters, reading goes on through the numbered parts in order, the run being
	/// replaced by the part number padded with zeros.
	/// </summary>

	internal class SplitFileInputStream : StreamConnection
	{
		private ibp41e input;

		private string fileName = "";
		private bool multiPart = false;
		private int partCount = 0;


		public SplitFileInputStream(string fileName) {
		  this.fileName = fileName;
		  OpenNext(fileName);
		}

		private void OpenNext(string path) {
		  int start, count, pos;
		  string number;
		  bool exists, check;
		  try { check = input == null; if (!check) input.Close(); } 
		  catch (System.IO.IOException) { throw new LibraryException(304, "Error closing file \"" + path + "\"."); }
		  // If there is no '?', or it sits at index 0, the name is treated as a single file.
		  check = path.IndexOf("?") <= 0; 
		  if (!check) {
			multiPart = true;
			start = path.IndexOf("?");
			count = 0;
			for (pos=start; pos < path.Length; pos++){
			  check = path[pos] == '?';
			  if (check) {
				count++; }
			  else {
				break ; }}
			// Pads partCount with zeros to the run's width but never truncates it: "log??.txt"
			// gives "log00.txt" for part 0, and part 100 gives "log100.txt".
			number = "" + partCount;
			check = count > number.Length;
			while (check) {
			  number = "0" + number;
			  check = count > number.Length; }
			path = TextUtil.a(path, 0, start) + number + TextUtil.a(path, start + count);
			partCount++; }
		  exists = new FileInfo(path).Exists;
		  // For a series, partCount is already at least 1 here, so a missing file is an error only
		  // for a single file.
		  check = partCount != 0 || exists; 
		  if (!check) {
			throw new LibraryException(4, "File \"" + path + "\" does not exist."); }
		  try {
			input = new ibp41e(path); }
		  catch (System.IO.IOException) {
			// For a series, a failed open marks the end: input becomes null and partCount steps
			// back, so it counts only the parts opened. For example, three existing parts leave it
			// at 3.
			check = partCount > 0;
			if (!check) throw new LibraryException(4, "Cannot open file \"" + path + "\" for reading.");
			input = null;
			multiPart = false;
			partCount--; }}

		public override int ReadByte() {
		  if (multiPart && Available() == 0) OpenNext(fileName);
		  return input == null ? -1 : input.ReadByte(); }

		public override int Read(byte[] buffer) { 
		  return Read(buffer, 0, buffer.Length); }

		public override int Read(byte[] buffer, int offset, int length){ 
		  int value, count;
		  bool check = !(buffer == null);
		  if (!check) {
			throw new System.NullReferenceException(); }
		  check = offset >= 0 && offset <= buffer.Length && length >= 0 && offset + length <= buffer.Length && !(offset + length < 0);
		  if (!check) {
			throw new System.Exception(); }
		  check = length == 0;
		  if (!check) {
			value = ReadByte();
			check = value == -1;
			if (!check) {
			  buffer[offset] = (byte)value;
			  count = 1;
			  // An IOException partway through ends the read and returns the bytes already stored.
			  try { 
				while (count < length) {
				  value = ReadByte();
				  check = value == -1;
				  if (check) {
					break ; }
				  check = buffer == null;
				  if (!check){
					buffer[offset + count] = (byte)value; }
				  count++; }}
			  catch (System.IO.IOException) {
			  }    
			  return count; }
			else { 
			  return -1; }}
		  else { 
			return 0; }}

		/// <summary>
		/// Skips only within the part that is currently open.
		/// </summary>
		public override long Skip(long count) {
		  return input.Skip(count); }

		public override int Available() {
		  if (multiPart && input.Available() == 0) OpenNext(fileName);
		  return input == null ? 0 : input.Available(); }

		public override void Close() {
		  if (input != null) input.Close(); }

		public int PartCount() {
		  return partCount; }
	}
}
