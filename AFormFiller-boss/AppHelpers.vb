Imports System.Data.OleDb
Imports System.Globalization
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows

''' <summary>
''' Shared program state plus helpers for reading other windows, storing schedule dates in a Jet
''' database, checking for updates and managing a startup shortcut. CheckForUpdates stores the next
''' check date through WriteScheduleRecord, which like the other database helpers opens a fresh
''' connection from BuildConnectionString on every call. It then asks IsUpdateAvailable, which
''' compares versions through ParseVersion, and can hand OnUpdateDownloaded to the owner's
''' downloader as the callback. GetChildWindowText collects child handles through GetChildWindows,
''' which passes a pinned list to EnumChildProc, and reads each matching control through
''' GetWindowTextSafe. The module fields, NextUpdateCheck among them, are shared by every caller
''' with no locking.
''' </summary>
Friend Module AppHelpers
#Region "vars"
    Friend LastRecord As WindowRecord

    Friend FirstRunDate, LastRunDate, LastUpdateCheck, NextUpdateCheck As Date

    Friend DefaultState As DefaultMode = DefaultMode.Normal
    ''' <summary>
    ''' The date and time patterns are read once, when the module first initialises, so a later
    ''' change of the current culture does not reach them.
    ''' </summary>
    Friend ShortDateFormat As String = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
    Friend LongTimeFormat As String = CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern
    Friend WindowManager As AFormFiller_boss.WindowBoss = New AFormFiller_boss.WindowBoss()
    Friend PendingCount As Integer = 0

    Friend SearchText As String = String.Empty
    Friend ResultText As String = String.Empty
    Friend WindowFound As Boolean = False
    Friend UpdateChecked As Boolean = False

    Friend IsRunning As Boolean = False
    Friend IsLoaded As Boolean = False

    ''' <summary>
    ''' GetCompareInfo("") gives the invariant culture's rules, so titles compare the same way
    ''' whatever the user's locale is.
    ''' </summary>
    Friend TitleComparer As CaseInsensitiveComparer = New CaseInsensitiveComparer(CompareInfo.GetCompareInfo(""), CompareOptions.IgnoreCase)

#End Region

#Region "API"
    <DllImport("user32.dll", EntryPoint:="FindWindow")>
    Friend Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    Private Declare Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As UInteger) As Boolean

    <DllImport("user32.dll", EntryPoint:="EnumChildWindows")>
    Private Function EnumChildWindows(ByVal hWndParent As IntPtr, ByVal lpEnumFunc As ChildWindowCallback, ByVal lParam As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", EntryPoint:="GetClassName", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Function GetClassName(ByVal hWnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="GetWindowTextLength", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Function GetWindowTextLength(ByVal hWnd As IntPtr) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="GetWindowText", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Function GetWindowText(ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As IntPtr, ByRef lParam As StringBuilder) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Function ApiSendMessage(ByVal hWnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="FindWindowEx", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Function FindWindowEx(ByVal hWndParent As IntPtr, ByVal hWndChildAfter As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As String) As IntPtr
    End Function

    <DllImport("kernel32.dll", EntryPoint:="SetProcessWorkingSetSize")>
    Private Function SetProcessWorkingSetSize(ByVal hProcess As IntPtr, ByVal dwMinimumWorkingSetSize As IntPtr, ByVal dwMaximumWorkingSetSize As IntPtr) As IntPtr
    End Function
#End Region

#Region "FUNCTIONS"

    Friend Sub SetTopmost(ByVal hWnd As IntPtr, ByVal topmost As Boolean)
        ' flags: SWP_NOMOVE Or SWP_NOSIZE
        If topmost Then
            ' Handles -1 and -2 are the Win32 HWND_TOPMOST and HWND_NOTOPMOST values: the first
            ' pins the window above non-topmost windows and the second drops it back among them.
            SetWindowPos(hWnd, New IntPtr(-1), 0, 0, 0, 0, 3)
        Else
            SetWindowPos(hWnd, New IntPtr(-2), 0, 0, 0, 0, 3)
        End If
    End Sub

#Region "SQL"

    <DebuggerStepThrough()> _
    Friend Function ExecuteSql(ByVal sql As String, ByVal quiet As Boolean) As Boolean
        Dim adoCmd As OleDbCommand = Nothing
        Dim adoCon As OleDbConnection = Nothing
        Dim succeeded As Boolean = True
        Try
            ' Each call builds and opens its own connection, and the Finally block disposes it
            ' whether or not Open or the query failed.
            adoCon = New OleDbConnection(BuildConnectionString())
            adoCmd = New OleDbCommand(sql, adoCon)
            adoCon.Open() ' open db
            adoCmd.ExecuteNonQuery() ' spuštění
            adoCon.Close() ' close db
        Catch ex As Exception
            ' Any failure, whether a bad path, a bad password or bad SQL, is turned into a False
            ' result. The exception itself is not kept.
            succeeded = False
        Finally
            If adoCmd IsNot Nothing Then adoCmd.Dispose()
            If adoCon IsNot Nothing Then adoCon.Dispose()
            adoCon = Nothing
            adoCmd = Nothing
        End Try
        Return succeeded
    End Function

    <DebuggerStepThrough()> _
    Friend Function BuildConnectionString() As String
        Dim databaseFile, connectionString As String
        Dim password As String = "YOUR_DB_PASSWORD"
        ' The database is an .mdb file in a fixed subfolder of the user's roaming application data
        ' folder. The Jet 4.0 OLE DB provider is 32-bit only, so the process must run as 32-bit to
        ' open it.
        databaseFile = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MELTAVIA\BackupDB.mdb"
        connectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databaseFile & ";"
        ' With an empty password the password clause is left out and Persist Security Info=False
        ' is added instead.
        If password.Length = 0 Then
            connectionString &= "Persist Security Info=False"
        Else
            connectionString &= "Jet OLEDB:Database Password=" & password & ";"
        End If
        password = Nothing
        Return connectionString
    End Function

#End Region

    Friend Sub CheckForUpdates(ByVal owner As Object, ByVal force As Boolean, ByVal silent As Boolean)
        ' Unless forced, the check runs only once Today has reached NextUpdateCheck, so a date
        ' later than today skips it entirely.
        If Not force Then
            If Date.Compare(Today, NextUpdateCheck) < 0 Then Exit Sub
        End If
        ' The next check date is written before the network call, so a failed or refused check
        ' still pushes the schedule forward. Setting 2 gives a week, 3 two weeks, 4 a month and
        ' any other value a day, so running on the 10th with setting 3 stores the 24th.
        Select Case My.Settings.CheckForUpdateFrequency
            Case 2
                WriteScheduleRecord("LastTimeCheck", Today.AddDays(7))
            Case 3
                WriteScheduleRecord("LastTimeCheck", Today.AddDays(14))
            Case 4
                WriteScheduleRecord("LastTimeCheck", Today.AddMonths(1))
            Case Else
                WriteScheduleRecord("LastTimeCheck", Today.AddDays(1))
        End Select
        Dim updateAvailable As Boolean
        Try
            ' IsUpdateAvailable throws on network errors and on a version string that cannot be
            ' parsed. Both end here, with a warning unless silent.
            updateAvailable = IsUpdateAvailable()
        Catch ex As Exception
            If Not silent Then MessageBox.Show("Could not check for a new version of BOSS: " & ex.Message, "Update", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK, MessageBoxOptions.None)
            Exit Sub
        End Try
        If updateAvailable Then
            Dim answer As MessageBoxResult = MessageBox.Show("New version of BOSS is vailable, do you want to download it now?", "Update", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes, MessageBoxOptions.None)
            If answer = MessageBoxResult.Yes Then
                ' The owner is late-bound, so it must expose a Downloader object with a
                ' DownloadUpdate method taking a StatusCallback and an argument array. Otherwise
                ' this line fails at run time.
                owner.Downloader.DownloadUpdate(New StatusCallback(AddressOf OnUpdateDownloaded), New Object() {"AFormFiller-boss"})
            End If
        Else
            If silent Then Exit Sub
            MessageBox.Show("Version of BOSS is up to date", "Not new version", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Friend Function IsUpdateAvailable() As Boolean
        Dim version As String
        Dim w As WebClient
        Dim updateAvailable As Boolean = False

        version = GetApplication().Info.Version.ToString
        w = New WebClient()
        Dim urlAddress As String = "http://w3estuff.temp.as2.cloud.com/Versions/AFormFiller-boss/Version.txt"
        Dim response As String = w.DownloadString(urlAddress)
        w.Dispose()
        ' Only the first line of the downloaded file counts, trimmed of spaces. Any later lines
        ' are ignored.
        Dim lines As String() = Split(response, vbNewLine)
        Dim newversion As String = lines(0).Trim
        updateAvailable = ParseVersion(newversion) > ParseVersion(version)
        lines = Nothing
        Return updateAvailable
    End Function

    ' Reads a dotted version, so that versions compare by their numbers part by part: 1.10.0.0 comes after 1.9.0.0.
    Friend Function ParseVersion(ByVal value As String) As Version
        Return New Version(value)
    End Function

    Friend Sub OnUpdateDownloaded(ByVal message As String)
        MessageBox.Show(message, "Update", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.None)
    End Sub

    <DebuggerStepThrough()> _
    Friend Sub ReadScheduleRecord(ByVal name As String, ByRef value As Date)
        Dim adoCon As OleDbConnection = Nothing
        Dim adoCmd As OleDbCommand = Nothing
        ' OleDb binds "?" placeholders by position, not by name, so the parameter order below must
        ' follow the placeholders.
        Dim strSql As String = "SELECT [ValDate] FROM [Values] WHERE [Name] = ?"
        Try
            adoCon = New OleDbConnection(BuildConnectionString())

            adoCon.Open()
            adoCmd = New OleDbCommand(strSql, adoCon)
            adoCmd.Parameters.Add("Name", OleDbType.VarWChar).Value = name
            Dim result As Object = adoCmd.ExecuteScalar()
            ' The ByRef value stays unchanged when the row is missing, when ValDate is NULL or
            ' when any error occurs. Callers should preset it to a sensible default.
            If result IsNot Nothing AndAlso Not IsDBNull(result) Then value = CDate(result)
        Catch ex As Exception
        Finally
            If adoCmd IsNot Nothing Then adoCmd.Dispose()
            If adoCon IsNot Nothing Then adoCon.Dispose()
        End Try
    End Sub

    <DebuggerStepThrough()> _
    Friend Sub WriteScheduleRecord(ByVal name As String, ByVal value As Date)
        Dim adoCon As OleDbConnection = Nothing
        Dim adoCmd As OleDbCommand = Nothing
        ' This only updates an existing row. If no row has this Name, nothing is written and no
        ' error is reported.
        Dim strSql As String = "UPDATE [Values] SET [ValDate] = ? WHERE [Name] = ?"
        Try
            adoCon = New OleDbConnection(BuildConnectionString())

            adoCon.Open()
            adoCmd = New OleDbCommand(strSql, adoCon)
            With adoCmd
                ' ValDate is added before Name because the positional "?" placeholders appear in
                ' that order in the statement.
                .Parameters.Add("ValDate", OleDbType.DBDate).Value = value
                .Parameters.Add("Name", OleDbType.VarWChar).Value = name
            End With
            adoCmd.ExecuteNonQuery()
            adoCon.Close()
            adoCmd.Dispose()

            adoCon = Nothing
        Catch ex As Exception
            ' Unlike ReadScheduleRecord, a failure here is shown to the user rather than passed
            ' over in silence.
            MessageBox.Show(ex.Message, "SQL Error", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK, MessageBoxOptions.None)
        Finally
            If adoCmd IsNot Nothing Then adoCmd.Dispose()
            If adoCon IsNot Nothing Then adoCon.Dispose()
        End Try
    End Sub

    Friend Sub CreateStartupShortcut(ByVal action As String, ByVal programName As String)
        Dim workingDirectory As String
        Dim startupfolder As String
        Dim shortcutname As String
        Try
            ' An empty program name does nothing. Any COM or file error below, such as deleting a
            ' shortcut that does not exist, is swallowed by the empty Catch.
            If programName.Length = 0 Then Exit Sub
            Dim objShell As Object = CreateObject("WScript.Shell")

            startupfolder = Environment.GetFolderPath(Environment.SpecialFolder.Startup)
            shortcutname = "\" & programName

            ' The two action tokens choose between creating and deleting the shortcut. Any other
            ' action string does nothing.
            If action = "%setupexe%" Then
                workingDirectory = Environment.CurrentDirectory
                Dim shortcut As Object = objShell.CreateShortcut(startupfolder & shortcutname & ".lnk")
                ' The shortcut targets programName.exe in the current directory, so it is right
                ' only when the process was started from the program's own folder.
                shortcut.TargetPath = workingDirectory & shortcutname & ".exe"
                shortcut.WorkingDirectory = workingDirectory
                shortcut.Save()
                shortcut = Nothing
            ElseIf action = "%unsetup%" Then
                Dim fileSystem As Object = CreateObject("Scripting.FileSystemObject")
                fileSystem.DeleteFile(startupfolder & shortcutname & ".lnk")
            End If

        Catch ex As Exception

        End Try
    End Sub

    ' Used to enumerate the children of a window
    Private Function EnumChildProc(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean
        ' The list travels through lParam as a GCHandle, because EnumChildWindows passes only an
        ' IntPtr back to the callback.
        Dim list As List(Of IntPtr) = DirectCast(GCHandle.FromIntPtr(lParam).Target, List(Of IntPtr))
        If list Is Nothing Then Throw New Exception("GC Handle Error")
        list.Add(hWnd)
        ' Returning True asks Windows to keep enumerating. EnumChildWindows visits every
        ' descendant, including grandchildren, not only direct children.
        Return True
    End Function

    Public Function GetChildWindows(ByVal parent As System.IntPtr) As IntPtr()

        Dim children As New List(Of IntPtr)
        ' The handle keeps the list reachable and turns it into an IntPtr for lParam. It is freed
        ' in Finally even when the enumeration throws.
        Dim childrenHandle As GCHandle = GCHandle.Alloc(children)
        Try
            EnumChildWindows(parent, AddressOf EnumChildProc, GCHandle.ToIntPtr(childrenHandle))
        Finally
            If childrenHandle.IsAllocated Then
                childrenHandle.Free()
            End If
        End Try
        Return children.ToArray
    End Function

    Friend Sub GetChildWindowText(ByVal parent As System.IntPtr, ByRef text As String, ByRef hash As Int32)
        ' Outputs are reset first, so a window with no matching text yields an empty string and a
        ' hash of 0.
        hash = 0
        text = String.Empty
        Dim sb As New StringBuilder(String.Empty, 256)
        Dim WinList() As System.IntPtr
        Dim sbAllTexts As New StringBuilder(String.Empty)
        WinList = GetChildWindows(parent)
        If WinList.Length > 0 Then
            Dim foundText As Boolean = False
            For Each item As IntPtr In WinList
                ' One 256-character buffer is reused, and GetClassName overwrites its contents for
                ' each child.
                GetClassName(item, sb, 256)
                Dim class_upper As String = UCase(sb.ToString)
                ' Only controls whose class name contains one of these fragments, matched without
                ' regard to case by upper-casing first, are read. All other children are skipped.
                If Not (class_upper.Contains("WINDOW.UI.CL") OrElse _
                        class_upper.Contains("HWNDWRAPPER") OrElse _
                        class_upper.Contains("AWT-EVENTQUEUE")) Then Continue For
                Dim child As String = GetWindowTextSafe(item)
                If child IsNot Nothing Then
                    foundText = True
                    ' Each text is followed by a newline, so children reading "A" and "B" give "A"
                    ' & vbNewLine & "B" & vbNewLine.
                    sbAllTexts.Append(child & vbNewLine)
                End If
            Next
            If foundText Then
                text = sbAllTexts.ToString
                ' The hash lets callers spot changed text cheaply. String.GetHashCode is not
                ' guaranteed to be stable across processes, so compare hashes only within one run.
                hash = text.GetHashCode
            End If
        End If
    End Sub

    Public Function GetWindowTextSafe(ByVal hWnd As IntPtr) As String
        ' Zero or negative handle values give Nothing without calling Windows.
        If hWnd.ToInt32 <= 0 Then Return Nothing
        Dim textLen As Int32 = GetWindowTextLength(hWnd)

        If textLen = 0 Then Return Nothing
        ' One extra character of capacity leaves room for the terminating null that GetWindowText
        ' writes.
        Dim sb As New StringBuilder(String.Empty, textLen + 1)
        GetWindowText(hWnd, sb, sb.Capacity)
        Return sb.ToString()
    End Function

#Region "Classes within Functions"
    Friend NotInheritable Class CaseInsensitiveComparer
        Implements IComparer
        Private comparer As CompareInfo
        Private options As CompareOptions = CompareOptions.IgnoreCase

        Public Sub New(ByVal compareInfo As CompareInfo, ByVal compareOptions As CompareOptions)
            comparer = compareInfo
            options = compareOptions
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

            ' Identical values return 0 before any conversion. Nothing then sorts before any other
            ' value.
            If x = y Then Return 0
            If x Is Nothing Then Return -1
            If y Is Nothing Then Return 1

            Dim xText As String = CStr(x)
            Dim yText As String = CStr(y)

            If xText IsNot Nothing AndAlso yText IsNot Nothing Then
                ' Case folding and cultural rules come from the CompareInfo and options given to
                ' the constructor, not from the default IgnoreCase on the field.
                Return comparer.Compare(xText, yText, options)
            Else
                Throw New ArgumentException("Invalid argument.")
            End If
        End Function
    End Class

    Friend Enum DefaultMode
        Normal = 5
    End Enum

    Public Delegate Sub StatusCallback(ByVal message As String)

    ''' <summary>
    ''' The signature matches the EnumChildWindows callback: the handle of each child, plus the
    ''' lParam given to the enumeration.
    ''' </summary>
    Public Delegate Function ChildWindowCallback(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean

    Friend Structure WindowRecord
        Friend Timestamp As Long
        Friend Major As Integer
        Friend Minor As Integer
        Friend Build As Integer
        Friend Name As String
        Friend Path As String
        Friend Status As Integer
        Friend Message As String
        Friend Priority As Integer
    End Structure
#End Region

#End Region

End Module
