''' <summary>
''' xUnit tests check three things. StringCipher round-trips non-ASCII text and returns empty for
''' input it cannot decrypt. The comparer orders titles ignoring case and sorts Nothing before any
''' string. The resource lookups return the expected help file name and 16-pixel icons.
''' </summary>
Public Class CryptographyTests
    <Fact>
    Public Sub EncryptThenDecryptGivesTheTextBack()
        Dim secret As String = Cryptography.StringCipher.Encrypt("Heslo čř 123")
        Assert.NotEqual("Heslo čř 123", secret)
        Assert.Equal("Heslo čř 123", Cryptography.StringCipher.Decrypt(secret))
    End Sub

    <Fact>
    Public Sub DecryptOfTextNotMadeByEncryptIsEmpty()
        ' This text is not valid Base64, so Decrypt's catch returns an empty string.
        Assert.Equal(String.Empty, Cryptography.StringCipher.Decrypt("not a cipher text"))
    End Sub
End Class

Public Class ComparerTests
    ''' <summary>
    ''' GetCompareInfo("") gives the invariant culture, so the expected ordering does not depend on
    ''' the test machine's culture.
    ''' </summary>
    Private ReadOnly comparer As New AppHelpers.CaseInsensitiveComparer(CompareInfo.GetCompareInfo(""), CompareOptions.IgnoreCase)

    <Fact>
    Public Sub OrdersTitlesIgnoringCase()
        Assert.Equal(0, comparer.Compare("Notepad", "NOTEPAD"))
        Assert.True(comparer.Compare("apple", "Banana") < 0)
        Assert.True(comparer.Compare("Banana", "apple") > 0)
    End Sub

    <Fact>
    Public Sub PutsNothingFirst()
        Assert.Equal(0, comparer.Compare(Nothing, Nothing))
        Assert.True(comparer.Compare(Nothing, "a") < 0)
        Assert.True(comparer.Compare("a", Nothing) > 0)
    End Sub
End Class

Public Class ResourceTests
    <Fact>
    Public Sub LooksUpTheIconStringAndBitmaps()
        Assert.Equal(16, Resources.GetAppIcon().Width)
        Assert.Equal("AFormFiller-boss.chm", Resources.GetApplicationSettingsHelpFile())
        Assert.Equal(16, Resources.GetBossApplicationIcon().Width)
        Assert.Equal(16, Resources.GetBossIcon().Height)
    End Sub
End Class
