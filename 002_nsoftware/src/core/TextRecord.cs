/*
 * Stores thirteen independent string fields, each with a plain setter and getter, all starting as
 * empty strings. A caller fills a record field by field and reads it back. Clone copies the
 * current field values into a new record.
 */
namespace nsoftware.core
{
  internal class TextRecord : ibp41j0
  {
    private string field01;
    private string field02;
    private string field03;
    private string field04;
    private string field05;
    private string field06;
    private string field07;
    private string field08;
    private string field09;
    private string field10;
    private string field11;
    private string field12;
    private string field13;

    /// <summary>
    /// Every field is set to an empty string so the getters return "" rather than null before any
    /// setter runs; the call order here has no effect because each setter touches only its own
    /// field.
    /// </summary>
    public TextRecord()
    {
      SetField01("");
      SetField02("");
      SetField03("");
      SetField04("");
      SetField05("");
      SetField06("");
      SetField07("");
      SetField09("");
      SetField08("");
      SetField10("");
      SetField11("");
      SetField12("");
      SetField13("");
    }

    /// <summary>
    /// Stores the argument as given with no checks, so passing null makes GetField01 return null;
    /// the other setters behave the same way for their own fields.
    /// </summary>
    public void SetField01(string value)
    {
      field01 = value;
    }

    public void SetField02(string value)
    {
      field02 = value;
    }

    public void SetField03(string value)
    {
      field03 = value;
    }

    public void SetField04(string value)
    {
      field04 = value;
    }

    public void SetField05(string value)
    {
      field05 = value;
    }

    public void SetField06(string value)
    {
      field06 = value;
    }

    public void SetField07(string value)
    {
      field07 = value;
    }

    public void SetField09(string value)
    {
      field09 = value;
    }

    public void SetField08(string value)
    {
      field08 = value;
    }

    public void SetField10(string value)
    {
      field10 = value;
    }

    public void SetField11(string value)
    {
      field11 = value;
    }

    public void SetField12(string value)
    {
      field12 = value;
    }

    public void SetField13(string value)
    {
      field13 = value;
    }

    public string GetField01()
    {
      return field01;
    }

    public string GetField02()
    {
      return field02;
    }

    public string GetField03()
    {
      return field03;
    }

    public string GetField04()
    {
      return field04;
    }

    public string GetField05()
    {
      return field05;
    }

    public string GetField06()
    {
      return field06;
    }

    public string GetField07()
    {
      return field07;
    }

    public string GetField09()
    {
      return field09;
    }

    public string GetField08()
    {
      return field08;
    }

    public string GetField10()
    {
      return field10;
    }

    public string GetField11()
    {
      return field11;
    }

    public string GetField12()
    {
      return field12;
    }

    public string GetField13()
    {
      return field13;
    }

    public string GetUnusedField()
    {
      return "";
    }

    public void SetUnusedField(string value)
    {
    }

    /// <summary>
    /// MemberwiseClone makes a shallow copy. Because the fields are immutable strings, calling a
    /// setter on the copy replaces only the copy's reference and leaves the source record
    /// unchanged.
    /// </summary>
    public object Clone()
    {
      return this.MemberwiseClone();
    }
  }
}
