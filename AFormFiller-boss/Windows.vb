Namespace AFormFiller_boss
    ''' <summary>
    ''' Declares the program's WPF window types, each deriving from System.Windows.Window with no
    ''' members of its own here. Application runs WindowBoss as its main window.
    ''' </summary>
    Friend Class WindowBoss
        Inherits System.Windows.Window
    End Class

    Friend Class WindowAbout
        Inherits System.Windows.Window
    End Class

    Friend Class WindowAddChange
        Inherits System.Windows.Window
    End Class

    Friend Class WindowChangePassword
        Inherits System.Windows.Window
    End Class

    Friend Class WindowNewPassword
        Inherits System.Windows.Window
    End Class

    Friend Class WindowOptions
        Inherits System.Windows.Window
    End Class

    Friend Class WindowPromptForPassword
        Inherits System.Windows.Window
    End Class
End Namespace
