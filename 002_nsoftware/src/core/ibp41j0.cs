namespace nsoftware.core
{
  // Common base of the record classes held by the components' collection properties.
  internal class ibp41j0
  {
  }
}
