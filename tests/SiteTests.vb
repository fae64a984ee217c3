' Rules of the shared site classes that no page test reaches
Public Class SiteTests
    <Fact>
    Public Sub FormReadsTheIndexedRow()
        Dim posted As New Specialized.NameValueCollection From {{"key_count", "2"}, {"x2_LanguageID", "5"}, {"x_LanguageID", "9"}}
        ' With the default index, GetValue reads names as given, so "x_LanguageID" gives 9.
        Dim form As New AspNetMaker9_Travel_System_Centralized.cFormObj(posted)
        Assert.Equal("2", form.GetValue("key_count"))
        Assert.Equal("9", form.GetValue("x_LanguageID"))
        ' With Index set to 2, a lookup of "x_LanguageID" reads the posted "x2_LanguageID" value,
        ' and HasValue follows the same indexed name.
        form.Index = 2
        Assert.Equal("5", form.GetValue("x_LanguageID"))
        Assert.True(form.HasValue("x_LanguageID"))
        Assert.False(form.HasValue("x_zName"))
    End Sub

    <Fact>
    Public Sub MissingPhrasesAreEmpty()
        ' Even when constructed with Nothing, this object answers phrase lookups. An unknown
        ' phrase, menu id or field gives an empty string rather than an error.
        Dim lang As New AspNetMaker9_Travel_System_Centralized.cLanguage(Nothing)
        Assert.Equal("Add Blank Row", lang.Phrase("AddBlankRow"))
        Assert.Equal("", lang.Phrase("NoSuchPhrase"))
        Assert.Equal("Company", lang.MenuPhrase("48", "MenuText"))
        Assert.Equal("", lang.MenuPhrase("9999", "MenuText"))
        Assert.Equal("Language ID", lang.FieldPhrase("FlightCompanyDictionary", "LanguageID", "FldCaption"))
        Assert.Equal("", lang.FieldPhrase("FlightCompanyDictionary", "NoSuchField", "FldCaption"))
    End Sub
End Class
