/*
 * Declares the per-instance state of the main address form. It holds paths and settings for the
 * database and the data context, plus search and filter state. It also holds group membership
 * sets, the Google contact list and its cancellation, call-monitor data, photo and text-selection
 * bookkeeping, references to every child control, and two generated regular expressions. All of
 * these are instance fields except one constant and the two static regex methods, so each form
 * instance has its own copy of this state. Readonly fields can be assigned only in an initializer
 * or a constructor; the others may be replaced at any time by other members of this partial class.
 */
using Adressen.cls;
using Adressen.frm;
using Microsoft.EntityFrameworkCore;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.Common;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Button = System.Windows.Forms.Button;
using Image = System.Drawing.Image;
using Point = System.Drawing.Point;
using Process = System.Diagnostics.Process;

namespace Adressen
{
    public partial class FrmAdressen : Form
    {
        #region Felder & Konstanten

        /// <summary>
        /// Readonly fixes only the reference once construction ends; the splash form it points to
        /// can still change state.
        /// </summary>
        private readonly FrmSplashScreen _splashScreen;

        /// <summary>
        /// Mutable, unlike the readonly _settingsPath, so the database path can be switched while
        /// the form stays open.
        /// </summary>
        private string _databaseFilePath;
        /// <summary>
        /// Both the settings object and the context are reassignable, so any code holding an
        /// earlier reference keeps the old instance after a swap.
        /// </summary>
        private AppSettings _settings;
        private AdressenDbContext _context;
        private readonly string _settingsPath;

        /// <summary>
        /// tokenDir, secretPath and cleanRegex are fixed once the constructor finishes; cleanRegex
        /// is a plain string, not a Regex instance.
        /// </summary>
        private readonly string tokenDir;
        private readonly string secretPath;
        private readonly string cleanRegex;

        /// <summary>
        /// Not initialized here, so it stays null until assigned, and the whole array can be
        /// replaced at once.
        /// </summary>
        private string[] _eMailDomains;

        /// <summary>
        /// Three readonly strings, set once per form instance.
        /// </summary>
        private readonly string appLong;
        private readonly string appName;
        private readonly string appCont;

        /// <summary>
        /// Readonly fixes only the dictionary reference; entries can still be added, changed or
        /// removed. String keys compare ordinally and case-sensitively, and the indexer throws
        /// KeyNotFoundException for a missing key where TryGetValue returns false.
        /// </summary>
        private readonly Dictionary<string, string> bookmarkTextDictionary;

        /// <summary>
        /// Control does not override Equals, so keys compare by reference: each control instance is
        /// its own key, and two controls with the same Name are still separate entries.
        /// </summary>
        private readonly Dictionary<Control, string> editControlsDictionary;

        /// <summary>
        /// Readonly fixes the array reference, but its elements can still be overwritten.
        /// </summary>
        private readonly string[] dataFields;
        /// <summary>
        /// Readonly, so its value is fixed at construction and cannot change later.
        /// </summary>
        private readonly bool databaseFromArgs;
        #endregion


        #region Beobachtungsfelder
        /// <summary>
        /// The three flags here all start false and are plain bool fields with no synchronization
        /// around them.
        /// </summary>
        private bool isSelectionChanging = false;

        private bool ignoreTextChange = false;

        private bool ignoreSearchChange = false;

        /// <summary>
        /// Zuletzt angewendete Suche in Adressenliste
        /// </summary>
        private string lastAddressSearch;

        /// <summary>
        /// Zuletzt angewendete Suche in Kontaktliste
        /// </summary>
        private string lastContactSearch;
        /// <summary>
        /// Not initialized here; both stay null until created, so code reading them must handle the
        /// null case.
        /// </summary>
        private ToolStripDropDown calendarDropdown;
        private MonthCalendar monthCalendar;

        /// <summary>
        /// Readonly, so the format array and the CultureInfo reference are fixed at construction.
        /// </summary>
        private readonly string[] formats;
        private readonly CultureInfo culture;

        /// <summary>
        /// Starts null; holds a reference to a TabPage object, not a copy of it.
        /// </summary>
        private TabPage deactivatedPage;
        #endregion


        #region Felder zur Dokumentenliste
        /// <summary>
        /// Null until assigned. A ListViewItem can belong to only one ListView at a time, and
        /// adding one that is already in another list throws ArgumentException.
        /// </summary>
        private List<ListViewItem> allDokuLVItems;

        /// <summary>
        /// lastColumn defaults to 0 and lastOrder to SortOrder.None, whose value is 0, so before
        /// any assignment the state reads as column 0 with no order.
        /// </summary>
        private int lastColumn;
        private SortOrder lastOrder;
        /// <summary>
        /// Starts null, which is distinct from any text that is later stored here.
        /// </summary>
        private string lastTooltipText;

        /// <summary>
        /// Starts false.
        /// </summary>
        private bool contactBirthdayFlag;

        /// <summary>
        /// Readonly array reference; its elements can still be written.
        /// </summary>
        private readonly string[] documentTypes;
        #endregion


        #region Datei- und Textvorgaben
        /// <summary>
        /// Readonly arrays: the references are fixed, but their entries are mutable.
        /// </summary>
        private readonly string[] imageTypes;

        /// <summary>
        /// Readonly fixes the list reference; items can still be added or removed.
        /// </summary>
        private readonly List<string> grussformelList;

        private readonly string[] pictureBoxExtensions;
        #endregion


        #region Gruppen
        /// <summary>
        /// A SortedSet keeps each string once and in sorted order, and adding an existing string
        /// returns false and changes nothing. For example, adding "Verein", "Familie" and "Verein"
        /// leaves two entries with "Familie" first. The default comparer orders strings by the
        /// current culture's comparison.
        /// </summary>
        private readonly SortedSet<string> allAddressMemberships; // Mitgliedschaften aller Adressdatensätze

        private readonly SortedSet<string> curAddressMemberships; // Mitgliedschaften des aktuellen Adressdatensatzes

        private readonly SortedSet<string> allContactMemberships; // Mitgliedschaften aller Kontaktdatensätze

        /// <summary>
        /// Unlike the other three sets, this one is not readonly, so the whole set can be replaced
        /// instead of only edited.
        /// </summary>
        private SortedSet<string> curContactMemberships; // Mitgliedschaften des aktuellen Kontaktdatensatzes
        #endregion


        #region Kontakte
        /// <summary>
        /// Both Contact references start null until assigned.
        /// </summary>
        private Contact _lastActiveContact;

        private Contact _originalContactSnapshot;

        /// <summary>
        /// Reassignable, so the whole dictionary can be swapped out; it starts null.
        /// </summary>
        private Dictionary<string, string> contactGroupsDict;
        #endregion


        #region Zustandsflaggen
        /// <summary>
        /// Both flags start false.
        /// </summary>
        private bool _isClosing = false;

        private bool _isFiltering = false;
        #endregion


        #region Google-Kontakte
        /// <summary>
        /// A BindingList raises ListChanged when items are added or removed. It also raises it when
        /// an item that implements INotifyPropertyChanged reports a property change.
        /// </summary>
        private BindingList<Contact> _allGoogleContacts;

        /// <summary>
        /// Starts false.
        /// </summary>
        private bool _isDarkMode = false;
        #endregion


        #region Google-Abbruch
        /// <summary>
        /// CancellationTokenSource is IDisposable. Once canceled it cannot be reset, so a later run
        /// needs a new instance.
        /// </summary>
        private CancellationTokenSource _googleCts;
        #endregion


        #region Datenbankversion
        /// <summary>
        /// Defaults to 0 until assigned.
        /// </summary>
        private int _currentDbVersion;
        #endregion


        #region Registerkartenwechsel
        /// <summary>
        /// The flag starts false and the page reference starts null.
        /// </summary>
        private bool _isTabSwitchingProgrammatically;
        private TabPage _previousTab;
        #endregion


        #region Änderungsprüfung
        /// <summary>
        /// Starts false.
        /// </summary>
        private bool _isCheckingContactChanges=false;

        /// <summary>
        /// Typed as object, so any entry type fits. Without an overridden Equals, comparisons
        /// against it are by reference.
        /// </summary>
        private object _lastProcessedEntry = null;
        #endregion


        #region Scrollpositionen und Geburtstagsfeld
        // Gespeicherte Scrollposition (FirstDisplayedScrollingRowIndex) der Adressliste.
        private int _savedAddressScrollIndex = 0;

        // Gespeicherte Scrollposition (FirstDisplayedScrollingRowIndex) der Kontaktliste.
        private int _savedContactScrollIndex = 0;

        /// <summary>
        /// Starts null.
        /// </summary>
        private string _previousMaskedText = null;

        /// <summary>
        /// Starts false.
        /// </summary>
        private bool _maskedTbFocusClick = false;
        #endregion


        #region Selektion in Edit-Controls
        /// <summary>
        /// TextBoxBase is the common base of TextBox, RichTextBox and MaskedTextBox, so any of
        /// those can be stored here.
        /// </summary>
        private TextBoxBase _focusedTextBox;

        /// <summary>
        /// These mirror the SelectionStart and SelectionLength properties of TextBoxBase; both
        /// default to 0, meaning the caret is at the start and nothing is selected. For example,
        /// selecting "Müller" in "Anna Müller" gives start 5 and length 6.
        /// </summary>
        private int _savedSelectionStart;
        private int _savedSelectionLength;

        /// <summary>
        /// Starts false.
        /// </summary>
        private bool _firstTimeNotify;
        #endregion


        #region Fokus
        /// <summary>
        /// Explicitly null until a control is stored.
        /// </summary>
        private Control _lastFocusedGeoControl = null;
        #endregion


        #region Ladezustand
        /// <summary>
        /// Both flags start false.
        /// </summary>
        private bool _geoLoading = false;
        private bool _lastFocusWasMouse;
        #endregion


        #region Foto
        /// <summary>
        /// Image is IDisposable and holds GDI+ resources; both the image and its ImageFormat start
        /// null.
        /// </summary>
        private Image _pendingPhotoImage;
        private ImageFormat _pendingPhotoFormat;

        /// <summary>
        /// Starts false.
        /// </summary>
        private bool _pendingPhotoDelete;
        #endregion


        #region Suche
        /// <summary>
        /// Explicitly null until criteria are stored.
        /// </summary>
        private AdvancedSearchCriteria _advancedSearchCriteria = null;

        /// <summary>
        /// Starting at DateTime.MinValue means that, on first use, the time elapsed from this value
        /// up to DateTime.Now is far larger than any threshold.
        /// </summary>
        private DateTime _lastDialogInteraction = DateTime.MinValue;

        /// <summary>
        /// Readonly, so the same manager instance is used for the form's whole lifetime.
        /// </summary>
        private readonly TextBoxSearchManager _searchManager;

        /// <summary>
        /// Initialized with local DateTime.Now when the form object is created, so elapsed-time
        /// checks start from construction rather than from MinValue.
        /// </summary>
        private DateTime _lastCurrentChanged = DateTime.Now;
        #endregion


        #region Anrufmonitor
        private FritzCallMonitor _fritzMonitor = null;                      // Fritz!Box-Anrufmonitor
        /// <summary>
        /// Null is distinct from an empty set: calling Contains on an empty set returns false,
        /// while accessing a member of a null reference throws.
        /// </summary>
        private HashSet<string> _fritzCalledNumberFilter = null;
        /// <summary>
        /// The collection expression creates an empty List, and readonly keeps that same list
        /// object for the form's lifetime.
        /// </summary>
        private readonly List<FritzCallEvent> _recentCalls = [];
        #endregion


        #region Tray
        /// <summary>
        /// Starts false.
        /// </summary>
        private bool _startMinToTray = false;
        #endregion


        #region Sonstige Zustände
        /// <summary>
        /// Starts null.
        /// </summary>
        private string _lastFailedHotkey;
        /// <summary>
        /// Defaults to DateOnly.MinValue until assigned, which is earlier than any real day.
        /// </summary>
        private DateOnly _lastBirthdayReminderDate;
        /// <summary>
        /// Starts false.
        /// </summary>
        private bool _isCreatingImplicitRecord;
        /// <summary>
        /// A compile-time constant of 250 milliseconds, a quarter second, shared by every instance.
        /// </summary>
        private const int RapidNavigationMs = 250;
        #endregion


        #region Steuerelemente
        /// <summary>
        /// Components added to this container are disposed together when the container is disposed.
        /// </summary>
        private IContainer components;
        private MenuStrip menuStrip;
        private ToolStripMenuItem fileToolStripMenuItem;
        private ToolStripMenuItem openToolStripMenuItem;
        private ToolStripMenuItem exitToolStripMenuItem;
        private ToolStripMenuItem editToolStripMenuItem;
        private ToolStripMenuItem viewToolStripMenuItem;
        private ToolStripMenuItem extraToolStripMenuItem;
        private ToolStripMenuItem helpToolStripMenuItem;
        private ToolStrip toolStrip;
        /// <summary>
        /// A separate field from searchTextBox, which is declared further down as a PaddedTextBox.
        /// </summary>
        private ToolStripTextBox searchTSTextBox;
        private StatusStrip statusStrip;
        private SplitContainer splitContainer;
        private TabControl tabControl;
        private TabPage addressTabPage;
        private DataGridView addressDGV;
        private TabPage contactTabPage;
        private DataGridView contactDGV;
        private OpenFileDialog openFileDialog;
        private SplitContainer editSplitContainer;
        private TableLayoutPanel tableLayoutPanel;
        private ToolStripButton openTSButton;
        private ToolStripButton googleTSButton;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripSeparator toolStripSeparator;
        private ToolStripButton newTSButton;
        private ToolStripSeparator detailSeparator1;
        private ToolStripButton wordTSButton;
        private ToolStripButton deleteTSButton;
        private ToolStripButton envelopeTSButton;
        private ToolStripSeparator toolStripSeparator4;
        private ToolStripButton saveTSButton;
        private Label anredetitelLabel;
        private Label GrussformelLabel;
        private Label landLabel;
        private Label plzortLabel;
        private Label strasseLabel;
        private Label firmaLabel;
        private Label nachnameLabel;
        private Label vornameLabel;
        private Label geburtstagLabel;
        private Label schlussformelLabel;
        private Label faxLabel;
        private LinkLabel mail1LinkLabel;
        private LinkLabel tel1LinkLabel;
        private LinkLabel mail2LinkLabel;
        private LinkLabel tel2LinkLabel;
        private ToolStripMenuItem aboutToolStripMenuItem;
        private ToolStripButton copyTSButton;
        private ToolStripSeparator detailSeparator2;
        private ToolStripStatusLabel toolStripStatusLabel;
        private ImageList imageList;
        private ToolStripMenuItem importToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator6;
        private Label labelBetreff;
        private Label ageLabel;
        private LinkLabel internetLinkLabel;
        private Button btnResetDate;
        private ToolStripMenuItem wordHelpToolStripMenuItem;
        private ToolStripMenuItem newToolStripMenuItem;
        private ToolStripMenuItem duplicateToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator7;
        private ToolStripMenuItem deleteToolStripMenuItem;
        private ToolStripMenuItem statusbarToolStripMenuItem;
        private ToolStripMenuItem optionsToolStripMenuItem;
        private LinkLabel mobilLinkLabel;
        private ToolTip toolTip;
        private ToolStripMenuItem authentMenuItem;
        private ToolStripMenuItem browserPeopleMenuItem;
        private ToolStripMenuItem googleToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator8;
        private Button btnEditContact;
        private ToolStripLabel tsClearLabel;
        private ToolStripMenuItem newDBToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator10;
        private SaveFileDialog saveFileDialog;
        private ToolStripMenuItem exportToolStripMenuItem;
        private ToolStripMenuItem columnSelectToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator11;
        private ToolStripMenuItem columnWidthsResetToolStripMenuItem;
        private ToolStripMenuItem splitterAutomaticToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripMenuItem wordToolStripMenuItem;
        private ToolStripMenuItem serienbriefToolStripMenuItem;
        private ToolStripMenuItem envelopeToolStripMenuItem;
        private ToolStripProgressBar toolStripProgressBar;
        private ToolStripStatusLabel sepTSStatusLabel;
        private ToolStripSeparator toolStripSeparator12;
        private ToolStripMenuItem copyToOtherDGVTSMenuItem;
        private ToolStripSeparator toolStripSeparator13;
        private ToolStripMenuItem clipboardTSMenuItem;
        private ToolStripSeparator toolStripSeparator14;
        private ContextMenuStrip contextDgvMenu;
        private ToolStripMenuItem newTSMenuItem;
        private ToolStripMenuItem dupTSMenuItem;
        private ToolStripMenuItem delTSMenuItem;
        private ToolStripSeparator addressTSSeparator;
        private ToolStripMenuItem clipTSMenuItem;
        private ToolStripMenuItem copy2OtherDGVMenuItem;
        private ToolStripSeparator copy2OtherDGVSeparator;
        private ToolStripSeparator toolStripSeparator15;
        private ToolStripMenuItem wordTSMenuItem;
        private ToolStripMenuItem envelopeTSMenuItem;
        private ToolStripMenuItem helpdokuTSMenuItem;
        private ToolStripSeparator toolStripSeparator16;
        private ToolStripMenuItem rejectChangesToolStripMenuItem;
        private ToolStripMenuItem googlebackupToolStripMenuItem;
        private ToolStripMenuItem birthdaysToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator17;
        private Panel panelBirthdayContainer;
        /// <summary>
        /// A PaddedMaskedTextBox field, a different type from the PaddedTextBox fields below.
        /// </summary>
        private PaddedMaskedTextBox maskedTextBox;
        private Button btnCalendar;
        private Panel panelBirthdayTextbox;
        private Panel panelVerticalBar;
        private ToolStripMenuItem recentToolStripMenuItem;
        private TabControl tabulation;
        private TabPage tabPageDetail;
        private TabPage tabPageDoku;
        private ListView dokuListView;
        private ColumnHeader nameColumnHeader;
        private ColumnHeader sizeColumnHeader;
        private ColumnHeader modifiedColumnHeader;
        private ToolStripButton dokuPlusTSButton;
        private ToolStripButton dokuMinusTSButton;
        private ToolStripButton dokuShowTSButton;
        private ImageList dokuImages;
        private ToolStripSeparator dokuSeparator1;
        private ToolStripSeparator dokuSeparator2;
        private Panel dokuTopPanel;
        private PictureBox searchPictureBox;
        /// <summary>
        /// A Windows Forms Timer raises Tick on the UI thread and only while enabled. Calling Stop
        /// and then Start restarts the full interval.
        /// </summary>
        private System.Windows.Forms.Timer debounceTimer;
        /// <summary>
        /// FileSystemWatcher raises its events on thread-pool threads unless SynchronizingObject is
        /// set. Without it, handlers that touch controls must marshal to the UI thread.
        /// </summary>
        private FileSystemWatcher fileSysWatcher;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripMenuItem websiteToolStripMenuItem;
        private ToolStripMenuItem githubToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator5;
        private ToolStripMenuItem termsofuseToolStripMenuItem;
        private ToolStripMenuItem privacypolicyToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator19;
        private ToolStripMenuItem licenseTxtToolStripMenuItem;
        private ToolStripMenuItem filterToolStripMenuItem;
        private ToolStripMenuItem adressenMitBriefToolStripMenuItem;
        private ToolStripMenuItem mailPlusFilterToolStripMenuItem;
        private ToolStripMenuItem mailMinusFilterToolStripMenuItem;
        private ToolStripMenuItem telephonePlusFilterToolStripMenuItem;
        private ToolStripMenuItem telephoneMinusFilterToolStripMenuItem;
        private ToolStripMenuItem mobilePlusFilterToolStripMenuItem;
        private ToolStripMenuItem mobileMinusFilterToolStripMenuItem;
        private Panel spacerPanel;
        private ToolStripMenuItem photoPlusFilterToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator22;
        private ToolStripSeparator toolStripSeparator23;
        private ToolStripSeparator toolStripSeparator24;
        private ToolStripMenuItem filterRemoveToolStripMenuItem;
        private Panel panelPictBox;
        private ToolStrip pictboxToolStrip;
        private ToolStripButton addPictboxToolStripButton;
        private ToolStripButton delPictboxToolStripButton;
        private FlowLayoutPanel flowLayoutPanel;
        private Panel tagPanel;
        private ComboBox tagComboBox;
        private Button tagButton;
        private ToolStripMenuItem groupFilterToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator9;
        private ToolStripMenuItem photoMinusFilterToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator20;
        private ToolStripMenuItem copyCellToolStripMenuItem;
        /// <summary>
        /// Each BindingSource tracks its own Current item and Position, independently of the other.
        /// </summary>
        private BindingSource addressBSource;
        private BindingSource contactBSource;
        /// <summary>
        /// Also a Windows Forms Timer, so its Tick runs on the UI thread.
        /// </summary>
        private System.Windows.Forms.Timer searchTimer;
        private ToolStripMenuItem datePlusFilterMenuItem;
        private ToolStripMenuItem dateMinusFilterMenuItem;
        private ToolStripSeparator toolStripSeparator25;
        /// <summary>
        /// A TopAlignZoomPictureBox field, not the standard PictureBox type used for
        /// searchPictureBox.
        /// </summary>
        private TopAlignZoomPictureBox topAlignZoomPictureBox;
        private ToolStripMenuItem updateCheckToolStripMenuItem;
        private ToolStripStatusLabel springSpacer;
        private ToolStripButton btnUpdateAvailable;
        private PaddedTextBox tbStrasse;
        private PaddedTextBox tbFirma;
        private PaddedTextBox tbNachname;
        private PaddedTextBox tbVorname;
        private PaddedTextBox cbAnrede;
        private PaddedTextBox cbPraefix;
        private PaddedTextBox tbFax;
        private PaddedTextBox tbMobil;
        private PaddedTextBox tbTelefon2;
        private PaddedTextBox tbTelefon1;
        private PaddedTextBox tbMail2;
        private PaddedTextBox tbMail1;
        private PaddedTextBox cbSchlussformel;
        private PaddedTextBox cbGrussformel;
        private PaddedTextBox cbLand;
        private PaddedTextBox tbSuffix;
        private PaddedTextBox cbOrt;
        private PaddedTextBox cbPLZ;
        private PaddedTextBox tbNotizen;
        private PaddedTextBox tbInternet;
        private PaddedTextBox tbBetreff;
        private PaddedTextBox searchTextBox;
        private PaddedTextBox tbNickname;
        private PaddedTextBox tbZwischenname;
        private PaddedTextBox tbPosition;
        private PaddedTextBox tbPostfach;
        private ToolStripMenuItem manageGroupsToolStripMenuItem;
        private ToolStripMenuItem adressenOhneBriefToolStripMenuItem;
        private ContextMenuStrip contextPhotoMenu;
        private ToolStripMenuItem copyToolStripMenuItem;
        private ToolStripMenuItem pasteToolStripMenuItem;
        private Panel panelTBNotizenFrame;
        private ToolStripMenuItem findDuplicatesToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator18;
        private ToolStripButton clipboardTSButton;
        private Panel panelBirthdayClearRemind;
        private CheckBox ckbReminding;
        private ToolStripButton min2TrayTSButton;
        private ToolStripButton searchTSButton;
        /// <summary>
        /// A NotifyIcon stays in the notification area until it is hidden or disposed.
        /// </summary>
        private NotifyIcon notifyIcon;
        private ContextMenuStrip trayMenu;
        private ToolStripMenuItem openTrayMenuItem;
        private ToolStripMenuItem exitTrayMenuItem;
        private ToolStripSeparator trayMenuSeparator;
        private ToolStripMenuItem orphanedDocumentsToolStripMenuItem;
        private ContextMenuStrip contextTextBox;
        private ToolStripMenuItem undoTextBoxMenuItem;
        private ToolStripMenuItem cutTextBoxMenuItem;
        private ToolStripMenuItem copyTextBoxMenuItem;
        private ToolStripMenuItem pasteTextBoxMenuItem;
        private ToolStripMenuItem deleteTextBoxMenuItem;
        private ToolStripMenuItem searchTextBoxMenuItem;
        private ToolStripMenuItem furtherTextBoxMenuItem;
        private ToolStripMenuItem selectAllTextBoxMenuItem;
        private ToolStripSeparator tbMenuSeparator1;
        private ToolStripSeparator tbMenuSeparator2;
        private ToolStripSeparator tbMenuSeparator3;
        private ToolStripMenuItem globalSearchToolStripMenuItem;
        private ToolStripMenuItem printToolStripMenuItem;
        private ToolStripMenuItem printSingleToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator21;
        private Label labelLastMod;
        private ToolStripSeparator vcardTSSeparator;
        private ToolStripMenuItem vcardImportToolStripMenuItem;
        private ToolStripMenuItem vcardExportToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator26;
        private ToolStripMenuItem todayModifiedToolStripMenuItem;
        private ToolStripMenuItem modifiedLast7DaysToolStripMenuItem;
        private ToolStripMenuItem companyPlusFilterToolStripMenuItem;
        private ToolStripMenuItem companyMinusFilterToolStripMenuItem;
        private ToolStripSeparator companyTSSeparator;
        private ToolStripMenuItem addressCompletePlusToolStripMenuItem;
        private ToolStripMenuItem addressCompleteMinusToolStripMenuItem;
        private ToolStripSeparator addressCompleteTSSeparator;
        private ToolStripMenuItem internetPlusToolStripMenuItem;
        private ToolStripSeparator internetTSSeparator;
        private ToolStripMenuItem internetMinusToolStripMenuItem;
        private ToolStripMenuItem modifiedLast30DaysToolStripMenuItem;
        private ToolStripMenuItem mailWriteToolStripMenuItem;
        private ToolStripMenuItem saveSelectionToolStripMenuItem;
        private ToolStripMenuItem specialCharactersToolStripMenuItem;
        private ToolStripMenuItem faxPlusFilterToolStripMenuItem;
        private ToolStripMenuItem faxMinusFilterToolStripMenuItem;
        private ToolStripSeparator faxTSSeparator;
        private ToolStripButton tsBtnFritzMonitor;
        private ToolStripMenuItem hideToolStripMenuItem;
        /// <summary>
        /// A third Windows Forms Timer, separate from debounceTimer and searchTimer, with its own
        /// interval and enabled state.
        /// </summary>
        private System.Windows.Forms.Timer detailTimer;
        private ToolStripMenuItem pWAToolStripMenuItem;
        #endregion


        #region Regex-Muster
        /// <summary>
        /// Matches a death marker ("+", "†", "verstorben", "gestorben", "verst." or "gest."), an
        /// optional " am", then a day with a numeric or spelled-out German month and a two- to
        /// four-digit year, captured as "date". Case is ignored. For "gestorben am 3. März 2020",
        /// date is "3. März 2020"; for "† 12.05.98" it is "12.05.98". With a numeric month the year
        /// must follow the dot directly, while a month name needs whitespace before the year.
        /// </summary>
        [GeneratedRegex(@"(?:\+|†|verstorben|gestorben|verst\.|gest\.)(?:\s+am)?\s*(?<date>\d{1,2}\.\s*(?:\d{1,2}\.|(?:Januar|Februar|März|April|Mai|Juni|Juli|August|September|Oktober|November|Dezember)\s+)\d{2,4})", RegexOptions.IgnoreCase)]
        private static partial Regex DeathDateRegex();

        /// <summary>
        /// Matches "#" followed by vorname, nickname, nachname or titel, with the name in group 1,
        /// ignoring case. For "Liebe #Vorname", group 1 is "Vorname". No boundary follows the name,
        /// so "#titelzeile" matches "#titel".
        /// </summary>
        [GeneratedRegex(@"#(vorname|nickname|nachname|titel)", RegexOptions.IgnoreCase)]
        private static partial Regex PlaceholderRegex();
        #endregion
    }
}
