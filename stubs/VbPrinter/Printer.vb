' Stand-in for the Printer class of the Visual Basic Power Packs (VB6 printer object), which is served
' neither by NuGet nor by Mono. Only what Termine (Form2) calls: text lines are collected page by page in
' the chosen scale and EndDoc prints them through System.Drawing.Printing on the default printer.
Imports System.Drawing.Printing

Namespace Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6

    ''' <summary>A piece of text placed on a page; position in millimetres from the page origin.</summary>
    Public Class PrintedText
        Public Property Text As String
        Public Property X As Single
        Public Property Y As Single
        Public Property FontName As String
        Public Property FontSize As Single
        Public Property FontBold As Boolean
    End Class

    Public Class Printer
        ''' <summary>
        ''' Where EndDoc sends the finished printer: to the default printer. A machine without a
        ''' printer cannot print, so a test puts a recorder of the pages here.
        ''' </summary>
        Public Shared Output As Action(Of Printer) = Sub(printer) printer.PrintPages()

        Private ReadOnly _pages As New List(Of List(Of PrintedText)) From {New List(Of PrintedText)}
        Private ReadOnly _printerName As String = New PrinterSettings().PrinterName
        Private _scaleMode As Integer = 1

        Public Property FontName As String = "Arial"
        Public Property FontSize As Single = 10
        Public Property FontBold As Boolean
        Public Property Copies As Integer = 1
        ''' <summary>Coordinate of the left edge; the print position of a new line is 0.</summary>
        Public Property ScaleLeft As Single
        Public Property CurrentX As Single
        Public Property CurrentY As Single

        ''' <summary>The pages printed so far.</summary>
        Public ReadOnly Property Pages As List(Of List(Of PrintedText))
            Get
                Return _pages
            End Get
        End Property

        ''' <summary>Unit of the coordinates: 1 twips, 2 points, 5 inches, 6 millimetres, 7 centimetres.</summary>
        Public Property ScaleMode As Integer
            Get
                Return _scaleMode
            End Get
            Set(value As Integer)
                Dim factor As Single = UnitsPerMillimetre(value) / UnitsPerMillimetre(_scaleMode)
                ScaleLeft *= factor
                CurrentX *= factor
                CurrentY *= factor
                _scaleMode = value
            End Set
        End Property

        Private Shared Function UnitsPerMillimetre(mode As Integer) As Single
            Select Case mode
                Case 1 : Return 1440 / 25.4F
                Case 2 : Return 72 / 25.4F
                Case 5 : Return 1 / 25.4F
                Case 6 : Return 1
                Case 7 : Return 0.1F
                Case Else : Throw New ArgumentOutOfRangeException(NameOf(ScaleMode), mode, "Nicht unterstützter ScaleMode")
            End Select
        End Function

        ''' <summary>Ends the line: the next one starts at the left of the scale, one line lower.</summary>
        Public Sub Print()
            CurrentY += LineHeight() * UnitsPerMillimetre(_scaleMode)
            CurrentX = 0
        End Sub

        ''' <summary>Prints the text at the current position and ends the line.</summary>
        Public Sub Print(text As Object)
            Dim units As Single = UnitsPerMillimetre(_scaleMode)
            _pages(_pages.Count - 1).Add(New PrintedText With {
                .Text = CStr(text),
                .X = (CurrentX - ScaleLeft) / units,
                .Y = CurrentY / units,
                .FontName = FontName,
                .FontSize = FontSize,
                .FontBold = FontBold})
            Print()
        End Sub

        Public Sub NewPage()
            _pages.Add(New List(Of PrintedText))
            CurrentX = 0
            CurrentY = 0
        End Sub

        ''' <summary>Sends the pages to the printer.</summary>
        Public Sub EndDoc()
            Output(Me)
        End Sub

        ''' <summary>Line height of the current font in millimetres.</summary>
        Private Function LineHeight() As Single
            Using font = CreateFont(FontName, FontSize, FontBold)
                Dim family = font.FontFamily
                Return font.SizeInPoints * family.GetLineSpacing(font.Style) / family.GetEmHeight(font.Style) * 25.4F / 72
            End Using
        End Function

        Private Shared Function CreateFont(name As String, size As Single, bold As Boolean) As Font
            Return New Font(name, size, If(bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point)
        End Function

        Private Sub PrintPages()
            Using document As New PrintDocument()
                document.DocumentName = "Termine"
                document.PrinterSettings.PrinterName = _printerName
                document.PrinterSettings.Copies = CShort(Copies)
                Dim page As Integer = 0
                AddHandler document.PrintPage,
                    Sub(sender, e)
                        e.Graphics.PageUnit = GraphicsUnit.Millimeter
                        ' Mono's printing Graphics draws each unit as a point whatever PageUnit says, but sizes fonts as
                        ' on a 96-dpi screen: scaled by 72/96, its unit is 1/96 inch and the letters have their size.
                        ' Mono keeps the Graphics from page to page, so the scale is set anew.
                        Dim unitsPerMm As Single = 1
                        If Type.GetType("Mono.Runtime") IsNot Nothing Then
                            e.Graphics.ResetTransform()
                            e.Graphics.ScaleTransform(72 / 96.0F, 72 / 96.0F)
                            unitsPerMm = 96 / 25.4F
                        End If
                        For Each item In _pages(page)
                            Using font = CreateFont(item.FontName, item.FontSize, item.FontBold)
                                e.Graphics.DrawString(item.Text, font, Brushes.Black, item.X * unitsPerMm, item.Y * unitsPerMm)
                            End Using
                        Next
                        page += 1
                        e.HasMorePages = page < _pages.Count
                    End Sub
                document.Print()
            End Using
        End Sub
    End Class
End Namespace
