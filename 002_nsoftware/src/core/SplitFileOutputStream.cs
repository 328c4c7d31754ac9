using System;
using System.IO;
using nsoftware.core.j2cs;


namespace nsoftware.core
{		

	/// <summary>
	/// SplitFileOutputStream writes to a file. When a maximum size is given and the file
	/// name contains a run of '?' characters, writing goes on in a new file each time the
	/// maximum size is reached. In each new file name the run is replaced by the part
	/// number, padded with zeros to the length of the run.
	/// An existing file is only replaced when overwriting is allowed.
	/// </summary>

	internal class SplitFileOutputStream : StreamConnection
	{
		internal ibp41j output = null;
		private bool overwrite = false;
		private string fileName = "";
		private long maxSize = 0;
		private long written = 0;
		private int partCount = 0;

	  public SplitFileOutputStream (string fileName, long maxSize, bool overwrite) {
		this.maxSize = maxSize;
		this.fileName = fileName;
		this.overwrite = overwrite;
		OpenNext(fileName);
	  }

	  private void OpenNext(string path) {
		int start, count, pos;
		string number;
		bool exists, check;
		try { check = output == null; if (!check){
		  output.Close(); }}
		catch ( System.IO.IOException ) {
		  throw new LibraryException(304, "Error closing file \"" + path + "\"."); } 
		written = 0;
		check = maxSize <= 0 || !(path.IndexOf("?") > 0); 
		if (!check){
		  start = path.IndexOf("?");
		  count = 0;
		  for (pos=start; pos < path.Length; pos++){
			check = path[pos] == '?';
			if (check) {
			  count++; }
			else {
			  break ; }}
			number = "" + partCount;
			check = count > number.Length;
			while (check){
			  number = "0" + number;
			  check = count > number.Length; }
			path = TextUtil.a(path, 0, start) + number + TextUtil.a(path, start + count);
			partCount++; }
		exists = new FileInfo(path).Exists;
		check = overwrite || !exists; 
		if (!check) {
		  throw new LibraryException(8, "File \"" + path + "\" exists and Overwrite is set to false."); }
		try {
		  output = new ibp41j(path); } 
		catch ( System.IO.IOException ) {
		  throw new LibraryException(3, "Cannot create file \"" + path + "\"."); }}


		public override void WriteLong(long value) {
		  WriteByte((int)value); }


		public override void WriteChar(char value) {
		  WriteByte(value); }


		public override void Write(byte[] buffer) {
		  Write(buffer, 0, buffer.Length); }


		public override void Write(byte[] buffer, int offset, int length) {
	  int chunk;
	  bool check = !(buffer == null);
	  if (!check) {
		throw new System.NullReferenceException(); }
	  check = offset >= 0 && offset <= buffer.Length && length >= 0 && offset + length <= buffer.Length && !(offset + length < 0);
	  if (!check) {
		throw new System.Exception(); }
	  check = length == 0;
	  if (!check) { 
	  do { 
		chunk = length;
		check = maxSize <= 0;
		if (!check){
		  chunk = (int)System.Math.Min(length, maxSize - written); }
		output.Write(buffer, offset, chunk);
		offset += chunk;
		length -= chunk;
		written += chunk;
		check = maxSize <= 0 || written < maxSize;
		if (!check){
		  OpenNext(fileName); }}
		while (length > 0);}}


		public override void Flush()
		{
			output.Flush();
		}


		public override void Close()
		{
			output.Close();
		}


		public override void WriteByte(int value)
		{
			bool check = maxSize <= 0 || written < maxSize;
			if (!check) 
			{
				OpenNext(fileName);
			}
			try
			{
				output.WriteByte(value);
			}
			catch (System.IO.IOException)
			{	
				throw new LibraryException(3, "Cannot create file \"" + fileName + "\".");
			}	        
			written++;
		}


		public int PartCount() {
		  return partCount;
		}
	}
}
