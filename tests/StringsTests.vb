''' <summary>
''' Checks the language choice and the fallback for missing keys.
''' </summary>
Public Class StringsTests

    <Fact>
    Public Sub Init_ChoosesItalianOnlyUnderAnItalianUICulture()
        Try
            CultureInfo.CurrentUICulture = New CultureInfo("it-IT")
            Strings.Init()
            Assert.Equal("Aggiungi", Strings.GetString("BatchBtnAdd"))

            CultureInfo.CurrentUICulture = New CultureInfo("de-DE")
            Strings.Init()
            Assert.Equal("Add", Strings.GetString("BatchBtnAdd"))
        Finally
            InitEnglish()
        End Try
    End Sub

    <Fact>
    Public Sub GetString_ReturnsAnUnknownKeyAsItIs()
        InitEnglish()
        ' A missing key comes back unchanged.
        Assert.Equal("NoSuchKey", Strings.GetString("NoSuchKey"))
    End Sub

End Class
