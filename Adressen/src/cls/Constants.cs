namespace Adressen.cls;

public static class Constants
{
    /// <summary>The reserved group of starred addresses ("*" in the group box).</summary>
    public const string StarGroupName = "★";

    /// <summary>Extension of the view-state file beside a database.</summary>
    public const string AnsichtExtension = ".ansicht";

    /// <summary>Extension of address databases.</summary>
    public const string DatabaseExtension = ".adb";
}
