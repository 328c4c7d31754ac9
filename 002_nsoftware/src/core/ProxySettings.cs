/*
 * Holds a proxy's server, port, credentials and options, and keeps an authorization value in step
 * with them. Each change of user or password recomputes that value, choosing a scheme clears the
 * credentials, and setting the value directly switches the scheme to 2. Static helpers read the
 * system proxy from the Windows registry.
 */
using System;


namespace nsoftware.core
{


	/// <summary>
	/// Proxy server settings, including the authorization value built from the
	/// user and password.
	/// </summary>

	internal class ProxySettings : System.ICloneable
	{
		public string authorization = empty;
		private string password = empty;
		private int port = 80;
		private string server = empty;
		private int ssl = 0;
		private string user = empty;
		private int authScheme = 0;
		private bool autoDetect = false;
	  

	  public ProxySettings() {}

	  public ProxySettings(string server, int port) 
		:
		this(server, port, "", "", 0, false)
	  {}

	  public ProxySettings(string server, int port, string user, string password)
		:
		this(server, port, user, password, 0, false)
	  {}

	  /// <summary>
	  /// Password is set before user, so the first recompute sees an empty user and gives an empty
	  /// value. SetUser then builds the final one, as Basic, since the scheme is still 0.
	  /// </summary>
	  public ProxySettings(string server, int port, string user, string password, int ssl, bool autoDetect)
	  {
		SetServer(server);
		SetPassword(password);
		SetPort(port);
		SetSsl(ssl);
		SetUser(user);
		SetAutoDetect(autoDetect);
	  }

	  public int GetAuthScheme() {
		return authScheme; }

	  public string GetAuthorization() {
		return authorization; }

	  public string GetPassword() {
		return password; }

	  public int GetPort() {
		return port; }

	  public string GetServer() {
		return server; }

	  public int GetSsl() {
		return ssl; }

	  public string GetUser() {
		return user; }

	  public bool GetAutoDetect() {
		return autoDetect; }

	  public void SetAuthScheme(int value)
	  {
		authScheme = value;
		// The credentials are cleared, so they must be set again after the scheme is chosen before
		// any value can be built.
		authorization = password = user = empty;
	  }

	  public void SetAuthorization(string value)
	  {
		authorization = value == null ? empty : value;
		// A later SetUser or SetPassword keeps this value only while both credentials are
		// non-empty; if either is empty, the value is cleared.
		authScheme = 2;
	  }

	  public void SetPassword(string value)
	  {
		password = TextUtil.h(value);
		UpdateAuthorization();
	  }

	  public void SetPort(int value) {
		port = value; }

	  public void SetServer(string value) {
		server = value != null ? value : empty; }

	  public void SetSsl(int value) {
		ssl = value; }

	  public void SetUser(string value)
	  {
		user = TextUtil.h(value);
		UpdateAuthorization();
	  }

	  public void SetAutoDetect(bool value) {
		autoDetect = value; }

	  public static bool IsSystemProxyEnabled()
	  {
		return RegistryReader.Read("Software\\Microsoft\\Windows\\CurrentVersion\\Internet Settings", "ProxyEnable").Equals("1");
	  }

	  public static string GetSystemProxyServer() {
		return RegistryReader.Read("Software\\Microsoft\\Windows\\CurrentVersion\\Internet Settings", "ProxyServer"); }

	  private void UpdateAuthorization()
	  {
		if (user.Length == 0 || password.Length == 0) { authorization = empty; return; }
		// Only scheme 0 builds a value here; schemes 1, 4 and any other leave the current one as
		// it is.
		switch (authScheme)
		{
		case 0: 
		  authorization = "Basic " + TextUtil.a(1, user + ibp41d4.h + password);
		  break;
		case 1: 
		  break;
		case 4: 
		  break;
		}
	  }

		public object Clone() { return MemberwiseClone(); }

	  private static string empty = "";
	}
}
