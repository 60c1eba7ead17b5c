using System;

/// <summary>
/// Hidden-string table. This class only lets the code build and run: it decodes nothing and
/// returns String.Empty for every number.
/// </summary>
public static class StringTable
{
	public static string Get(int id)
	{
		return String.Empty;
	}
}
