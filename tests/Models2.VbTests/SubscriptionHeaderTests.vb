Imports System.Collections.Specialized
Imports SubscriptionModels

Public Class SubscriptionHeaderTests
    <Fact>
    Public Sub AdHocOptionFromMetadataHeaderTakesTheLastMatchingEntry()
        ' The AdHocOptions value is a pipe-separated list of Name=Value pairs, where
        ' MaxParticipants appears twice and Url's own value contains an equals sign.
        Dim metadata As New NameValueCollection From {
            {"SubscriptionKey", "S-1"},
            {"Tag", Common.MetaDataWhenValueIsNothing},
            {"AdHocOptions", "MaxParticipants=250|PushContentToParticipants=True|Url=a=b|MaxParticipants=300"}}
        Dim header As New SubscriptionHeader(metadata)

        ' The later pair overrides the earlier one, so 300 wins over 250, and Url keeps everything
        ' after its first equals sign.
        Assert.Equal("300", header.GetAdHocOptionsValue("MaxParticipants"))
        Assert.Equal("a=b", header.GetAdHocOptionsValue("Url"))
        ' An option that isn't listed comes back as an empty string, not Nothing.
        Assert.Equal(String.Empty, header.GetAdHocOptionsValue("MaxAnswersPerSlide"))
        Assert.Equal(String.Empty, header.Tag)
    End Sub
End Class
