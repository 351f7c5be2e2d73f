// Stand-in for System.Windows.Forms.TaskDialog (.NET 5+), which net48 and Mono lack (Mono has no comctl32
// task dialog either). Shows a TaskDialogPage as a plain modal Windows Forms dialog: heading, text, icon,
// command links, radio buttons, progress bar, expander, verification check box, footnote and buttons.
// ShowDialog returns the clicked button; Esc or the close box give TaskDialogButton.Cancel when allowed.
namespace System.Windows.Forms;

public class TaskDialog
{
    private readonly TaskDialogForm _form;

    private TaskDialog(TaskDialogPage page) => _form = new TaskDialogForm(this, page);

    /// <summary>Shows <paramref name="page"/> modally, owned by the active window.</summary>
    public static TaskDialogButton ShowDialog(TaskDialogPage page, TaskDialogStartupLocation startupLocation = TaskDialogStartupLocation.CenterOwner) =>
        ShowDialogCore(Form.ActiveForm, page, startupLocation);

    public static TaskDialogButton ShowDialog(IWin32Window owner, TaskDialogPage page, TaskDialogStartupLocation startupLocation = TaskDialogStartupLocation.CenterOwner) =>
        ShowDialogCore(owner == null ? null : Control.FromHandle(owner.Handle), page, startupLocation);

    public static TaskDialogButton ShowDialog(IntPtr hwndOwner, TaskDialogPage page, TaskDialogStartupLocation startupLocation = TaskDialogStartupLocation.CenterOwner) =>
        ShowDialogCore(hwndOwner == IntPtr.Zero ? null : Control.FromHandle(hwndOwner), page, startupLocation);

    /// <summary>Ends the dialog with the result <see cref="TaskDialogButton.Cancel"/>.</summary>
    public void Close()
    {
        if (_form.InvokeRequired)
            _form.BeginInvoke(new Action(() => _form.CloseWith(TaskDialogButton.Cancel)));
        else
            _form.CloseWith(TaskDialogButton.Cancel);
    }

    internal void Navigate(TaskDialogPage page)
    {
        if (_form.InvokeRequired)
            _form.Invoke(new Action(() => _form.ShowPage(page)));
        else
            _form.ShowPage(page);
    }

    internal void PageChanged() => _form.RequestRebuild();

    private static TaskDialogButton ShowDialogCore(Control? owner, TaskDialogPage page, TaskDialogStartupLocation startupLocation)
    {
        if (page == null) throw new ArgumentNullException(nameof(page));
        if (page.BoundDialog != null) throw new InvalidOperationException("Die Seite wird bereits angezeigt.");

        // Awaits inside the Created handlers must come back to this thread, also when no message loop runs yet.
        SynchronizationContext? previousContext = SynchronizationContext.Current;
        if (previousContext is not WindowsFormsSynchronizationContext)
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        try
        {
            var dialog = new TaskDialog(page);
            using TaskDialogForm form = dialog._form;
            Form? ownerForm = owner?.FindForm();
            // A hidden or minimized owner (e.g. the main window in the tray) has no place to centre on.
            bool ownerShown = ownerForm is { Visible: true } && ownerForm.WindowState != FormWindowState.Minimized;
            form.StartPosition = ownerShown && startupLocation == TaskDialogStartupLocation.CenterOwner
                ? FormStartPosition.CenterParent
                : FormStartPosition.CenterScreen;
            if (ownerForm != null)
                form.ShowDialog(ownerForm);
            else
                form.ShowDialog();
            return form.Result ?? TaskDialogButton.Cancel;
        }
        finally
        {
            if (previousContext is not WindowsFormsSynchronizationContext)
                SynchronizationContext.SetSynchronizationContext(previousContext);
        }
    }
}
