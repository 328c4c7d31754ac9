namespace nsoftware.core
{
  // Multiline text editor dialog under the names its callers use.
  internal class ibp41ko : MultilineEditorForm
  {
    public ibp41ko(string text) : base(text) { }

    public object b() { return Value; }
  }
}
