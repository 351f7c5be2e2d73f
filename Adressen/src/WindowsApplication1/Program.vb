' Start of Termine: shows Form2, the list of birthdays and reminders from adressen.dat.
Namespace WindowsApplication1
    Module Program
        <STAThread>
        Sub Main()
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            Application.Run(New Form2())
        End Sub
    End Module
End Namespace
