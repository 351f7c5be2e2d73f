// Stand-in for the TaskDialog family of Windows Forms (.NET 5+): TaskDialogPage and the parts a page holds
// (buttons, command links, radio buttons, verification check box, expander, footnote, progress bar, icons).
// net48 and Mono have no task dialog and no served package brings one; TaskDialog.cs shows the page as a
// plain modal Windows Forms dialog. Only the members the program uses, plus TaskDialogIcon.Question and
// TaskDialogStartupLocation.CenterParent, which the program uses although .NET has neither.
using System.Collections.ObjectModel;

namespace System.Windows.Forms;

/// <summary>Where the dialog opens. <see cref="CenterParent"/> means the same as <see cref="CenterOwner"/>.</summary>
public enum TaskDialogStartupLocation
{
    CenterScreen = 0,
    CenterOwner = 1,
    CenterParent = CenterOwner,
}

public enum TaskDialogExpanderPosition
{
    AfterText = 0,
    AfterFootnote = 1,
}

public enum TaskDialogProgressBarState
{
    Normal = 0,
    Marquee = 3,
}

/// <summary>One page of a task dialog; <see cref="Navigate"/> replaces the shown page by another.</summary>
public class TaskDialogPage
{
    private string? _caption, _heading, _text;
    private TaskDialogIcon? _icon;
    private TaskDialogFootnote? _footnote;
    private TaskDialogExpander? _expander;
    private TaskDialogVerificationCheckBox? _verification;
    private TaskDialogProgressBar? _progressBar;
    private TaskDialogButtonCollection _buttons = new();
    private TaskDialogRadioButtonCollection _radioButtons = new();
    private bool _sizeToContent;

    public string? Caption { get => _caption; set => Set(ref _caption, value); }
    public string? Heading { get => _heading; set => Set(ref _heading, value); }
    public string? Text { get => _text; set => Set(ref _text, value); }
    public TaskDialogIcon? Icon { get => _icon; set => Set(ref _icon, value); }
    public TaskDialogFootnote? Footnote { get => _footnote; set => Set(ref _footnote, value); }
    public TaskDialogExpander? Expander { get => _expander; set => Set(ref _expander, value); }
    public TaskDialogVerificationCheckBox? Verification { get => _verification; set => Set(ref _verification, value); }
    public TaskDialogProgressBar? ProgressBar { get => _progressBar; set => Set(ref _progressBar, value); }
    public TaskDialogButtonCollection Buttons { get => _buttons; set => Set(ref _buttons, value ?? throw new ArgumentNullException(nameof(value))); }
    public TaskDialogRadioButtonCollection RadioButtons { get => _radioButtons; set => Set(ref _radioButtons, value ?? throw new ArgumentNullException(nameof(value))); }

    /// <summary>Whether Esc and the title bar's close box end the dialog with <see cref="TaskDialogButton.Cancel"/>.</summary>
    public bool AllowCancel { get; set; }

    /// <summary>Whether the dialog grows to the width its texts need instead of wrapping them at a fixed width.</summary>
    public bool SizeToContent
    {
        get => _sizeToContent;
        set
        {
            if (_sizeToContent == value) return;
            _sizeToContent = value;
            BoundDialog?.PageChanged();
        }
    }

    /// <summary>The button that has the focus when the page is shown (standard buttons match by kind).</summary>
    public TaskDialogButton? DefaultButton { get; set; }

    /// <summary>The dialog that shows this page now; null before it is shown and after it closed or navigated away.</summary>
    public TaskDialog? BoundDialog { get; internal set; }

    /// <summary>Raised once the page is shown: after the dialog opened, or after <see cref="Navigate"/> switched to it.</summary>
    public event EventHandler? Created;

    /// <summary>Shows <paramref name="page"/> in the dialog that shows this page.</summary>
    public void Navigate(TaskDialogPage page)
    {
        if (page == null) throw new ArgumentNullException(nameof(page));
        if (BoundDialog == null) throw new InvalidOperationException("Die Seite wird in keinem Dialog angezeigt.");
        BoundDialog.Navigate(page);
    }

    internal void OnCreated() => Created?.Invoke(this, EventArgs.Empty);

    private void Set<T>(ref T field, T value)
    {
        if (Equals(field, value)) return;
        field = value;
        BoundDialog?.PageChanged();
    }
}

public class TaskDialogButtonCollection : Collection<TaskDialogButton>
{
}

public class TaskDialogRadioButtonCollection : Collection<TaskDialogRadioButton>
{
}

/// <summary>
/// A button of a task dialog. The standard buttons (<see cref="OK"/>, <see cref="Cancel"/>, ...) are new instances
/// on each call that compare equal by kind; other buttons compare by reference.
/// </summary>
public class TaskDialogButton
{
    private readonly DialogResult _standardResult;
    private bool _enabled = true;

    public TaskDialogButton() : this(null)
    {
    }

    public TaskDialogButton(string? text, bool enabled = true, bool allowCloseDialog = true)
    {
        Text = text;
        _enabled = enabled;
        AllowCloseDialog = allowCloseDialog;
    }

    private TaskDialogButton(DialogResult standardResult, string text) : this(text) => _standardResult = standardResult;

    public static TaskDialogButton OK => new(DialogResult.OK, "OK");
    public static TaskDialogButton Cancel => new(DialogResult.Cancel, "Abbrechen");
    public static TaskDialogButton Yes => new(DialogResult.Yes, "&Ja");
    public static TaskDialogButton No => new(DialogResult.No, "&Nein");
    // DialogResult has no "Close"; Abort stands for it inside this file only.
    public static TaskDialogButton Close => new(DialogResult.Abort, "&Schließen");

    public string? Text { get; set; }

    /// <summary>Whether clicking the button ends the dialog (after <see cref="Click"/> ran).</summary>
    public bool AllowCloseDialog { get; set; }

    public bool Enabled
    {
        get => _enabled;
        set
        {
            _enabled = value;
            if (BoundControl != null) BoundControl.Enabled = value;
        }
    }

    public event EventHandler? Click;

    /// <summary>Clicks the button of the open dialog, as the user would.</summary>
    public void PerformClick()
    {
        if (BoundControl is not IButtonControl control) throw new InvalidOperationException("Die Schaltfläche wird in keinem Dialog angezeigt.");
        control.PerformClick();
    }

    /// <summary>The control that shows this button in the open dialog.</summary>
    internal Control? BoundControl { get; set; }

    internal bool IsStandard => _standardResult != DialogResult.None;

    internal bool IsCancel => _standardResult == DialogResult.Cancel;

    internal void OnClick() => Click?.Invoke(this, EventArgs.Empty);

    public override bool Equals(object? obj) =>
        ReferenceEquals(this, obj) || (obj is TaskDialogButton other && IsStandard && other._standardResult == _standardResult);

    public override int GetHashCode() => IsStandard ? (int)_standardResult : base.GetHashCode();

    public static bool operator ==(TaskDialogButton? left, TaskDialogButton? right) =>
        left is null ? right is null : left.Equals(right);

    public static bool operator !=(TaskDialogButton? left, TaskDialogButton? right) => !(left == right);

    public override string ToString() => Text ?? string.Empty;
}

/// <summary>A large button in the content area with a line of description under its text.</summary>
public class TaskDialogCommandLinkButton : TaskDialogButton
{
    public TaskDialogCommandLinkButton(string? text, string? descriptionText = null, bool enabled = true, bool allowCloseDialog = true)
        : base(text, enabled, allowCloseDialog) => DescriptionText = descriptionText;

    public string? DescriptionText { get; set; }
}

public class TaskDialogRadioButton
{
    private bool _checked;

    public TaskDialogRadioButton()
    {
    }

    public TaskDialogRadioButton(string? text) => Text = text;

    public string? Text { get; set; }

    public bool Checked
    {
        get => _checked;
        set
        {
            if (_checked == value) return;
            _checked = value;
            if (BoundControl != null) BoundControl.Checked = value;
        }
    }

    internal RadioButton? BoundControl { get; set; }

    public override string ToString() => Text ?? string.Empty;
}

public class TaskDialogVerificationCheckBox
{
    private bool _checked;

    public TaskDialogVerificationCheckBox()
    {
    }

    public string? Text { get; set; }

    public bool Checked
    {
        get => _checked;
        set
        {
            if (_checked == value) return;
            _checked = value;
            if (BoundControl != null) BoundControl.Checked = value;
            CheckedChanged?.Invoke(this, EventArgs.Empty);
        }
    }

    public event EventHandler? CheckedChanged;

    internal CheckBox? BoundControl { get; set; }

    public override string ToString() => Text ?? string.Empty;
}

/// <summary>Text the user shows or hides with a button.</summary>
public class TaskDialogExpander
{
    public string? Text { get; set; }
    public string? CollapsedButtonText { get; set; }
    public string? ExpandedButtonText { get; set; }
    public bool Expanded { get; set; }
    public TaskDialogExpanderPosition Position { get; set; }

    public override string ToString() => Text ?? string.Empty;
}

public class TaskDialogFootnote
{
    public TaskDialogFootnote()
    {
    }

    public TaskDialogFootnote(string? text) => Text = text;

    public string? Text { get; set; }

    public static implicit operator TaskDialogFootnote(string footnoteText) => new(footnoteText);

    public override string ToString() => Text ?? string.Empty;
}

public class TaskDialogProgressBar
{
    public TaskDialogProgressBar()
    {
    }

    public TaskDialogProgressBar(TaskDialogProgressBarState state) => State = state;

    public TaskDialogProgressBarState State { get; set; }
}

/// <summary>
/// The icon of a page: a standard one (<see cref="Information"/>, <see cref="Warning"/>, ..., the Shield…Bar ones also
/// colour the heading's band) or one made from a bitmap, which is copied, so the caller may dispose its bitmap.
/// </summary>
public class TaskDialogIcon : IDisposable
{
    private readonly Func<Image?>? _standardImage;
    private Image? _image;

    private TaskDialogIcon(Func<Image?>? standardImage, Color barColor, Color barTextColor)
    {
        _standardImage = standardImage;
        BarColor = barColor;
        BarTextColor = barTextColor;
    }

    public TaskDialogIcon(Bitmap image)
    {
        if (image == null) throw new ArgumentNullException(nameof(image));
        _image = new Bitmap(image);
    }

    public static TaskDialogIcon None { get; } = new(null, Color.Empty, Color.Empty);
    public static TaskDialogIcon Information { get; } = new(() => SystemIcons.Information.ToBitmap(), Color.Empty, Color.Empty);
    public static TaskDialogIcon Warning { get; } = new(() => SystemIcons.Warning.ToBitmap(), Color.Empty, Color.Empty);
    public static TaskDialogIcon Error { get; } = new(() => SystemIcons.Error.ToBitmap(), Color.Empty, Color.Empty);
    public static TaskDialogIcon Question { get; } = new(() => SystemIcons.Question.ToBitmap(), Color.Empty, Color.Empty);
    public static TaskDialogIcon ShieldWarningYellowBar { get; } = new(() => SystemIcons.Warning.ToBitmap(), Color.FromArgb(255, 229, 110), Color.Black);
    public static TaskDialogIcon ShieldErrorRedBar { get; } = new(() => SystemIcons.Error.ToBitmap(), Color.FromArgb(172, 24, 24), Color.White);
    public static TaskDialogIcon ShieldSuccessGreenBar { get; } = new(() => SystemIcons.Shield.ToBitmap(), Color.FromArgb(36, 128, 52), Color.White);

    /// <summary>Background of the heading's band; Color.Empty for no band.</summary>
    internal Color BarColor { get; }

    internal Color BarTextColor { get; }

    /// <summary>The picture to show, or null for <see cref="None"/>.</summary>
    internal Image? Image => _image ??= _standardImage?.Invoke();

    public void Dispose()
    {
        // The standard icons are shared, so only a copied bitmap is freed.
        if (_standardImage != null || this == None) return;
        _image?.Dispose();
        _image = null;
    }
}
