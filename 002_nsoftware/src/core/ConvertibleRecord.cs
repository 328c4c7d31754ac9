/*
 * Holds eleven string fields and a boolean flag, which are read through getters and copied with
 * Clone. The constructor calls Reset, so every field starts as an empty string and the flag as
 * false. ConvertFields later rewrites some of the fields in place through Convert, so calling it
 * twice converts those fields twice.
 */
using System;

namespace nsoftware.core
{
  internal class ConvertibleRecord : ibp41j0
  {
    protected internal string field01;
    protected internal string field02;
    protected internal string field03;
    protected internal string field04;
    protected internal string field05;
    protected internal string field06;
    protected internal string field07;
    protected internal string field08;
    protected internal string field09;
    protected internal string field10;
    protected internal string field11;
    protected internal bool flag = false;

    public ConvertibleRecord()
    {
      this.Reset();
    }

    public bool GetFlag()
    {
      return this.flag;
    }

    public string GetField01()
    {
      return this.field01;
    }

    public string GetField02()
    {
      return this.field02;
    }

    public string GetField03()
    {
      return this.field03;
    }

    public string GetField04()
    {
      return this.field04;
    }

    public string GetField05()
    {
      return this.field05;
    }

    public string GetField06()
    {
      return this.field06;
    }

    public string GetField07()
    {
      return this.field07;
    }

    public string GetField08()
    {
      return this.field08;
    }

    public string GetField09()
    {
      return this.field09;
    }

    public string GetField10()
    {
      return this.field10;
    }

    public string GetField11()
    {
      return this.field11;
    }

    public object Clone()
    {
      // MemberwiseClone makes a shallow copy, and because strings are immutable, reassigning a
      // field on the copy leaves the original unchanged.
      return this.MemberwiseClone();
    }

    /// <summary>
    /// Also clears a record for reuse, because it restores every field and the flag to their
    /// starting values.
    /// </summary>
    protected internal void Reset()
    {
      this.flag = false;
      this.field01 = "";
      this.field02 = "";
      this.field03 = "";
      this.field04 = "";
      this.field05 = "";
      this.field06 = "";
      this.field07 = "";
      this.field08 = "";
      this.field09 = "";
      this.field10 = "";
      this.field11 = "";
    }

    /// <summary>
    /// Only fields 01 to 04, 08, 10 and 11 are converted; fields 05, 06, 07 and 09 and the flag
    /// keep their values.
    /// </summary>
    protected internal void ConvertFields()
    {
      this.field01 = Convert(this.field01);
      this.field02 = Convert(this.field02);
      this.field03 = Convert(this.field03);
      this.field04 = Convert(this.field04);
      this.field08 = Convert(this.field08);
      this.field10 = Convert(this.field10);
      this.field11 = Convert(this.field11);
    }

    private string Convert(string value)
    {
      // Passes each value to TextUtil.b with the fixed first argument 3 and returns that result as
      // the new field value.
      return TextUtil.b(3, value);
    }
  }
}
