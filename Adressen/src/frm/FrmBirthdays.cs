/*
 * Shows the birthdays the caller passes in, in their given order, and loads the reminder options
 * from the settings object. OK or a double-click writes the choice and the options back into that
 * same object and closes with OK. Cancel closes without writing anything. The isLocal flag picks
 * the title and which of the two "show" flags is read and written.
 */
namespace Adressen.frm
{
    /// <summary>
    /// The upcoming birthdays with date, the age reached and the days left; OK (or a double-click) jumps to the chosen one.
    /// The reminder options are edited in the settings object the dialog is given.
    /// </summary>
    public partial class FrmBirthdays : Form
    {
        private readonly AppSettings _settings;
        private readonly bool _isLocal;

        public FrmBirthdays(AppSettings settings, List<(DateOnly Date, string Name, int Age, int Days, string UniqueId)> birthdays, bool isLocal)
        {
            InitializeComponent();
            _settings = settings;
            _isLocal = isLocal;
            DialogColorScheme.Apply(this, settings.ColorScheme);
            Text = isLocal ? "Geburtstage – Lokale Adressen" : "Geburtstage – Google Kontakte";

            foreach (var (date, name, age, days, _) in birthdays)
            {
                // The -1 case must come before the negative case; for example, -3 gives "vor 3
                // Tagen" and 5 gives "in 5 Tagen".
                string when = days switch
                {
                    0 => "heute",
                    1 => "morgen",
                    -1 => "gestern",
                    < 0 => $"vor {-days} Tagen",
                    _ => $"in {days} Tagen"
                };
                birthdaysListView.Items.Add(new ListViewItem([name, date.ToString("ddd dd.MM.yyyy"), age.ToString(), when]));
            }
            emptyLabel.Visible = birthdays.Count == 0;
            // Preselecting the first row lets OK pick it without a click.
            if (birthdaysListView.Items.Count > 0) birthdaysListView.Items[0].Selected = true;

            showCheckBox.Checked = isLocal ? settings.BirthdayAddressShow : settings.BirthdayContactShow;
            dailyCheckBox.Checked = settings.BirthdayRemindDaily;
            // NumericUpDown.Value throws outside Minimum..Maximum, so a stored value is clamped
            // first; for example, 40 becomes 30 here.
            afterNumericUpDown.Value = Math.Min(afterNumericUpDown.Maximum, Math.Max(0, settings.BirthdayRemindAfter));
            limitNumericUpDown.Value = Math.Min(limitNumericUpDown.Maximum, Math.Max(0, settings.BirthdayRemindLimit));
        }

        /// <summary>Index of the chosen birthday in the list passed in; -1 for none.</summary>
        public int SelectionIndex { get; private set; } = -1;

        private void OkButton_Click(object sender, EventArgs e)
        {
            // Rows were added in list order, so the row index is also the index into the list
            // passed in.
            SelectionIndex = birthdaysListView.SelectedIndices.Count > 0 ? birthdaysListView.SelectedIndices[0] : -1;
            if (_isLocal) _settings.BirthdayAddressShow = showCheckBox.Checked;
            else _settings.BirthdayContactShow = showCheckBox.Checked;
            _settings.BirthdayRemindDaily = dailyCheckBox.Checked;
            _settings.BirthdayRemindAfter = (int)afterNumericUpDown.Value;
            _settings.BirthdayRemindLimit = (int)limitNumericUpDown.Value;
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// A double-click also saves the options, just as OK does.
        /// </summary>
        private void BirthdaysListView_DoubleClick(object sender, EventArgs e) => OkButton_Click(sender, e);
    }
}
