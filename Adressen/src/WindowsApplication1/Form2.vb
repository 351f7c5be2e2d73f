' Reads the random-access file adressen.dat and lists, month by month, every birthday and the two
' appointment dates stored in each record, then prints that list on a printer the user picks.
' Form2_Load fills ListBox1 when the form opens, and Button1_Click_1 reads only ListBox1, so
' printing shows exactly what the list holds. Dates in the records are compared as text in dd.MM
' form. For printing, the chosen printer becomes the Windows default for a while, and the previous
' default is restored afterwards.
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6

Namespace WindowsApplication1
Public Class Form2

    <DllImport("winspool.drv")> _
                Private Shared Function SetDefaultPrinter(ByVal printerName As String) As Boolean
    End Function

    ''' <summary>
    ''' Entries come out in date order because of the loop order, with no separate sort: months 1 to
    ''' 12 outside, days 1 to 31 inside, and the whole file is scanned for each day, so it is read
    ''' 372 times. Within one day, entries follow record order, and each record's birthday comes
    ''' before ter1 and ter2.
    ''' </summary>
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ListBox1.Items.Clear()
      

        Dim i As Integer
        Dim j As Integer
        Dim monatadr As String
        Dim tagadr As String
        Dim dat As Date

        ' Every month gets its header between blank lines, even when no entry falls in it.
        For j = 1 To 12
            If j = 1 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("Januar--------------------")
                ListBox1.Items.Add("")
            End If

            If j = 2 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("Februar-------------------")
                ListBox1.Items.Add("")
            End If

            If j = 3 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("März----------------------")
                ListBox1.Items.Add("")
            End If

            If j = 4 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("April---------------------")
                ListBox1.Items.Add("")
            End If

            If j = 5 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("Mai-----------------------")
                ListBox1.Items.Add("")
            End If

            If j = 6 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("Juni----------------------")
                ListBox1.Items.Add("")
            End If

            If j = 7 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("Juli----------------------")
                ListBox1.Items.Add("")
            End If

            If j = 8 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("August--------------------")
                ListBox1.Items.Add("")
            End If

            If j = 9 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("September-----------------")
                ListBox1.Items.Add("")
            End If

            If j = 10 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("Oktober------------------")
                ListBox1.Items.Add("")
            End If

            If j = 11 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("November-----------------")
                ListBox1.Items.Add("")
            End If

            If j = 12 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("Dezember-----------------")
                ListBox1.Items.Add("")
            End If

            For i = 1 To 31

                ' Len(adr) gives the fixed record length that Random mode needs to find record g.
                ' File number 1 is reused for every day, so it must be closed before the next
                ' open.
                FileOpen(1, "adressen.dat", OpenMode.Random, , , Len(adr))
                ' Finally closes file number 1 also after an error, so later opens can use it again.
                Try
                Dim g As Integer
                g = 1
                ' Record numbers start at 1. EOF turns true after the last record has been read,
                ' so an empty file adds no lines.
                Do While Not EOF(1)
                    FileGet(1, adr, g)
                    tagadr = Format(i, "00")
                    monatadr = Format(j, "00")

                    ' Example: geb "05.03.1970" gives "05" from positions 1–2 and "03" from
                    ' positions 4–5, so it matches only when i = 5 and j = 3. The "00" format pads
                    ' i and j so that day 5 compares as "05".
                    If Mid(adr.geb, 1, 2) = tagadr And Mid(adr.geb, 4, 2) = monatadr Then
                        ' The current year is used, so the weekday shown is the one in this year (29.02 may become 01.03).
                        dat = DateSerial(Year(Now), Mid(adr.geb, 4, 2), Mid(adr.geb, 1, 2))
                        ' Each line holds the computed date with its short weekday name, the
                        ' stored date text, the trimmed name fields and a label.
                        ListBox1.Items.Add(Format(dat, "dd.MM.yyyy ddd") & "   " & adr.geb & "   " & Trim(adr.na) & " " & Trim(adr.vona) & "  Geburtstag ")
                    End If

                    ' The same day and month test is used for ter1, labelled with grund1, and then
                    ' for ter2 with grund2.
                    If Mid(adr.ter1, 1, 2) = tagadr And Mid(adr.ter1, 4, 2) = monatadr Then
                        dat = DateSerial(Year(Now), Mid(adr.ter1, 4, 2), Mid(adr.ter1, 1, 2))
                        ListBox1.Items.Add(Format(dat, "dd.MM.yyyy ddd") & "   " & adr.ter1 & "   " & Trim(adr.na) & " " & Trim(adr.vona) & "  " & adr.grund1)
                    End If

                    If Mid(adr.ter2, 1, 2) = tagadr And Mid(adr.ter2, 4, 2) = monatadr Then
                        dat = DateSerial(Year(Now), Mid(adr.ter2, 4, 2), Mid(adr.ter2, 1, 2))
                        ListBox1.Items.Add(Format(dat, "dd.MM.yyyy ddd") & "   " & adr.ter2 & "   " & Trim(adr.na) & " " & Trim(adr.vona) & "  " & adr.grund2)
                    End If

                    g += 1
                Loop
                Finally
                    FileClose(1)
                End Try

            Next
        Next
        ' Sets the default cursor again once the scan has finished.
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim sPrinterName As String
        Dim sSaveDefaultPrinter As String
        Dim copies As Integer
        Dim i As Integer
        Dim vPrinter As Printer
        Dim seite As Integer = 1

        ' A new PrinterSettings starts out on the current default printer, so its name is saved
        ' before the default is changed.
        Dim ps As New System.Drawing.Printing.PrinterSettings
        sSaveDefaultPrinter = ps.PrinterName


        ' Cancelling leaves before the default printer is touched, so there is nothing to restore.
        If PrintDialog1.ShowDialog <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        sPrinterName = PrintDialog1.PrinterSettings.PrinterName
        copies = PrintDialog1.PrinterSettings.Copies
        ' The Printer object created below writes to the Windows default printer, so the chosen
        ' printer is made the default for this job.
        SetDefaultPrinter(sPrinterName)
        ' Finally puts the user's default printer back also when printing fails.
        Try
        vPrinter = New Printer

        vPrinter.FontName = "Courier new"
        vPrinter.Copies = copies
        vPrinter.ScaleMode = 6           ' 6 = mm   1 = twips   2 = Punkte 
        ' With millimetres as the unit, ScaleLeft -5 puts x = 0 five millimetres right of the left
        ' edge of the scale area.
        vPrinter.ScaleLeft = -5
        vPrinter.CurrentX = 0
        vPrinter.Print()

        vPrinter.FontSize = 10
        vPrinter.FontBold = True

        vPrinter.Print("Terminübersicht vom: " & Format(Now, "dd.MM.yyyy"))
        vPrinter.Print()

        vPrinter.FontSize = 8
        vPrinter.FontBold = False

        For i = 0 To ListBox1.Items.Count - 1
            vPrinter.Print(ListBox1.Items(i))

            ' Once the print position reaches 270 mm down, a new page starts with two blank lines,
            ' a page number and another blank line. The first page has no number, so numbering
            ' first shows "Seite: 2".
            If vPrinter.CurrentY >= 270 Then
                vPrinter.NewPage()
                vPrinter.Print()
                vPrinter.Print()
                seite += 1
                vPrinter.Print("Seite: " & seite)
                vPrinter.Print()
            End If
        Next i

        ' EndDoc sends the collected pages to the printer with the copy count taken from the
        ' dialog.
        vPrinter.EndDoc()
        Finally
            SetDefaultPrinter(sSaveDefaultPrinter)
        End Try
    End Sub

End Class
End Namespace
