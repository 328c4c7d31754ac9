namespace nsoftware.core.j2cs
{
/// <summary>Encodes form values (application/x-www-form-urlencoded, UTF-8).</summary>
internal static class ibp41k
{
	public static string a(string value)
	{
		return System.Web.HttpUtility.UrlEncode(value == null ? "" : value);
	}
}
}
