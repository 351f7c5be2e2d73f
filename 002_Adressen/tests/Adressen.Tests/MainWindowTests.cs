namespace Adressen.Tests;

public class MainWindowTests
{
    [Fact]
    public void NewDatabase_HoldsTheSampleRecord_AndShowsIt()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();

        Assert.Equal(1, w.AddressGrid.Rows.Count);
        Assert.Equal("Mustermann", w.Get<TextBox>("tbNachname").Text);
        Assert.Equal("06.03.1995", w.Get<MaskedTextBox>("maskedTextBox").Text);
        Assert.Contains("Test.adb", w.Form.Text);
    }

    [Fact]
    public void AddEditSave_AndReopen_FindsTheAddress()
    {
        string dir = Path.Combine(Path.GetTempPath(), "adr-main-" + Guid.NewGuid().ToString("N"));
        using (var w = new MainWindow(dir))
        {
            w.OpenNewDatabase();
            w.Click("NewTSButton_Click");
            w.Type("tbNachname", "Zimmermann");
            w.Type("tbVorname", "Jürgen");
            w.Type("cbOrt", "Köln");
            Assert.EndsWith("*", w.Form.Text);
            w.Click("SaveTSButton_Click");
            Assert.False(w.Form.Text.EndsWith("*"), string.Join(";", w.DialogTexts));
        }
        using (var w = new MainWindow(dir))
        {
            w.Call("ConnectSQLDatabaseAsync", w.DbPath());
            var saved = w.Context.Adressen.Local.Single(a => a.Nachname == "Zimmermann");
            Assert.Equal(("Jürgen", "Köln"), (saved.Vorname, saved.Ort));
            Assert.NotNull(saved.LastModified);
        }
    }

    [Fact]
    public void WidenedColumn_KeepsItsWidth_AfterARestart()
    {
        string dir = Path.Combine(Path.GetTempPath(), "adr-main-" + Guid.NewGuid().ToString("N"));
        using (var w = new MainWindow(dir))
        {
            w.OpenNewDatabase();
            w.AddressGrid.Columns["Vorname"]!.Width = 250;
            w.Call("SaveConfiguration");
        }
        using (var w = new MainWindow(dir))
        {
            w.Call("ConnectSQLDatabaseAsync", w.DbPath());
            Assert.Equal(250, w.AddressGrid.Columns["Vorname"]!.Width);
        }
    }
}
