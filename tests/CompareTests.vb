Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' The jobs through the running site: a result beside its probe (one result, the row of a
''' probe's results, the combined results), the face compare, the chart and the linked images. The
''' case is the seeded "Comparison case" of ADMIN (db/parts/compare.seed.sql): a copy of SMITH JOHN's
''' face as probe, its results SMITH JOHN, HALL PETER, JONES MARY; a second probe, a copy of HALL PETER's
''' face, with HALL PETER as its result.
''' </summary>
Public Class CompareTests

    ''' <summary>
    ''' These ids are the seeded case, its two probes and their images, the result faces, one
    ''' result's record and the D_ID passed with that record. The pages take them bare in query
    ''' strings, while Print's redirect in the first test carries them in braces.
    ''' </summary>
    Private Const CaseId As String = "00000000-0000-0000-0070-000000000001"
    Private Const ProbeId As String = "00000000-0000-0000-0072-000000000001"
    Private Const ProbeImage As String = "00000000-0000-0000-0071-000000000001"
    Private Const Probe2Id As String = "00000000-0000-0000-0072-000000000002"
    Private Const Probe2Image As String = "00000000-0000-0000-0071-000000000002"
    Private Const FaceJohn As String = "00000000-0000-0000-0006-000000000001"
    Private Const FacePeter As String = "00000000-0000-0000-0006-000000000701"
    Private Const FacePeter2 As String = "00000000-0000-0000-0006-000000000702"
    Private Const RecordPeter As String = "00000000-0000-0000-0005-000000000701"
    Private Const Mugshots As String = "00000000-0000-0000-0002-000000000001"

    ''' <summary>The face-match results of the probe, as Results.aspx links them.</summary>
    Private Const RowUrl As String = "SideBySideRow.aspx?SS_ID=" & CaseId & "&DF_ID=&FP_ID=" & ProbeId & "&ResultType=1"

    ''' <summary>Logs on as ADMIN and opens the case, as Sessions.aspx does.</summary>
    Private Shared Sub OpenCase(ByVal Client As SiteClient)
        ' Follow:=False keeps the redirect itself, so its Location shows that SessionDisplay.aspx
        ' accepted the case. Every test calls this before it opens any of the case's pages.
        Client.LogOn("ADMIN", "admin")
        Dim oPage As SitePage = Client.Get("SessionDisplay.aspx?SS_ID=" & CaseId, Follow:=False)
        Assert.Equal("/Session.aspx", oPage.Location.AbsolutePath)
    End Sub

    ''' <summary>The src of the img element with this id.</summary>
    Private Shared Function ImageSource(ByVal Page As SitePage, ByVal Id As String) As String
        ' The whole tag is matched first, so the id may stand anywhere among its attributes. Id
        ' goes into the pattern unescaped, so callers pass plain names. A missing tag fails the
        ' test, naming the id.
        Dim m As Match = Regex.Match(Page.Html, "<img\b[^>]*\bid=""" & Id & """[^>]*>", RegexOptions.IgnoreCase)
        Assert.True(m.Success, "no image " & Id)
        ' A second, case-sensitive match reads src from that tag alone. A tag without src gives
        ' "", because a failed match's group value is empty.
        Return Regex.Match(m.Value, "src=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>
    ''' An image button posts its click point as name.x and name.y rather than a name=value pair, so
    ''' both keys are sent. Any point inside the button serves.
    ''' </summary>
    Private Shared Function ImageButton(ByVal Name As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{Name & ".x", "3"}, {Name & ".y", "3"}}
    End Function

    <Fact>
    Public Sub SideBySideShowsTheProbeBesideTheFirstResult()
        Using oClient As New SiteClient()
            Try
                OpenCase(oClient)
                Dim oPage As SitePage = oClient.Get(RowUrl)
                Assert.Equal(HttpStatusCode.OK, oPage.Status)
                ' Contains rather than Equal, because the src only has to carry the object id
                ' somewhere in its text.
                Assert.Contains(ProbeImage, ImageSource(oPage, "ProbeImage"))
                Assert.Contains(FaceJohn, ImageSource(oPage, "ResultImage"))
                Assert.Equal("Face Match", oPage.Text("lblDescription"))
                ' The row page counts the probe's three seeded results and shows the first of
                ' them.
                Assert.Equal("1 of 3", oPage.Text("cellStatus"))

                ' PostBack posts from the page last loaded, here the row page. Follow:=False
                ' leaves the redirect unfollowed so that the Print.aspx address can be checked.
                oPage = oClient.PostBack(New Dictionary(Of String, String) From {{"btnPrint", "Print"}}, Follow:=False)
                Assert.Equal("/Print.aspx", oPage.Location.AbsolutePath)
                ' The redirect names the probe image as O_ID1 and the shown result as O_ID2, both
                ' in braces. The comparison ignores case, so the letter case of the GUIDs does not
                ' matter.
                Assert.Contains("PrintReturnPage=SideBySideRow&PrintType=ComparisonPrint&O_ID1={" & ProbeImage & "}&O_ID2={" & FaceJohn & "}", oPage.Location.OriginalString, StringComparison.OrdinalIgnoreCase)
            Finally
                ' LogOff sits in Finally, so a failed assertion still ends the site session before
                ' the client is disposed.
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NextShowsTheSecondResultOnThePageSessionAsksFor()
        Using oClient As New SiteClient()
            Try
                OpenCase(oClient)
                ' Session.aspx redirects to this spelling of SideBySide.aspx
                Dim oPage As SitePage = oClient.Get("SidebySide.aspx?SS_ID=" & CaseId & "&FP_ID=" & ProbeId & "&Type=1")
                ' The same probe gives "1 of 2" here but "1 of 3" on the row page; the test pins
                ' each count as its page shows it.
                Assert.Equal("1 of 2", oPage.Text("cellStatus"))
                Assert.Contains(FaceJohn, ImageSource(oPage, "ResultImage"))

                ' Next is an image button, so it is posted with coordinates. It changes only the
                ' result side, while the probe image stays.
                oPage = oClient.PostBack(ImageButton("btnNext"))
                Assert.Equal("2 of 2", oPage.Text("cellStatus"))
                Assert.Contains(FacePeter, ImageSource(oPage, "ResultImage"))
                Assert.Contains(ProbeImage, ImageSource(oPage, "ProbeImage"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CompareOfTheSecondProbeShowsItOkReturnsToTheCaseAndErrorGoesOnToSideBySide()
        Using oClient As New SiteClient()
            Try
                OpenCase(oClient)
                ' the second probe is not the selected one; its row caches its image and the result's
                Dim oPage As SitePage = oClient.Get("SideBySideRow.aspx?SS_ID=" & CaseId & "&DF_ID=&FP_ID=" & Probe2Id & "&ResultType=1")
                Assert.Contains(Probe2Image, ImageSource(oPage, "ProbeImage"))
                oPage = oClient.Get("Results.aspx?SS_ID=" & CaseId & "&FP_ID=" & Probe2Id & "&DF_ID=&ResultType=1")
                ' The first row's Compare link must carry this case and the second probe. The
                ' trailing & stops a longer id that merely begins with the probe id from passing
                ' StartsWith.
                Dim sUrl As String = ResultsTests.Link(oPage, "cellCompare1")
                Assert.StartsWith("Compare.aspx?SS_ID=" & CaseId & "&FP_ID=" & Probe2Id & "&", sUrl)
                oPage = oClient.Get(sUrl)
                Dim oFields As Dictionary(Of String, String) = oPage.FormFields()
                ' FormFields maps each form field name to its value. The compare page reports its
                ' mode in lblComparing and carries both images as hex text.
                Assert.Equal("COMPARING", oFields("lblComparing"))
                ' JPEG data begins with the bytes FF D8, so the hex of the left image must begin
                ' with them too.
                Assert.StartsWith("FFD8", oFields("txtImageLeftData"))
                ' the second probe is a copy of its first result's picture
                Assert.Equal(oFields("txtImageRightData"), oFields("txtImageLeftData"))

                ' OK sends the user back to the case page, which is checked from the redirect
                ' without following it.
                oPage = oClient.PostBack(New Dictionary(Of String, String) From {{"txtFaceCompareOKCancel", "OK"}}, Follow:=False)
                Assert.Equal("/Session.aspx", oPage.Location.AbsolutePath)

                ' Compare.aspx is loaded again so that the second postback is made from a fresh
                ' copy of it.
                oClient.Get(sUrl)
                ' ERROR, posted together with txtRedirect set to REDIRECT, sends the user on to
                ' the one-result side-by-side page instead of back to the case.
                oPage = oClient.PostBack(New Dictionary(Of String, String) From {{"txtFaceCompareOKCancel", "ERROR"}, {"txtRedirect", "REDIRECT"}}, Follow:=False)
                Assert.Equal("/SideBySideOne.aspx", oPage.Location.AbsolutePath)
                ' The redirect is followed by hand through its path and query. The page must show
                ' the result beside the second probe, not beside the case's first probe.
                oPage = oClient.Get(oPage.Location.PathAndQuery)
                Assert.Contains(FacePeter, ImageSource(oPage, "ResultImage"))
                Assert.Contains(Probe2Image, ImageSource(oPage, "ProbeImage"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ChartAnnotationSavedIsShownAgain()
        ' Six random hex characters make the note differ on every run, so a note saved by an
        ' earlier run cannot satisfy the check.
        Dim sNote As String = "scar over the left brow " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Using oClient As New SiteClient()
            Try
                OpenCase(oClient)
                oClient.Get(RowUrl)
                ' DF_ID is sent empty, as in RowUrl, and O_ID names the result face charted beside
                ' the probe.
                Dim sUrl As String = "Chart.aspx?SS_ID=" & CaseId & "&FP_ID=" & ProbeId & "&DF_ID=&O_ID=" & FaceJohn
                Dim oPage As SitePage = oClient.Get(sUrl)
                Assert.Equal("CHARTING", oPage.FormFields()("lblCharting"))

                ' The post carries both annotation texts and the probe's four eye coordinates,
                ' together with OK.
                oPage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txtChartOKCancel", "OK"}, {"txtProbeAnnotations", sNote}, {"txtGalleryAnnotations", "same scar"},
                    {"txtProbeRightEyeX", "58"}, {"txtProbeRightEyeY", "90"}, {"txtProbeLeftEyeX", "102"}, {"txtProbeLeftEyeY", "91"}}, Follow:=False)
                Assert.Equal("/Session.aspx", oPage.Location.AbsolutePath)

                ' The chart is opened anew, so the values come from storage rather than from the
                ' posted form. Two of the four coordinates are sampled.
                Dim oFields As Dictionary(Of String, String) = oClient.Get(sUrl).FormFields()
                Assert.Equal(sNote, oFields("txtProbeAnnotations"))
                Assert.Equal("same scar", oFields("txtGalleryAnnotations"))
                Assert.Equal("58", oFields("txtProbeRightEyeX"))
                Assert.Equal("91", oFields("txtProbeLeftEyeY"))

                ' eyes moved with no annotation drawn
                oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txtChartOKCancel", "OK"}, {"txtProbeAnnotations", ""}, {"txtGalleryAnnotations", ""},
                    {"txtProbeRightEyeX", "60"}, {"txtProbeRightEyeY", "90"}, {"txtProbeLeftEyeX", "102"}, {"txtProbeLeftEyeY", "91"}}, Follow:=False)
                ' Right eye X moves from 58 to 60 while both annotations are posted empty, and the
                ' new value must still be stored.
                Assert.Equal("60", oClient.Get(sUrl).FormFields()("txtProbeRightEyeX"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub LinkedImagesOfARecordWithTwoViewsListBoth()
        Using oClient As New SiteClient()
            Try
                OpenCase(oClient)
                ' The query names the record, its D_ID and the face shown first, plus the case,
                ' the probe and a score. The record has two face views, so the status counts two
                ' and both images appear.
                Dim oPage As SitePage = oClient.Get("LinkedImages.aspx?R_ID=" & RecordPeter & "&D_ID=" & Mugshots & "&O_ID=" & FacePeter &
                                                    "&Type=Results&SS_ID=" & CaseId & "&FP_ID=" & ProbeId & "&DF_ID=&ResultType=1&Score=812")
                Assert.Equal("1 of 2", oPage.Text("cellStatus"))
                Assert.Contains(FacePeter, ImageSource(oPage, "Image1"))
                Assert.Contains(FacePeter2, ImageSource(oPage, "Image2"))
                ' The page links the record's data through DataImage.aspx, using the record's id.
                Assert.Contains("DataImage.aspx?R_ID=" & RecordPeter, oPage.Html)
                ' The second image has its own Compare and Mark for Review cells.
                Assert.Equal("Compare", oPage.Text("cellCompare2"))
                Assert.Equal("Mark for Review", oPage.Text("cellMark2"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ResultMarkedInTheRowIsInTheReviewListSeenBefore()
        Using oClient As New SiteClient()
            Try
                OpenCase(oClient)
                Dim sReview As String = "SideBySide.aspx?SS_ID=" & CaseId & "&FP_ID=" & ProbeId & "&Type=5"
                ' Type=5 asks for the review list, whose status is empty while nothing is marked.
                ' The test removes its mark at the end so that this starting state holds on the
                ' next run.
                Assert.Equal("", oClient.Get(sReview).Text("cellStatus"))

                oClient.Get(RowUrl)
                ' Next moves the row from the first result to the second, which the Mark button
                ' then marks.
                oClient.PostBack(ImageButton("btnNext"))
                oClient.PostBack(New Dictionary(Of String, String) From {{"btnMark", "Mark for Review"}})

                Dim oPage As SitePage = oClient.Get(sReview)
                ' The list holds only the result marked above.
                Assert.Equal("1 of 1", oPage.Text("cellStatus"))
                Assert.Contains(FacePeter, ImageSource(oPage, "ResultImage"))

                ' taken off the review list again
                oPage = oClient.PostBack(New Dictionary(Of String, String) From {{"btnMark", "Remove from Review"}})
                ' The postback comes from the review page, so Remove acts on the result shown
                ' there and the list is left as the test found it.
                Assert.Equal("", oPage.Text("cellStatus"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ChartRefusesAGalleryImageOutsideTheImagesFolder()
        Using oClient As New SiteClient()
            Try
                OpenCase(oClient)
                oClient.Get(RowUrl)
                ' O_ID carries parent-folder steps that would lead outside the images folder. It
                ' is URL-encoded so that it reaches the page as a single query value.
                Dim oPage As SitePage = oClient.Get("Chart.aspx?SS_ID=" & CaseId & "&FP_ID=" & ProbeId & "&O_ID=" & WebUtility.UrlEncode("x}/../../Web.config#"))
                Assert.Equal("Invalid gallery image.", oPage.Text("lblErrorCtl"))
                ' For the refused name the page sends no image data at all.
                Assert.Equal("", oPage.FormFields()("txtGalleryImageData"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SideBySideOfAnotherCaseShowsNoProbe()
        Using oClient As New SiteClient()
            Try
                OpenCase(oClient)
                ' A random SS_ID names a case the user did not open, so the page shows a
                ' placeholder for the probe while the result image still appears.
                Dim oPage As SitePage = oClient.Get("SideBySideOne.aspx?SS_ID=" & Guid.NewGuid().ToString() & "&FP_ID=" & ProbeId & "&O_ID=" & FaceJohn)
                ' Exact equality is used here because the placeholder is a fixed relative path.
                Assert.Equal("graphics/black_blank.jpg", ImageSource(oPage, "ProbeImage"))
                Assert.Contains(FaceJohn, ImageSource(oPage, "ResultImage"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub
End Class
