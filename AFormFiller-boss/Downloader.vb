Namespace AFormFiller_boss
    Friend Class Downloader
        ' Downloads <name>.exe of the product args(0) from the update server into the temp folder.
        Public Sub DownloadUpdate(ByVal callback As StatusCallback, ByVal args As Object())
            Dim name As String = CStr(args(0))
            Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), name & ".exe")
            Try
                Using w As New System.Net.WebClient()
                    w.DownloadFile("http://w3estuff.temp.as2.cloud.com/Versions/" & name & "/" & name & ".exe", file)
                End Using
                callback(file)
            Catch ex As Exception
                callback(ex.Message)
            End Try
        End Sub
    End Class
End Namespace
