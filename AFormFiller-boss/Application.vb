Namespace AFormFiller_boss
    ''' <summary>
    ''' Starts the WPF program: Main builds the application, makes it end when its main window
    ''' closes, gets the boss window from GetWindows and runs it. Once that window has rendered its
    ''' content, the handler reads the stored "LastTimeCheck" record into NextUpdateCheck and only
    ''' then calls CheckForUpdates, so the check sees the stored schedule.
    ''' </summary>
    Friend Class Application
        Inherits System.Windows.Application

        Friend ReadOnly Info As New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(Application).Assembly)
        Public ReadOnly Downloader As New Downloader()

        <STAThread()>
        Public Shared Sub Main()
            Dim app As New Application()
            ' AppHelpers.WindowManager is a second, hidden WindowBoss: closing the main window ends the program.
            app.ShutdownMode = System.Windows.ShutdownMode.OnMainWindowClose
            Dim window As WindowBoss = GetWindows().GetBossWindow()
            AddHandler window.ContentRendered, AddressOf app.OnBossWindowShown
            app.Run(window)
        End Sub

        Private Sub OnBossWindowShown(ByVal sender As Object, ByVal e As EventArgs)
            ReadScheduleRecord("LastTimeCheck", NextUpdateCheck)
            CheckForUpdates(Me, False, True)
        End Sub
    End Class
End Namespace
