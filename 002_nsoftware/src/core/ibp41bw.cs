namespace nsoftware.core
{
  // EPResponse record: a ConvertibleRecord whose fields hold, in order, ApprovalCode, AVSResult, Code,
  // CVVResult, Data, ErrorCode, ErrorText, InvoiceNumber, ProcessorCode, Text and TransactionId;
  // the flag is Approved.
  internal class ibp41bw : ConvertibleRecord
  {
    internal string ahw { get { return field01; } set { field01 = value; } }
    internal string ahx { get { return field02; } set { field02 = value; } }
    internal string ahy { get { return field03; } set { field03 = value; } }
    internal string ahz { get { return field04; } set { field04 = value; } }
    internal string aia { get { return field05; } set { field05 = value; } }
    internal string aib { get { return field06; } set { field06 = value; } }
    internal string aic { get { return field07; } set { field07 = value; } }
    internal string aid { get { return field08; } set { field08 = value; } }
    internal string aie { get { return field09; } set { field09 = value; } }
    internal string aif { get { return field10; } set { field10 = value; } }
    internal string aig { get { return field11; } set { field11 = value; } }
    internal bool aih { get { return flag; } set { flag = value; } }

    public string j() { return GetField01(); }
    public string c() { return GetField02(); }
    public string b() { return GetField03(); }
    public string h() { return GetField04(); }
    public string f() { return GetField05(); }
    public string g() { return GetField06(); }
    public string k() { return GetField07(); }
    public string l() { return GetField08(); }
    public string e() { return GetField09(); }
    public string m() { return GetField10(); }
    public string a() { return GetField11(); }
    public bool i() { return GetFlag(); }
    public object o() { return Clone(); }
  }
}
