' The address record of adressen.dat, a random-access file of fixed-length records read with
' FileOpen/FileGet (one byte per character). Dates are text "dd.MM.yyyy"; an empty date is blank.
Namespace WindowsApplication1
    Module Adressdaten
        Structure Adressdatensatz
            ''' <summary>Nachname</summary>
            <VBFixedString(30)> Public na As String
            ''' <summary>Vorname</summary>
            <VBFixedString(30)> Public vona As String
            ''' <summary>Geburtsdatum</summary>
            <VBFixedString(10)> Public geb As String
            ''' <summary>Erster Termin und sein Grund</summary>
            <VBFixedString(10)> Public ter1 As String
            <VBFixedString(40)> Public grund1 As String
            ''' <summary>Zweiter Termin und sein Grund</summary>
            <VBFixedString(10)> Public ter2 As String
            <VBFixedString(40)> Public grund2 As String
        End Structure

        ''' <summary>The record last read from adressen.dat.</summary>
        Public adr As Adressdatensatz
    End Module
End Namespace
