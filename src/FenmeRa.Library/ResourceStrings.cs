using System;

/// <summary>
/// Hidden-string resources. This class only lets the code build and run: it decodes nothing and
/// returns String.Empty for every number.
/// </summary>
public static class ResourceStrings
{
    public static string gp(int id)
    {
        return String.Empty;
    }
}
