''' <summary>
''' Fakes an older config by cutting the shipped style's fields after a given index. It then checks
''' that opening the style list pads the record back to 121 fields, fills defaults into the missing
''' ones, and leaves the edit form able to open.
''' </summary>
<Collection("site")>
Public Class UpgradeTests
    Inherits SiteTest

    Public Sub New(ByVal site As Site)
        MyBase.New(site)
    End Sub

    ' A config whose style ends at the given field, as an older version wrote it.
    Private Sub OlderConfig(ByVal lastField As Integer)
        Site.ResetConfig()
        Dim text = File.ReadAllText(Site.ConfigPath)
        Dim style = Site.Stored("Style")(0)
        Dim fields = Split(style, "|||").Take(lastField + 1).ToArray()
        fields(21) = "2"
        Site.ResetConfig(text.Replace(style, Join(fields, "|||")))
    End Sub

    <Fact>
    Public Sub AnOlderConfigIsPaddedToTheLastFieldThatIsRead()
        ' Cutting after field 70 leaves 71 fields. Loading the list must pad the record, so for
        ' example field 98 becomes 300.
        OlderConfig(70)
        Site.GetPage(Client, "style.aspx")
        Dim fields = Split(Site.Stored("Style")(0), "|||")
        Assert.Equal(121, fields.Length)
        Assert.Equal("{yyyy}{mm}/", fields(71))
        Assert.Equal("{page}", fields(73))
        Assert.Equal("300", fields(98))
        Assert.Equal("0", fields(120))
        Assert.Contains("name=d_name", Site.GetPage(Client, "style.aspx?action=styleset&id=1"))

        ' Cutting after field 104 keeps that field's shipped value, and the record is still padded
        ' to 121 fields with field 120 set to 0.
        OlderConfig(104)
        Site.GetPage(Client, "style.aspx")
        fields = Split(Site.Stored("Style")(0), "|||")
        Assert.Equal(121, fields.Length)
        Assert.Equal("", fields(104))
        Assert.Equal("0", fields(120))
    End Sub
End Class
