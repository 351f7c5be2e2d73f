using System.Drawing;
using System.Windows.Forms;

namespace Adressen
{
    public partial class FrmAdressen : Form
    {
        private void InitializeComponentPart3()
        {
            undoTextBoxMenuItem.Name = "undoTextBoxMenuItem";
            undoTextBoxMenuItem.ShortcutKeyDisplayString = "Strg+Z";
            undoTextBoxMenuItem.Size = new Size(177, 22);
            undoTextBoxMenuItem.Text = "&Rückgängig";
            undoTextBoxMenuItem.Click += UndoTextBoxMenuItem_Click;
            // 
            // tbMenuSeparator1
            // 
            tbMenuSeparator1.Name = "tbMenuSeparator1";
            tbMenuSeparator1.Size = new Size(174, 6);
            // 
            // cutTextBoxMenuItem
            // 
            cutTextBoxMenuItem.Name = "cutTextBoxMenuItem";
            cutTextBoxMenuItem.ShortcutKeyDisplayString = "Strg+X";
            cutTextBoxMenuItem.Size = new Size(177, 22);
            cutTextBoxMenuItem.Text = "&Ausschneiden";
            cutTextBoxMenuItem.Click += CutTextBoxMenuItem_Click;
            // 
            // copyTextBoxMenuItem
            // 
            copyTextBoxMenuItem.Name = "copyTextBoxMenuItem";
            copyTextBoxMenuItem.ShortcutKeyDisplayString = "Strg+C";
            copyTextBoxMenuItem.Size = new Size(177, 22);
            copyTextBoxMenuItem.Text = "&Kopieren";
            copyTextBoxMenuItem.Click += CopyTextBoxMenuItem_Click;
            // 
            // pasteTextBoxMenuItem
            // 
            pasteTextBoxMenuItem.Name = "pasteTextBoxMenuItem";
            pasteTextBoxMenuItem.ShortcutKeyDisplayString = "Strg+V";
            pasteTextBoxMenuItem.Size = new Size(177, 22);
            pasteTextBoxMenuItem.Text = "&Einfügen";
            pasteTextBoxMenuItem.Click += PasteTextBoxMenuItem_Click;
            // 
            // deleteTextBoxMenuItem
            // 
            deleteTextBoxMenuItem.Name = "deleteTextBoxMenuItem";
            deleteTextBoxMenuItem.ShortcutKeyDisplayString = "Entf";
            deleteTextBoxMenuItem.Size = new Size(177, 22);
            deleteTextBoxMenuItem.Text = "&Löschen";
            deleteTextBoxMenuItem.Click += DeleteTextBoxMenuItem_Click;
            // 
            // tbMenuSeparator2
            // 
            tbMenuSeparator2.Name = "tbMenuSeparator2";
            tbMenuSeparator2.Size = new Size(174, 6);
            // 
            // searchTextBoxMenuItem
            // 
            searchTextBoxMenuItem.Name = "searchTextBoxMenuItem";
            searchTextBoxMenuItem.ShortcutKeyDisplayString = "Strg+F";
            searchTextBoxMenuItem.Size = new Size(177, 22);
            searchTextBoxMenuItem.Text = "&Suchen…";
            searchTextBoxMenuItem.Click += SearchTextBoxMenuItem_Click;
            // 
            // furtherTextBoxMenuItem
            // 
            furtherTextBoxMenuItem.Name = "furtherTextBoxMenuItem";
            furtherTextBoxMenuItem.ShortcutKeyDisplayString = "F3";
            furtherTextBoxMenuItem.Size = new Size(177, 22);
            furtherTextBoxMenuItem.Text = "&Weitersuchen";
            furtherTextBoxMenuItem.Click += FurtherTextBoxMenuItem_Click;
            // 
            // specialCharactersToolStripMenuItem
            // 
            specialCharactersToolStripMenuItem.Name = "specialCharactersToolStripMenuItem";
            specialCharactersToolStripMenuItem.Size = new Size(177, 22);
            specialCharactersToolStripMenuItem.Text = "Sonderzeichen einfügen";
            // 
            // tbMenuSeparator3
            // 
            tbMenuSeparator3.Name = "tbMenuSeparator3";
            tbMenuSeparator3.Size = new Size(174, 6);
            // 
            // selectAllTextBoxMenuItem
            // 
            selectAllTextBoxMenuItem.Name = "selectAllTextBoxMenuItem";
            selectAllTextBoxMenuItem.ShortcutKeyDisplayString = "Strg+A";
            selectAllTextBoxMenuItem.Size = new Size(177, 22);
            selectAllTextBoxMenuItem.Text = "Alles aus&wählen";
            selectAllTextBoxMenuItem.Click += SelectAllTextBoxMenuItem_Click;
            // 
            // tbPosition
            // 
            tbPosition.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbPosition, 3);
            tbPosition.ContextMenuStrip = contextTextBox;
            tbPosition.Dock = DockStyle.Fill;
            tbPosition.Location = new Point(352, 105);
            tbPosition.Name = "tbPosition";
            tbPosition.Size = new Size(195, 25);
            tbPosition.TabIndex = 9;
            tbPosition.Tag = "Position";
            tbPosition.TextChanged += TextBox_TextChanged;
            tbPosition.Enter += TextBox_Enter;
            tbPosition.KeyDown += TextBox_KeyDown;
            tbPosition.Leave += TextBox_Leave;
            // 
            // tbNickname
            // 
            tbNickname.BorderStyle = BorderStyle.FixedSingle;
            tbNickname.ContextMenuStrip = contextTextBox;
            tbNickname.Dock = DockStyle.Fill;
            tbNickname.Location = new Point(458, 41);
            tbNickname.Name = "tbNickname";
            tbNickname.Size = new Size(89, 25);
            tbNickname.TabIndex = 5;
            tbNickname.Tag = "Nickname";
            tbNickname.TextChanged += TextBox_TextChanged;
            tbNickname.Enter += TextBox_Enter;
            tbNickname.KeyDown += TextBox_KeyDown;
            tbNickname.Leave += TextBox_Leave;
            // 
            // tbZwischenname
            // 
            tbZwischenname.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbZwischenname, 2);
            tbZwischenname.ContextMenuStrip = contextTextBox;
            tbZwischenname.Dock = DockStyle.Fill;
            tbZwischenname.Location = new Point(352, 41);
            tbZwischenname.Name = "tbZwischenname";
            tbZwischenname.Size = new Size(100, 25);
            tbZwischenname.TabIndex = 4;
            tbZwischenname.Tag = "Zwischenname";
            tbZwischenname.TextChanged += TextBox_TextChanged;
            tbZwischenname.Enter += TextBox_Enter;
            tbZwischenname.KeyDown += TextBox_KeyDown;
            tbZwischenname.Leave += TextBox_Leave;
            // 
            // anredetitelLabel
            // 
            tableLayoutPanel.SetColumnSpan(anredetitelLabel, 2);
            anredetitelLabel.Dock = DockStyle.Fill;
            anredetitelLabel.Location = new Point(3, 6);
            anredetitelLabel.Name = "anredetitelLabel";
            anredetitelLabel.Padding = new Padding(0, 0, 0, 3);
            anredetitelLabel.Size = new Size(145, 32);
            anredetitelLabel.TabIndex = 0;
            anredetitelLabel.Text = "Anrede / Titel";
            anredetitelLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // cbAnrede
            // 
            cbAnrede.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            cbAnrede.AutoCompleteSource = AutoCompleteSource.CustomSource;
            cbAnrede.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(cbAnrede, 2);
            cbAnrede.ContextMenuStrip = contextTextBox;
            cbAnrede.Dock = DockStyle.Fill;
            cbAnrede.Location = new Point(154, 9);
            cbAnrede.Name = "cbAnrede";
            cbAnrede.Size = new Size(192, 25);
            cbAnrede.TabIndex = 1;
            cbAnrede.Tag = "Anrede";
            cbAnrede.TextChanged += TextBox_TextChanged;
            cbAnrede.Enter += TextBox_Enter;
            cbAnrede.KeyDown += TextBox_KeyDown;
            cbAnrede.Leave += TextBox_Leave;
            // 
            // cbPraefix
            // 
            cbPraefix.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            cbPraefix.AutoCompleteSource = AutoCompleteSource.CustomSource;
            cbPraefix.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(cbPraefix, 3);
            cbPraefix.ContextMenuStrip = contextTextBox;
            cbPraefix.Dock = DockStyle.Fill;
            cbPraefix.Location = new Point(352, 9);
            cbPraefix.Name = "cbPraefix";
            cbPraefix.Size = new Size(195, 25);
            cbPraefix.TabIndex = 2;
            cbPraefix.Tag = "Titel";
            cbPraefix.TextChanged += TextBox_TextChanged;
            cbPraefix.Enter += TextBox_Enter;
            cbPraefix.KeyDown += TextBox_KeyDown;
            cbPraefix.Leave += TextBox_Leave;
            // 
            // vornameLabel
            // 
            tableLayoutPanel.SetColumnSpan(vornameLabel, 2);
            vornameLabel.Dock = DockStyle.Fill;
            vornameLabel.Location = new Point(3, 38);
            vornameLabel.Name = "vornameLabel";
            vornameLabel.Padding = new Padding(0, 0, 0, 3);
            vornameLabel.Size = new Size(145, 32);
            vornameLabel.TabIndex = 2;
            vornameLabel.Text = "Vorname:";
            vornameLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // tbVorname
            // 
            tbVorname.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbVorname, 2);
            tbVorname.ContextMenuStrip = contextTextBox;
            tbVorname.Dock = DockStyle.Fill;
            tbVorname.Location = new Point(154, 41);
            tbVorname.Name = "tbVorname";
            tbVorname.Size = new Size(192, 25);
            tbVorname.TabIndex = 3;
            tbVorname.Tag = "Vorname";
            tbVorname.TextChanged += TextBox_TextChanged;
            tbVorname.Enter += TextBox_Enter;
            tbVorname.KeyDown += TextBox_KeyDown;
            tbVorname.Leave += TextBox_Leave;
            // 
            // nachnameLabel
            // 
            tableLayoutPanel.SetColumnSpan(nachnameLabel, 2);
            nachnameLabel.Dock = DockStyle.Fill;
            nachnameLabel.Location = new Point(3, 70);
            nachnameLabel.Name = "nachnameLabel";
            nachnameLabel.Padding = new Padding(0, 0, 0, 3);
            nachnameLabel.Size = new Size(145, 32);
            nachnameLabel.TabIndex = 4;
            nachnameLabel.Text = "Nachname:";
            nachnameLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // tbNachname
            // 
            tbNachname.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbNachname, 3);
            tbNachname.ContextMenuStrip = contextTextBox;
            tbNachname.Dock = DockStyle.Fill;
            tbNachname.Location = new Point(154, 73);
            tbNachname.Name = "tbNachname";
            tbNachname.Size = new Size(263, 25);
            tbNachname.TabIndex = 6;
            tbNachname.Tag = "Nachname";
            tbNachname.TextChanged += TextBox_TextChanged;
            tbNachname.Enter += TextBox_Enter;
            tbNachname.KeyDown += TextBox_KeyDown;
            tbNachname.Leave += TextBox_Leave;
            // 
            // tbSuffix
            // 
            tbSuffix.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbSuffix, 2);
            tbSuffix.ContextMenuStrip = contextTextBox;
            tbSuffix.Dock = DockStyle.Fill;
            tbSuffix.Location = new Point(423, 73);
            tbSuffix.Name = "tbSuffix";
            tbSuffix.Size = new Size(124, 25);
            tbSuffix.TabIndex = 7;
            tbSuffix.Tag = "Suffix";
            tbSuffix.TextChanged += TextBox_TextChanged;
            tbSuffix.Enter += TextBox_Enter;
            tbSuffix.KeyDown += TextBox_KeyDown;
            tbSuffix.Leave += TextBox_Leave;
            // 
            // firmaLabel
            // 
            tableLayoutPanel.SetColumnSpan(firmaLabel, 2);
            firmaLabel.Dock = DockStyle.Fill;
            firmaLabel.Location = new Point(3, 102);
            firmaLabel.Name = "firmaLabel";
            firmaLabel.Padding = new Padding(0, 0, 0, 3);
            firmaLabel.Size = new Size(145, 32);
            firmaLabel.TabIndex = 6;
            firmaLabel.Text = "Untern. / Position:";
            firmaLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // tbFirma
            // 
            tbFirma.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbFirma, 2);
            tbFirma.ContextMenuStrip = contextTextBox;
            tbFirma.Dock = DockStyle.Fill;
            tbFirma.Location = new Point(154, 105);
            tbFirma.Name = "tbFirma";
            tbFirma.Size = new Size(192, 25);
            tbFirma.TabIndex = 8;
            tbFirma.Tag = "Unternehmen";
            tbFirma.TextChanged += TextBox_TextChanged;
            tbFirma.Enter += TextBox_Enter;
            tbFirma.KeyDown += TextBox_KeyDown;
            tbFirma.Leave += TextBox_Leave;
            // 
            // strasseLabel
            // 
            tableLayoutPanel.SetColumnSpan(strasseLabel, 2);
            strasseLabel.Dock = DockStyle.Fill;
            strasseLabel.Location = new Point(3, 134);
            strasseLabel.Name = "strasseLabel";
            strasseLabel.Padding = new Padding(0, 0, 0, 3);
            strasseLabel.Size = new Size(145, 32);
            strasseLabel.TabIndex = 8;
            strasseLabel.Text = "Adresse:";
            strasseLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // plzortLabel
            // 
            tableLayoutPanel.SetColumnSpan(plzortLabel, 2);
            plzortLabel.Dock = DockStyle.Fill;
            plzortLabel.Location = new Point(3, 166);
            plzortLabel.Name = "plzortLabel";
            plzortLabel.Padding = new Padding(0, 0, 0, 3);
            plzortLabel.Size = new Size(145, 32);
            plzortLabel.TabIndex = 10;
            plzortLabel.Text = "PLZ / Ort:";
            plzortLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // tbStrasse
            // 
            tbStrasse.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            tbStrasse.AutoCompleteSource = AutoCompleteSource.CustomSource;
            tbStrasse.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbStrasse, 5);
            tbStrasse.ContextMenuStrip = contextTextBox;
            tbStrasse.Dock = DockStyle.Fill;
            tbStrasse.Location = new Point(154, 137);
            tbStrasse.Name = "tbStrasse";
            tbStrasse.Size = new Size(393, 25);
            tbStrasse.TabIndex = 10;
            tbStrasse.Tag = "Adresse";
            tbStrasse.TextChanged += TextBox_TextChanged;
            tbStrasse.Enter += TextBox_Enter;
            tbStrasse.KeyDown += TextBox_KeyDown;
            tbStrasse.Leave += TextBox_Leave;
            // 
            // cbPLZ
            // 
            cbPLZ.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            cbPLZ.AutoCompleteSource = AutoCompleteSource.CustomSource;
            cbPLZ.BorderStyle = BorderStyle.FixedSingle;
            cbPLZ.ContextMenuStrip = contextTextBox;
            cbPLZ.Dock = DockStyle.Fill;
            cbPLZ.Location = new Point(154, 169);
            cbPLZ.Name = "cbPLZ";
            cbPLZ.Size = new Size(93, 25);
            cbPLZ.TabIndex = 11;
            cbPLZ.Tag = "PLZ";
            cbPLZ.TextChanged += TextBox_TextChanged;
            cbPLZ.Enter += TextBox_Enter;
            cbPLZ.KeyDown += TextBox_KeyDown;
            cbPLZ.Leave += TextBox_Leave;
            // 
            // cbOrt
            // 
            cbOrt.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            cbOrt.AutoCompleteSource = AutoCompleteSource.CustomSource;
            cbOrt.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(cbOrt, 4);
            cbOrt.ContextMenuStrip = contextTextBox;
            cbOrt.Dock = DockStyle.Fill;
            cbOrt.Location = new Point(253, 169);
            cbOrt.Name = "cbOrt";
            cbOrt.Size = new Size(294, 25);
            cbOrt.TabIndex = 12;
            cbOrt.Tag = "Ort";
            cbOrt.TextChanged += TextBox_TextChanged;
            cbOrt.Enter += TextBox_Enter;
            cbOrt.KeyDown += TextBox_KeyDown;
            cbOrt.Leave += TextBox_Leave;
            // 
            // landLabel
            // 
            tableLayoutPanel.SetColumnSpan(landLabel, 2);
            landLabel.Dock = DockStyle.Fill;
            landLabel.Location = new Point(3, 198);
            landLabel.Name = "landLabel";
            landLabel.Padding = new Padding(0, 0, 0, 3);
            landLabel.Size = new Size(145, 32);
            landLabel.TabIndex = 12;
            landLabel.Text = "Postfach / Land:";
            landLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // cbLand
            // 
            cbLand.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            cbLand.AutoCompleteSource = AutoCompleteSource.CustomSource;
            cbLand.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(cbLand, 4);
            cbLand.ContextMenuStrip = contextTextBox;
            cbLand.Dock = DockStyle.Fill;
            cbLand.Location = new Point(253, 201);
            cbLand.Name = "cbLand";
            cbLand.Size = new Size(294, 25);
            cbLand.TabIndex = 14;
            cbLand.Tag = "Land";
            cbLand.TextChanged += TextBox_TextChanged;
            cbLand.Enter += TextBox_Enter;
            cbLand.KeyDown += TextBox_KeyDown;
            cbLand.Leave += TextBox_Leave;
            // 
            // labelBetreff
            // 
            tableLayoutPanel.SetColumnSpan(labelBetreff, 2);
            labelBetreff.Dock = DockStyle.Fill;
            labelBetreff.Location = new Point(3, 230);
            labelBetreff.Name = "labelBetreff";
            labelBetreff.Padding = new Padding(0, 0, 0, 3);
            labelBetreff.Size = new Size(145, 32);
            labelBetreff.TabIndex = 50;
            labelBetreff.Text = "Betreff:";
            labelBetreff.TextAlign = ContentAlignment.MiddleRight;
            // 
            // tbBetreff
            // 
            tbBetreff.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbBetreff, 5);
            tbBetreff.ContextMenuStrip = contextTextBox;
            tbBetreff.Dock = DockStyle.Fill;
            tbBetreff.Location = new Point(154, 233);
            tbBetreff.Name = "tbBetreff";
            tbBetreff.Size = new Size(393, 25);
            tbBetreff.TabIndex = 15;
            tbBetreff.Tag = "Betreff";
            tbBetreff.TextChanged += TextBox_TextChanged;
            tbBetreff.Enter += TextBox_Enter;
            tbBetreff.KeyDown += TextBox_KeyDown;
            tbBetreff.Leave += TextBox_Leave;
            // 
            // GrussformelLabel
            // 
            tableLayoutPanel.SetColumnSpan(GrussformelLabel, 2);
            GrussformelLabel.Dock = DockStyle.Fill;
            GrussformelLabel.Location = new Point(3, 262);
            GrussformelLabel.Name = "GrussformelLabel";
            GrussformelLabel.Padding = new Padding(0, 0, 0, 3);
            GrussformelLabel.Size = new Size(145, 32);
            GrussformelLabel.TabIndex = 14;
            GrussformelLabel.Text = "Grußformel:";
            GrussformelLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // cbGrussformel
            // 
            cbGrussformel.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            cbGrussformel.AutoCompleteSource = AutoCompleteSource.CustomSource;
            cbGrussformel.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(cbGrussformel, 5);
            cbGrussformel.ContextMenuStrip = contextTextBox;
            cbGrussformel.Dock = DockStyle.Fill;
            cbGrussformel.Location = new Point(154, 265);
            cbGrussformel.Name = "cbGrussformel";
            cbGrussformel.Size = new Size(393, 25);
            cbGrussformel.TabIndex = 16;
            cbGrussformel.Tag = "Grußformel";
            cbGrussformel.TextChanged += TextBox_TextChanged;
            cbGrussformel.KeyDown += TextBox_KeyDown;
            cbGrussformel.Leave += TextBox_Leave;
            // 
            // schlussformelLabel
            // 
            tableLayoutPanel.SetColumnSpan(schlussformelLabel, 2);
            schlussformelLabel.Dock = DockStyle.Fill;
            schlussformelLabel.Location = new Point(3, 294);
            schlussformelLabel.Name = "schlussformelLabel";
            schlussformelLabel.Padding = new Padding(0, 0, 0, 3);
            schlussformelLabel.Size = new Size(145, 32);
            schlussformelLabel.TabIndex = 22;
            schlussformelLabel.Text = "Schlussformel:";
            schlussformelLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // cbSchlussformel
            // 
            cbSchlussformel.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            cbSchlussformel.AutoCompleteSource = AutoCompleteSource.CustomSource;
            cbSchlussformel.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(cbSchlussformel, 5);
            cbSchlussformel.ContextMenuStrip = contextTextBox;
            cbSchlussformel.Dock = DockStyle.Fill;
            cbSchlussformel.Location = new Point(154, 297);
            cbSchlussformel.Name = "cbSchlussformel";
            cbSchlussformel.Size = new Size(393, 25);
            cbSchlussformel.TabIndex = 17;
            cbSchlussformel.Tag = "Schlussformel";
            cbSchlussformel.TextChanged += TextBox_TextChanged;
            cbSchlussformel.Enter += TextBox_Enter;
            cbSchlussformel.KeyDown += TextBox_KeyDown;
            cbSchlussformel.Leave += TextBox_Leave;
            // 
            // geburtstagLabel
            // 
            tableLayoutPanel.SetColumnSpan(geburtstagLabel, 2);
            geburtstagLabel.Dock = DockStyle.Fill;
            geburtstagLabel.Location = new Point(3, 326);
            geburtstagLabel.Name = "geburtstagLabel";
            geburtstagLabel.Padding = new Padding(0, 0, 0, 2);
            geburtstagLabel.Size = new Size(145, 32);
            geburtstagLabel.TabIndex = 23;
            geburtstagLabel.Text = "Geburtstag:";
            geburtstagLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // mail1LinkLabel
            // 
            mail1LinkLabel.AutoSize = true;
            mail1LinkLabel.Dock = DockStyle.Fill;
            mail1LinkLabel.Enabled = false;
            mail1LinkLabel.LinkBehavior = LinkBehavior.NeverUnderline;
            mail1LinkLabel.Location = new Point(3, 358);
            mail1LinkLabel.Name = "mail1LinkLabel";
            mail1LinkLabel.Padding = new Padding(0, 0, 0, 3);
            mail1LinkLabel.Size = new Size(70, 32);
            mail1LinkLabel.TabIndex = 0;
            mail1LinkLabel.TabStop = true;
            mail1LinkLabel.Text = "📧";
            mail1LinkLabel.TextAlign = ContentAlignment.MiddleRight;
            mail1LinkLabel.LinkClicked += Mail1LinkLabel_LinkClicked;
            // 
            // mail2LinkLabel
            // 
            mail2LinkLabel.AutoSize = true;
            mail2LinkLabel.Dock = DockStyle.Fill;
            mail2LinkLabel.Enabled = false;
            mail2LinkLabel.LinkBehavior = LinkBehavior.NeverUnderline;
            mail2LinkLabel.Location = new Point(79, 358);
            mail2LinkLabel.Name = "mail2LinkLabel";
            mail2LinkLabel.Padding = new Padding(0, 0, 0, 3);
            mail2LinkLabel.Size = new Size(69, 32);
            mail2LinkLabel.TabIndex = 0;
            mail2LinkLabel.TabStop = true;
            mail2LinkLabel.Text = "📧";
            mail2LinkLabel.TextAlign = ContentAlignment.MiddleCenter;
            mail2LinkLabel.LinkClicked += Mail2LinkLabel_LinkClicked;
            // 
            // tbMail1
            // 
            tbMail1.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            tbMail1.AutoCompleteSource = AutoCompleteSource.CustomSource;
            tbMail1.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbMail1, 2);
            tbMail1.ContextMenuStrip = contextTextBox;
            tbMail1.Dock = DockStyle.Fill;
            tbMail1.Location = new Point(154, 361);
            tbMail1.Name = "tbMail1";
            tbMail1.Size = new Size(192, 25);
            tbMail1.TabIndex = 20;
            tbMail1.Tag = "E-Mail-Adresse";
            tbMail1.TextChanged += TextBox_TextChanged;
            tbMail1.Enter += TextBox_Enter;
            tbMail1.KeyDown += TextBox_KeyDown;
            tbMail1.Leave += TextBox_Leave;
            // 
            // tbMail2
            // 
            tbMail2.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            tbMail2.AutoCompleteSource = AutoCompleteSource.CustomSource;
            tbMail2.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbMail2, 3);
            tbMail2.ContextMenuStrip = contextTextBox;
            tbMail2.Dock = DockStyle.Fill;
            tbMail2.Location = new Point(352, 361);
            tbMail2.Name = "tbMail2";
            tbMail2.Size = new Size(195, 25);
            tbMail2.TabIndex = 21;
            tbMail2.Tag = "E-Mail-Adresse";
            tbMail2.TextChanged += TextBox_TextChanged;
            tbMail2.Enter += TextBox_Enter;
            tbMail2.KeyDown += TextBox_KeyDown;
            tbMail2.Leave += TextBox_Leave;
            // 
            // tel1LinkLabel
            // 
            tel1LinkLabel.AutoSize = true;
            tel1LinkLabel.Dock = DockStyle.Fill;
            tel1LinkLabel.Enabled = false;
            tel1LinkLabel.LinkBehavior = LinkBehavior.NeverUnderline;
            tel1LinkLabel.Location = new Point(3, 390);
            tel1LinkLabel.Name = "tel1LinkLabel";
            tel1LinkLabel.Padding = new Padding(0, 0, 0, 3);
            tel1LinkLabel.Size = new Size(70, 32);
            tel1LinkLabel.TabIndex = 0;
            tel1LinkLabel.TabStop = true;
            tel1LinkLabel.Text = "☎";
            tel1LinkLabel.TextAlign = ContentAlignment.MiddleRight;
            tel1LinkLabel.LinkClicked += Tel1LinkLabel_LinkClicked;
            // 
            // tel2LinkLabel
            // 
            tel2LinkLabel.AutoSize = true;
            tel2LinkLabel.Dock = DockStyle.Fill;
            tel2LinkLabel.Enabled = false;
            tel2LinkLabel.LinkBehavior = LinkBehavior.NeverUnderline;
            tel2LinkLabel.Location = new Point(79, 390);
            tel2LinkLabel.Name = "tel2LinkLabel";
            tel2LinkLabel.Padding = new Padding(0, 0, 0, 3);
            tel2LinkLabel.Size = new Size(69, 32);
            tel2LinkLabel.TabIndex = 0;
            tel2LinkLabel.TabStop = true;
            tel2LinkLabel.Text = "☎";
            tel2LinkLabel.TextAlign = ContentAlignment.MiddleCenter;
            tel2LinkLabel.LinkClicked += Tel2LinkLabel_LinkClicked;
            // 
            // tbTelefon1
            // 
            tbTelefon1.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbTelefon1, 2);
            tbTelefon1.ContextMenuStrip = contextTextBox;
            tbTelefon1.Dock = DockStyle.Fill;
            tbTelefon1.Location = new Point(154, 393);
            tbTelefon1.Name = "tbTelefon1";
            tbTelefon1.Size = new Size(192, 25);
            tbTelefon1.TabIndex = 22;
            tbTelefon1.Tag = "Telefonnummer";
            tbTelefon1.TextChanged += TextBox_TextChanged;
            tbTelefon1.Enter += TextBox_Enter;
            tbTelefon1.KeyDown += TextBox_KeyDown;
            tbTelefon1.Leave += TextBox_Leave;
            // 
            // tbTelefon2
            // 
            tbTelefon2.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbTelefon2, 3);
            tbTelefon2.ContextMenuStrip = contextTextBox;
            tbTelefon2.Dock = DockStyle.Fill;
            tbTelefon2.Location = new Point(352, 393);
            tbTelefon2.Name = "tbTelefon2";
            tbTelefon2.Size = new Size(195, 25);
            tbTelefon2.TabIndex = 23;
            tbTelefon2.Tag = "Telefonnummer";
            tbTelefon2.TextChanged += TextBox_TextChanged;
            tbTelefon2.Enter += TextBox_Enter;
            tbTelefon2.KeyDown += TextBox_KeyDown;
            tbTelefon2.Leave += TextBox_Leave;
            // 
            // mobilLinkLabel
            // 
            mobilLinkLabel.AutoSize = true;
            mobilLinkLabel.Dock = DockStyle.Fill;
            mobilLinkLabel.Enabled = false;
            mobilLinkLabel.LinkBehavior = LinkBehavior.NeverUnderline;
            mobilLinkLabel.Location = new Point(3, 422);
            mobilLinkLabel.Name = "mobilLinkLabel";
            mobilLinkLabel.Padding = new Padding(0, 0, 0, 3);
            mobilLinkLabel.Size = new Size(70, 32);
            mobilLinkLabel.TabIndex = 0;
            mobilLinkLabel.TabStop = true;
            mobilLinkLabel.Text = "📱";
            mobilLinkLabel.TextAlign = ContentAlignment.MiddleRight;
            mobilLinkLabel.LinkClicked += MobilLinkLabel_LinkClicked;
            // 
            // faxLabel
            // 
            faxLabel.Dock = DockStyle.Fill;
            faxLabel.Location = new Point(79, 422);
            faxLabel.Name = "faxLabel";
            faxLabel.Padding = new Padding(0, 0, 0, 3);
            faxLabel.Size = new Size(69, 32);
            faxLabel.TabIndex = 0;
            faxLabel.Text = "℻";
            faxLabel.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // tbMobil
            // 
            tbMobil.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbMobil, 2);
            tbMobil.ContextMenuStrip = contextTextBox;
            tbMobil.Dock = DockStyle.Fill;
            tbMobil.Location = new Point(154, 425);
            tbMobil.Name = "tbMobil";
            tbMobil.Size = new Size(192, 25);
            tbMobil.TabIndex = 24;
            tbMobil.Tag = "Mobilfunknummer";
            tbMobil.TextChanged += TextBox_TextChanged;
            tbMobil.Enter += TextBox_Enter;
            tbMobil.KeyDown += TextBox_KeyDown;
            tbMobil.Leave += TextBox_Leave;
            // 
            // tbFax
            // 
            tbFax.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbFax, 3);
            tbFax.ContextMenuStrip = contextTextBox;
            tbFax.Dock = DockStyle.Fill;
            tbFax.Location = new Point(352, 425);
            tbFax.Name = "tbFax";
            tbFax.Size = new Size(195, 25);
            tbFax.TabIndex = 25;
            tbFax.Tag = "Fax";
            tbFax.TextChanged += TextBox_TextChanged;
            tbFax.Enter += TextBox_Enter;
            tbFax.KeyDown += TextBox_KeyDown;
            tbFax.Leave += TextBox_Leave;
            // 
            // btnEditContact
            // 
            btnEditContact.BackColor = SystemColors.InactiveCaption;
            btnEditContact.BackgroundImageLayout = ImageLayout.Center;
            btnEditContact.Dock = DockStyle.Fill;
            btnEditContact.FlatAppearance.BorderColor = SystemColors.HotTrack;
            btnEditContact.FlatAppearance.MouseDownBackColor = SystemColors.GradientActiveCaption;
            btnEditContact.FlatAppearance.MouseOverBackColor = SystemColors.GradientInactiveCaption;
            btnEditContact.FlatStyle = FlatStyle.Flat;
            btnEditContact.Location = new Point(3, 457);
            btnEditContact.Name = "btnEditContact";
            btnEditContact.Size = new Size(70, 26);
            btnEditContact.TabIndex = 0;
            btnEditContact.TabStop = false;
            toolTip.SetToolTip(btnEditContact, "Google-Kontakt bearbeiten (Alt+Enter)");
            btnEditContact.UseVisualStyleBackColor = false;
            btnEditContact.Visible = false;
            btnEditContact.Click += BtnEditContact_Click;
            // 
            // internetLinkLabel
            // 
            internetLinkLabel.Dock = DockStyle.Fill;
            internetLinkLabel.Enabled = false;
            internetLinkLabel.LinkBehavior = LinkBehavior.NeverUnderline;
            internetLinkLabel.Location = new Point(79, 454);
            internetLinkLabel.Name = "internetLinkLabel";
            internetLinkLabel.Padding = new Padding(0, 0, 0, 3);
            internetLinkLabel.Size = new Size(69, 32);
            internetLinkLabel.TabIndex = 0;
            internetLinkLabel.TabStop = true;
            internetLinkLabel.Text = "🌐";
            internetLinkLabel.TextAlign = ContentAlignment.MiddleCenter;
            internetLinkLabel.LinkClicked += InternetLinkLabel_LinkClicked;
            // 
            // tbInternet
            // 
            tbInternet.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(tbInternet, 5);
            tbInternet.ContextMenuStrip = contextTextBox;
            tbInternet.Dock = DockStyle.Fill;
            tbInternet.Location = new Point(154, 457);
            tbInternet.Name = "tbInternet";
            tbInternet.Size = new Size(393, 25);
            tbInternet.TabIndex = 26;
            tbInternet.Tag = "Webseite";
            tbInternet.TextChanged += TextBox_TextChanged;
            tbInternet.Enter += TextBox_Enter;
            tbInternet.KeyDown += TbInternet_KeyDown;
            tbInternet.Leave += TextBox_Leave;
            // 
            // ageLabel
            // 
            tableLayoutPanel.SetColumnSpan(ageLabel, 3);
            ageLabel.Dock = DockStyle.Fill;
            ageLabel.Location = new Point(352, 326);
            ageLabel.Name = "ageLabel";
            ageLabel.Padding = new Padding(0, 0, 0, 2);
            ageLabel.Size = new Size(195, 32);
            ageLabel.TabIndex = 39;
            ageLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // panelBirthdayContainer
            // 
            panelBirthdayContainer.BorderStyle = BorderStyle.FixedSingle;
            panelBirthdayContainer.Controls.Add(panelVerticalBar);
            panelBirthdayContainer.Controls.Add(panelBirthdayTextbox);
            panelBirthdayContainer.Controls.Add(btnCalendar);
            panelBirthdayContainer.Dock = DockStyle.Fill;
            panelBirthdayContainer.Location = new Point(154, 329);
            panelBirthdayContainer.Name = "panelBirthdayContainer";
            panelBirthdayContainer.Size = new Size(93, 26);
            panelBirthdayContainer.TabIndex = 18;
            // 
            // panelVerticalBar
            // 
            panelVerticalBar.BackColor = SystemColors.ControlText;
            panelVerticalBar.Dock = DockStyle.Right;
            panelVerticalBar.Location = new Point(65, 0);
            panelVerticalBar.Name = "panelVerticalBar";
            panelVerticalBar.Size = new Size(1, 24);
            panelVerticalBar.TabIndex = 3;
            // 
            // panelBirthdayTextbox
            // 
            panelBirthdayTextbox.BackColor = SystemColors.ControlLightLight;
            panelBirthdayTextbox.Controls.Add(maskedTextBox);
            panelBirthdayTextbox.Dock = DockStyle.Fill;
            panelBirthdayTextbox.Location = new Point(0, 0);
            panelBirthdayTextbox.Name = "panelBirthdayTextbox";
            panelBirthdayTextbox.Padding = new Padding(0, 3, 0, 0);
            panelBirthdayTextbox.Size = new Size(66, 24);
            panelBirthdayTextbox.TabIndex = 2;
            // 
            // maskedTextBox
            // 
            maskedTextBox.BorderStyle = BorderStyle.None;
            maskedTextBox.CausesValidation = false;
            maskedTextBox.ContextMenuStrip = contextTextBox;
            maskedTextBox.Dock = DockStyle.Fill;
            maskedTextBox.InsertKeyMode = InsertKeyMode.Overwrite;
            maskedTextBox.Location = new Point(0, 3);
            maskedTextBox.Mask = "00\\.00\\.0000";
            maskedTextBox.MinimumSize = new Size(70, 18);
            maskedTextBox.Name = "maskedTextBox";
            maskedTextBox.PromptChar = ' ';
            maskedTextBox.Size = new Size(70, 18);
            maskedTextBox.TabIndex = 18;
            maskedTextBox.Tag = "Geburtstag (TT.MM.JJJJ)";
            maskedTextBox.TextChanged += MaskedTextBox_TextChanged;
            maskedTextBox.Enter += MaskedTextBox_Enter;
            maskedTextBox.KeyDown += MaskedTextBox_KeyDown;
            maskedTextBox.Leave += MaskedTextBox_Leave;
            maskedTextBox.MouseDown += MaskedTextBox_MouseDown;
            // 
            // btnCalendar
            // 
            btnCalendar.Dock = DockStyle.Right;
            btnCalendar.FlatAppearance.BorderColor = Color.Black;
            btnCalendar.FlatAppearance.BorderSize = 0;
            btnCalendar.FlatAppearance.MouseDownBackColor = SystemColors.GradientActiveCaption;
            btnCalendar.FlatAppearance.MouseOverBackColor = SystemColors.GradientInactiveCaption;
            btnCalendar.FlatStyle = FlatStyle.Flat;
            btnCalendar.Location = new Point(66, 0);
            btnCalendar.Margin = new Padding(0);
            btnCalendar.Name = "btnCalendar";
            btnCalendar.Size = new Size(25, 24);
            btnCalendar.TabIndex = 0;
            btnCalendar.TabStop = false;
            btnCalendar.UseVisualStyleBackColor = true;
            btnCalendar.Click += BtnCalendar_Click;
            // 
            // flowLayoutPanel
            // 
            flowLayoutPanel.AutoScroll = true;
            flowLayoutPanel.BackColor = Color.WhiteSmoke;
            flowLayoutPanel.BorderStyle = BorderStyle.FixedSingle;
            tableLayoutPanel.SetColumnSpan(flowLayoutPanel, 5);
            flowLayoutPanel.Dock = DockStyle.Fill;
            flowLayoutPanel.Location = new Point(154, 489);
            flowLayoutPanel.Name = "flowLayoutPanel";
            flowLayoutPanel.Size = new Size(393, 46);
            flowLayoutPanel.TabIndex = 29;
            flowLayoutPanel.Tag = "Label";
            flowLayoutPanel.WrapContents = false;
        }
    }
}
