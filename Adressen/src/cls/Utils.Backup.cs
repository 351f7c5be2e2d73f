using System.Diagnostics;
using System.IO.Compression;

namespace Adressen.cls
{
    public static partial class Utils
    {
        /// <summary>Eine Sicherung zur Zeit; ein Aufruf ohne await wartet auf den vorigen.</summary>
        private static readonly SemaphoreSlim BackupLock = new(1, 1);

        /// <summary>
        /// Tagessicherung: kopiert die Datenbank nach "&lt;Name&gt;_JJJJ-MM-TT&lt;Endung&gt;" im
        /// Sicherungsordner. Jedes Speichern am selben Tag ersetzt die Kopie dieses Tages. Fehler
        /// werden protokolliert und nicht weitergegeben (der Aufruf läuft auch ohne await).
        /// </summary>
        public static async Task DailyBackupAsync(string databaseFilePath, string backupDirectory)
        {
            try
            {
                await BackupLock.WaitAsync().ConfigureAwait(false);
                try
                {
                    string target = Path.Combine(backupDirectory, DatedFileName(databaseFilePath));
                    string temporary = target + ".tmp";
                    using (var source = OpenShared(databaseFilePath))
                    using (var destination = new FileStream(temporary, FileMode.Create, FileAccess.Write, FileShare.None, 81920, true))
                    {
                        await source.CopyToAsync(destination).ConfigureAwait(false);
                    }
                    if (File.Exists(target)) File.Delete(target);
                    File.Move(temporary, target);
                }
                finally
                {
                    BackupLock.Release();
                }
            }
            catch (Exception ex)
            {
                Trace.TraceError($"Tagessicherung von '{databaseFilePath}' fehlgeschlagen: {ex.Message}");
            }
        }

        /// <summary>
        /// Zip-Sicherung: schreibt die Datenbank als Eintrag "&lt;Name&gt;_JJJJ-MM-TT&lt;Endung&gt;" in
        /// "&lt;Name&gt;.zip" im Zip-Ordner (wird angelegt). Ein Eintrag vom selben Tag wird ersetzt,
        /// die Einträge früherer Tage bleiben. Fehler werden protokolliert und nicht weitergegeben.
        /// </summary>
        public static async Task UpdateZipBackupAsync(string databaseFilePath, string zipDirectory)
        {
            try
            {
                await BackupLock.WaitAsync().ConfigureAwait(false);
                try
                {
                    await Task.Run(() =>
                    {
                        using var source = OpenShared(databaseFilePath);
                        Directory.CreateDirectory(zipDirectory);
                        string zipPath = Path.Combine(zipDirectory, Path.GetFileNameWithoutExtension(databaseFilePath) + ".zip");
                        string entryName = DatedFileName(databaseFilePath);
                        using var archive = ZipFile.Open(zipPath, ZipArchiveMode.Update);
                        archive.GetEntry(entryName)?.Delete();
                        var entry = archive.CreateEntry(entryName, CompressionLevel.Optimal);
                        entry.LastWriteTime = File.GetLastWriteTime(databaseFilePath);
                        using var destination = entry.Open();
                        source.CopyTo(destination);
                    }).ConfigureAwait(false);
                }
                finally
                {
                    BackupLock.Release();
                }
            }
            catch (Exception ex)
            {
                Trace.TraceError($"Zip-Sicherung von '{databaseFilePath}' fehlgeschlagen: {ex.Message}");
            }
        }

        private static string DatedFileName(string path) =>
            $"{Path.GetFileNameWithoutExtension(path)}_{DateTime.Today:yyyy-MM-dd}{Path.GetExtension(path)}";

        /// <summary>Öffnet die Datei zum Lesen, auch solange die Datenbank sie noch offen hält.</summary>
        private static FileStream OpenShared(string path) =>
            new(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete, 81920, true);
    }
}
