namespace nsoftware.core
{
  // CardRange record: RangeRecord under the names its callers use.
  internal class ibp41ht : RangeRecord
  {
    public ibp41ht() { }
    internal ibp41ht(string rangeBegin, string rangeEnd, string rangeAction) : base(rangeBegin, rangeEnd, rangeAction) { }

    public string b() { return GetAction(); }
    public string c() { return GetBegin(); }
    public string a() { return GetEnd(); }
    public object Clone() { return MemberwiseClone(); }
  }
}
