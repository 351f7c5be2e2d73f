namespace Adressen.cls;

public static class Enums
{
    /// <summary>The buttons of a message dialog (Utils.MsgTaskDlg), combinable: Yes | No.</summary>
    [Flags]
    public enum TaskDialogButtons
    {
        None = 0,
        Ok = 1,
        Yes = 2,
        No = 4
    }
}
