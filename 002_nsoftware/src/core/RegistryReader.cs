/*
 * Reads a named value under a key of the current user's registry hive as a string, giving an empty
 * string when the key or the value is missing or cannot be read.
 */
using System;


namespace nsoftware.core
{


	/// <summary>
	/// Reads string values from the current user's registry.
	/// </summary>

	internal class RegistryReader
	{
	
	  public static string Read(string keyPath, string valueName) {
		return Read(Microsoft.Win32.Registry.CurrentUser, keyPath, valueName);
		}

	  private static string Read(Microsoft.Win32.RegistryKey root, string keyPath, string valueName)
	  {
		string value;
		Microsoft.Win32.RegistryKey key = root.OpenSubKey(keyPath);
		if (key == null) {
		  return string.Empty; }
		try { 
		  value = key.GetValue(valueName).ToString(); }
		catch (System.Exception) {
		  value = string.Empty; }
		return value; }
	}
}
