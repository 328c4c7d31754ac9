/*
 * Pairs a name string with a value string, set through the constructor or the setters; the
 * parameterless constructor starts both as empty strings.
 */
using System;

namespace nsoftware.core
{
  internal class NamedValue : ibp41j0
  {
    public NamedValue() : this("", "")
    {
    }

    private string name = "";
    private string value = "";

    public NamedValue(string name, string value)
    {
      SetName(name);
      SetValue(value);
    }

    public void SetName(string name)
    {
      this.name = name;
    }

    public void SetValue(string value)
    {
      this.value = value;
    }

    public string GetName()
    {
      return name;
    }

    public string GetValue()
    {
      return value;
    }

    /// <summary>
    /// Equality looks only at the name. A plain string matches when it equals the name, and a
    /// NamedValue matches on its name whatever its value. Null or any other type gives false.
    /// </summary>
    public override bool Equals(System.Object o)
    {
      if (o is string)
      {
        return GetName().Equals((string)o);
      }
      else if (o is NamedValue)
      {
        return GetName().Equals(((NamedValue)o).GetName());
      }
      else
      {
        return false;
      }
    }

    public object Clone()
    {
      return this.MemberwiseClone();
    }
  }
}
