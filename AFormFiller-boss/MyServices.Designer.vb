<Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module MyServices

    Private s_Computer As New Global.My.MyProject.ThreadSafeObjectProvider(Of Microsoft.VisualBasic.Devices.Computer)
    Private s_User As New Global.My.MyProject.ThreadSafeObjectProvider(Of Microsoft.VisualBasic.ApplicationServices.User)
    Private s_Windows As New Global.My.MyProject.ThreadSafeObjectProvider(Of MyWindows)
    Private s_Log As New Global.My.MyProject.ThreadSafeObjectProvider(Of Microsoft.VisualBasic.Logging.Log)

    Friend Function GetApplication() As AFormFiller_boss.Application
        Return CType(Global.System.Windows.Application.Current, AFormFiller_boss.Application)
    End Function

    Friend Function GetComputer() As Microsoft.VisualBasic.Devices.Computer
        Return s_Computer.GetInstance()
    End Function

    Friend Function GetUser() As Microsoft.VisualBasic.ApplicationServices.User
        Return s_User.GetInstance()
    End Function

    Friend Function GetLog() As Microsoft.VisualBasic.Logging.Log
        Return s_Log.GetInstance()
    End Function

    <Global.System.Diagnostics.DebuggerHidden()>  _
    Friend Function GetWindows() As MyWindows
        Return s_Windows.GetInstance()
    End Function

    <Global.Microsoft.VisualBasic.MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Friend NotInheritable Class MyWindows

        Public AboutWindow As AFormFiller_boss.WindowAbout
        Public AddChangeWindow As AFormFiller_boss.WindowAddChange
        Public BossWindow As AFormFiller_boss.WindowBoss
        Public ChangePasswordWindow As AFormFiller_boss.WindowChangePassword
        Public NewPasswordWindow As AFormFiller_boss.WindowNewPassword
        Public OptionsWindow As AFormFiller_boss.WindowOptions
        Public PromptForPasswordWindow As AFormFiller_boss.WindowPromptForPassword

        <Global.System.ThreadStatic()>  _
        Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable

        Public Function GetAboutWindow() As AFormFiller_boss.WindowAbout
            AboutWindow = Create__Instance__(Of AFormFiller_boss.WindowAbout)(AboutWindow)
            Return AboutWindow
        End Function

        Public Function GetAddChangeWindow() As AFormFiller_boss.WindowAddChange
            AddChangeWindow = Create__Instance__(Of AFormFiller_boss.WindowAddChange)(AddChangeWindow)
            Return AddChangeWindow
        End Function

        Public Function GetBossWindow() As AFormFiller_boss.WindowBoss
            BossWindow = Create__Instance__(Of AFormFiller_boss.WindowBoss)(BossWindow)
            Return BossWindow
        End Function

        Public Function GetChangePasswordWindow() As AFormFiller_boss.WindowChangePassword
            ChangePasswordWindow = Create__Instance__(Of AFormFiller_boss.WindowChangePassword)(ChangePasswordWindow)
            Return ChangePasswordWindow
        End Function

        Public Function GetNewPasswordWindow() As AFormFiller_boss.WindowNewPassword
            NewPasswordWindow = Create__Instance__(Of AFormFiller_boss.WindowNewPassword)(NewPasswordWindow)
            Return NewPasswordWindow
        End Function

        Public Function GetOptionsWindow() As AFormFiller_boss.WindowOptions
            OptionsWindow = Create__Instance__(Of AFormFiller_boss.WindowOptions)(OptionsWindow)
            Return OptionsWindow
        End Function

        Public Function GetPromptForPasswordWindow() As AFormFiller_boss.WindowPromptForPassword
            PromptForPasswordWindow = Create__Instance__(Of AFormFiller_boss.WindowPromptForPassword)(PromptForPasswordWindow)
            Return PromptForPasswordWindow
        End Function

        Public Sub SetAboutWindow(ByVal value As AFormFiller_boss.WindowAbout)
            If value Is AboutWindow Then Return
            If value IsNot Nothing Then Throw New Global.System.ArgumentException("The window can only be set to Nothing.")
            Dispose__Instance__(Of AFormFiller_boss.WindowAbout)(AboutWindow)
        End Sub

        Public Sub SetAddChangeWindow(ByVal value As AFormFiller_boss.WindowAddChange)
            If value Is AddChangeWindow Then Return
            If value IsNot Nothing Then Throw New Global.System.ArgumentException("The window can only be set to Nothing.")
            Dispose__Instance__(Of AFormFiller_boss.WindowAddChange)(AddChangeWindow)
        End Sub

        Public Sub SetBossWindow(ByVal value As AFormFiller_boss.WindowBoss)
            If value Is BossWindow Then Return
            If value IsNot Nothing Then Throw New Global.System.ArgumentException("The window can only be set to Nothing.")
            Dispose__Instance__(Of AFormFiller_boss.WindowBoss)(BossWindow)
        End Sub

        Public Sub SetChangePasswordWindow(ByVal value As AFormFiller_boss.WindowChangePassword)
            If value Is ChangePasswordWindow Then Return
            If value IsNot Nothing Then Throw New Global.System.ArgumentException("The window can only be set to Nothing.")
            Dispose__Instance__(Of AFormFiller_boss.WindowChangePassword)(ChangePasswordWindow)
        End Sub

        Public Sub SetNewPasswordWindow(ByVal value As AFormFiller_boss.WindowNewPassword)
            If value Is NewPasswordWindow Then Return
            If value IsNot Nothing Then Throw New Global.System.ArgumentException("The window can only be set to Nothing.")
            Dispose__Instance__(Of AFormFiller_boss.WindowNewPassword)(NewPasswordWindow)
        End Sub

        Public Sub SetOptionsWindow(ByVal value As AFormFiller_boss.WindowOptions)
            If value Is OptionsWindow Then Return
            If value IsNot Nothing Then Throw New Global.System.ArgumentException("The window can only be set to Nothing.")
            Dispose__Instance__(Of AFormFiller_boss.WindowOptions)(OptionsWindow)
        End Sub

        Public Sub SetPromptForPasswordWindow(ByVal value As AFormFiller_boss.WindowPromptForPassword)
            If value Is PromptForPasswordWindow Then Return
            If value IsNot Nothing Then Throw New Global.System.ArgumentException("The window can only be set to Nothing.")
            Dispose__Instance__(Of AFormFiller_boss.WindowPromptForPassword)(PromptForPasswordWindow)
        End Sub

        <Global.System.Diagnostics.DebuggerHidden()>  _
        Private Shared Function Create__Instance__(Of T As {Global.System.Windows.Window, New})(ByVal instance As T) As T
            If instance Is Nothing Then
                If s_WindowBeingCreated IsNot Nothing Then
                    If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                        Throw New Global.System.InvalidOperationException("The window is already being created.")
                    End If
                Else
                    s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                End If
                s_WindowBeingCreated.Add(GetType(T), Nothing)
                Try
                    Return New T()
                Finally
                    s_WindowBeingCreated.Remove(GetType(T))
                End Try
            End If
            Return instance
        End Function

        <Global.System.Diagnostics.DebuggerHidden()>  _
        Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
            instance = Nothing
        End Sub

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
        Public Overrides Function Equals(ByVal o As Object) As Boolean
            Return MyBase.Equals(o)
        End Function

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
        Public Overrides Function GetHashCode() As Integer
            Return MyBase.GetHashCode()
        End Function

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
        Friend Function GetWindowsType() As Global.System.Type
            Return GetType(MyWindows)
        End Function

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
        Public Overrides Function ToString() As String
            Return MyBase.ToString()
        End Function
    End Class
End Module
