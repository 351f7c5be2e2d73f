Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6
Imports WindowsApplication1

''' <summary>
''' Tests of Form2, each run in its own temporary folder under the German culture so that Form2
''' reads the adressen.dat written by the constructor and parses its dd.MM.yyyy dates. The
''' constructor sets culture, folder and data before any test. Dispose puts back the printer output,
''' current folder and culture, then deletes the folder. The print tests swap Printer.Output for a
''' recorder and start AnswerDialog before clicking Button1, so the print dialog that the click
''' opens is answered.
''' </summary>
Public Class Form2Tests
    Implements IDisposable

    ''' <summary>
    ''' A new GUID per instance keeps the data of one test apart from every other.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "termine-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _previousFolder As String = Environment.CurrentDirectory
    ''' <summary>
    ''' Captured before a test replaces it, so Dispose can restore the output that really prints.
    ''' </summary>
    Private ReadOnly _previousOutput As Action(Of Printer) = Printer.Output
    Private ReadOnly _previousCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New()
        ' CDate in Form2 reads German dates; Form2 reads adressen.dat from the current folder.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Directory.CreateDirectory(_folder)
        Environment.CurrentDirectory = _folder
        ' The records cover a birthday with a first appointment, a second appointment, a 29.02
        ' birthday and appointment, and a record whose dates are all blank.
        WriteAddresses(Record("Müller", "Anna", "24.12.1980", "03.12.2020", "Zahnarzt", "", ""),
                       Record("Schmidt", "Bernd", "01.12.1975", "", "", "15.03.2021", "Versicherung"),
                       Record("Schalt", "Sepp", "29.02.1980", "", "", "29.02.2024", "Schalttag"),
                       Record("Ohne", "Termin", "", "", "", "", ""))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Printer.Output = _previousOutput
        ' The old folder is made current again before the temporary one is deleted, so the folder
        ' being deleted is no longer the current one.
        Environment.CurrentDirectory = _previousFolder
        Threading.Thread.CurrentThread.CurrentCulture = _previousCulture
        Directory.Delete(_folder, True)
    End Sub

    Private Shared Function Record(na As String, vona As String, geb As String, ter1 As String, grund1 As String, ter2 As String, grund2 As String) As Adressdatensatz
        Return New Adressdatensatz With {.na = na, .vona = vona, .geb = geb, .ter1 = ter1, .grund1 = grund1, .ter2 = ter2, .grund2 = grund2}
    End Function

    Private Shared Sub WriteAddresses(ParamArray records As Adressdatensatz())
        Dim file = FreeFile()
        ' The record length comes from records(0), so at least one record must be passed. The
        ' fixed-length fields give every record the same length.
        FileOpen(file, "adressen.dat", OpenMode.Random, , , Len(records(0)))
        For n = 0 To records.Length - 1
            ' Random-file record numbers start at 1.
            FilePut(file, records(n), n + 1)
        Next
        FileClose(file)
    End Sub

    ''' <summary>Answers the next modal dialog (the print dialog) as soon as it is open.</summary>
    Private Shared Sub AnswerDialog(result As DialogResult)
        ' Polls every 100 ms until a modal form is open. Disposing the timer stops it, so the
        ' answer is given only once.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal)
                If dialog Is Nothing Then Return
                timer.Dispose()
                ' Setting DialogResult on a modal form closes it with that result.
                dialog.DialogResult = result
            End Sub
        timer.Start()
    End Sub

    Private Shared Function Line(day As Integer, month As Integer, text As String) As String
        ' Outside a leap year DateSerial rolls 29.02 over to 01.03, so Line(29, 2, …) then yields
        ' 01.03.
        Return Format(DateSerial(Now.Year, month, day), "dd.MM.yyyy ddd") & "   " & text
    End Function

    <Fact>
    Public Sub Load_ListsBirthdaysAndRemindersUnderTheirMonth_InDayOrder()
        ' A 29.02 is listed (as 01.03 outside a leap year) and the months after it follow.
        Using form As New Form2()
            form.Show()
            ' Trailing blanks are trimmed so that padding does not affect the comparisons.
            Dim items = form.ListBox1.Items.Cast(Of String)().Select(Function(s) s.TrimEnd()).ToList()

            ' Blank lines and month headers, which end in "-", are left out.
            Dim entries = items.Where(Function(s) s.Length > 0 AndAlso Not s.EndsWith("-")).ToList()
            Assert.Equal({Line(29, 2, "29.02.1980   Schalt Sepp  Geburtstag"),
                          Line(29, 2, "29.02.2024   Schalt Sepp  Schalttag"),
                          Line(15, 3, "15.03.2021   Schmidt Bernd  Versicherung"),
                          Line(1, 12, "01.12.1975   Schmidt Bernd  Geburtstag"),
                          Line(3, 12, "03.12.2020   Müller Anna  Zahnarzt"),
                          Line(24, 12, "24.12.1980   Müller Anna  Geburtstag")}, entries)
            ' An entry is expected two items after its month header.
            Assert.Equal(items.IndexOf("Februar-------------------") + 2, items.IndexOf(entries(0)))
            Assert.Equal(items.IndexOf("März----------------------") + 2, items.IndexOf(entries(2)))
            Assert.Equal(items.IndexOf("Dezember-----------------") + 2, items.IndexOf(entries(3)))
        End Using
    End Sub

    <Fact>
    Public Sub Druck_PrintsHeaderAndEveryLine_NewPageWithNumberFrom270mm()
        Dim pages As List(Of List(Of PrintedText)) = Nothing
        Printer.Output = Sub(p) pages = p.Pages
        Dim lines As List(Of String)
        Using form As New Form2()
            form.Show()
            ' 200 extra lines are enough to fill at least three pages.
            For n = 1 To 200
                form.ListBox1.Items.Add("Zeile " & n)
            Next
            lines = form.ListBox1.Items.Cast(Of String)().ToList()
            AnswerDialog(DialogResult.OK)
            form.Button1.PerformClick()
        End Using

        Assert.True(pages.Count >= 3)
        Dim header = pages(0)(0)
        Assert.Equal(("Terminübersicht vom: " & Format(Now, "dd.MM.yyyy"), True), (header.Text, header.FontBold))
        For n = 1 To pages.Count - 1
            Assert.Equal("Seite: " & (n + 1), pages(n)(0).Text)
        Next
        ' Each full page ends with the line that brought CurrentY to 270 mm or more.
        For Each page In pages.Take(pages.Count - 1)
            Dim last = page(page.Count - 1), previous = page(page.Count - 2)
            ' The page broke once CurrentY reached 270 mm: the last Y is below 270, and one more
            ' line step would reach it.
            Assert.True(last.Y < 270 AndAlso last.Y + (last.Y - previous.Y) >= 270, "page break at " & last.Y)
        Next
        ' Item 0 of each page is the header or the page number. The remaining items, in order,
        ' must equal the list.
        Dim printed = pages(0).Skip(1).Concat(pages.Skip(1).SelectMany(Function(p) p.Skip(1))).Select(Function(t) t.Text)
        Assert.Equal(lines, printed)
    End Sub

    <Fact>
    Public Sub Druck_Cancelled_PrintsNothing()
        Dim printed = False
        Printer.Output = Sub(p) printed = True
        Using form As New Form2()
            form.Show()
            AnswerDialog(DialogResult.Cancel)
            form.Button1.PerformClick()
        End Using
        Assert.False(printed)
    End Sub
End Class
