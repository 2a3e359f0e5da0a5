Imports System.IO

Public Class ProfileTests

#Region "Scans"

    <Fact>
    Public Sub SingleValuesTakeTheTypeOfTheirPropertyAndEmptyOnesAreSkipped()
        ' The Overview element is present but empty, and the test expects Overview to stay Nothing
        ' rather than an empty string. The number, Boolean and date texts must come back typed,
        ' with 1979-05-25 as a Date.
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1", "<CollectionNumber>12</CollectionNumber><Title>Alien</Title>" &
            "<ProductionYear>1979</ProductionYear><RunningTime>117</RunningTime><IsOwned>True</IsOwned>" &
            "<Released>1979-05-25</Released><Overview></Overview>"))

        Assert.Equal("P.1", Profile.ID)
        Assert.Equal("Alien", Profile.Title)
        Assert.Equal(12, Profile.CollectionNumber)
        Assert.Equal(1979, Profile.ProductionYear)
        Assert.Equal(117, Profile.RunningTime)
        Assert.True(Profile.IsOwned)
        Assert.Equal(New Date(1979, 5, 25), Profile.Released)
        Assert.Null(Profile.Overview)
    End Sub

    <Fact>
    Public Sub MediaTypesAreListedWithTheBlurayLabelAndUltraHDIsOptional()
        ' Plain has no UltraHD element at all, so a profile must still be read in full when that
        ' flag is absent.
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1", MediaTypes:="<DVD>True</DVD><HDDVD>False</HDDVD><BluRay>True</BluRay><UltraHD>True</UltraHD>"))
        Dim Plain As clsProfile = ReadProfile(Dvd("P.2", MediaTypes:="<DVD>False</DVD><HDDVD>True</HDDVD><BluRay>False</BluRay>"))

        ' True flags are listed in DVD, HDDVD, BluRay, UltraHD order and False ones are left out.
        ' BluRay appears as "Bluray", so three entries give NumberOfMediaTypes 3.
        Assert.Equal({"DVD", "Bluray", "UltraHD"}, Profile.MediaTypes)
        Assert.Equal(3, Profile.NumberOfMediaTypes)
        Assert.Equal({"HDDVD"}, Plain.MediaTypes)
    End Sub

    <Fact>
    Public Sub ReviewScoresAboveZeroMapToHalfOfTheScorePlusOne()
        ' A score s above zero becomes (s + 1) / 2. Film 9 gives 5.0, Video 1 gives 1.0 and Extras
        ' 10 gives 5.5, while Audio 0 stays 0.0 instead of becoming 0.5.
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1", Review:="<Review Film=""9"" Video=""1"" Audio=""0"" Extras=""10""/>"))

        Assert.Equal(5.0, Profile.ReviewMovie)
        Assert.Equal(1.0, Profile.ReviewVideo)
        Assert.Equal(0.0, Profile.ReviewAudio)
        Assert.Equal(5.5, Profile.ReviewExtras)
        ' Review holds the same four values in Film, Video, Audio, Extras order.
        Assert.Equal({5.0, 1.0, 0.0, 5.5}, Profile.Review)
    End Sub

    <Fact>
    Public Sub BoxSetParentListsItsChildrenAndChildNamesItsParent()
        ' The parent's Contents names two child IDs. The child is read on its own with only its
        ' Parent ID, so neither profile refers to the other object.
        Dim Parent As clsProfile = ReadProfile(Dvd("P.1", Contents:={"C.1", "C.2"}))
        Dim Child As clsProfile = ReadProfile(Dvd("C.1", Parent:="P.1"))

        Assert.True(Parent.IsBoxSetParent)
        Assert.False(Parent.IsBoxSetChild)
        Assert.Equal(2, Parent.NumberOfBoxsetChildren)
        Assert.Equal({"C.1", "C.2"}, Parent.BoxSetContents)
        Assert.True(Child.IsBoxSetChild)
        Assert.False(Child.IsBoxSetParent)
        Assert.Equal("P.1", Child.BoxSetParent)
        ' A profile that is not a box-set parent still gets an empty, non-null BoxSetContents. The
        ' test at 173 expects Nothing instead.
        Assert.Empty(Child.BoxSetContents)
    End Sub

    <Fact>
    Public Sub ListsAreReadAndTagsTakeTheirFirstAttribute()
        ' Each Tag carries Name and FullName, and only the first attribute, Name, is expected in
        ' Tags.
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1", "<Genres><Genre>Horror</Genre><Genre>Science-Fiction</Genre></Genres>" &
            "<Subtitles><Subtitle>English</Subtitle><Subtitle>Dutch</Subtitle></Subtitles>" &
            "<Tags><Tag Name=""Episodes"" FullName=""Series/Episodes""/></Tags><Regions><Region>2</Region></Regions>"))

        Assert.Equal({"Horror", "Science-Fiction"}, Profile.Genres)
        Assert.Equal(2, Profile.NumberOfSubtitles)
        Assert.Equal({"Episodes"}, Profile.Tags)
        ' Regions keep their text as strings, so "2" is not turned into a number.
        Assert.Equal({"2"}, Profile.Regions)
        ' A list without elements keeps the property unset.
        Assert.Null(Profile.Studios)
    End Sub

    <Fact>
    Public Sub CastAndCrewAreReadAndDirectorsJoined()
        ' The second actor has no Role or BirthYear and still counts toward NumberOfCast.
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1",
            "<Actors><Actor FirstName=""Sigourney"" LastName=""Weaver"" Role=""Ripley"" BirthYear=""1949""/><Actor FirstName=""Tom"" LastName=""Skerritt""/></Actors>" &
            "<Credits><Credit FirstName=""Ridley"" LastName=""Scott"" CreditType=""Direction"" CreditSubtype=""Director""/>" &
            "<Credit FirstName=""Dan"" MiddleName=""Q."" LastName=""Smith"" CreditType=""Direction"" CreditSubtype=""Director""/>" &
            "<Credit FirstName=""Walter"" LastName=""Hill"" CreditType=""Production"" CreditSubtype=""Producer""/></Credits>"))

        Assert.Equal(2, Profile.NumberOfCast)
        Assert.Equal("Ripley", Profile.Actors(0).Role)
        Assert.Equal(1949, Profile.Actors(0).BirthYear)
        Assert.Equal(3, Profile.NumberOfCrew)
        ' Only Direction/Director credits are joined, with ", " between people and first, middle
        ' and last names separated by spaces. Walter Hill counts in NumberOfCrew (3) but is not a
        ' director.
        Assert.Equal("Ridley Scott, Dan Q. Smith", Profile.Director)
    End Sub

    <Fact>
    Public Sub DividersAreKeptWithoutEndDivCastBeforeCrew()
        ' Credits precede Actors in this XML, yet the Cast divider is expected first. EndDiv
        ' dividers and the divider without a Type are both absent from the result.
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1",
            "<Credits><Divider Caption=""Music"" Type=""Group""/><Divider Type=""EndDiv""/></Credits>" &
            "<Actors><Divider Caption=""Episode 1"" Type=""Episode""/><Divider Type=""EndDiv""/><Divider Caption=""No type""/></Actors>"))

        ' Each divider is rendered as Caption/Type/Group, with Group "Cast" for dividers under
        ' Actors and "Crew" for those under Credits.
        Assert.Equal({"Episode 1/Episode/Cast", "Music/Group/Crew"},
                     Profile.Dividers.Select(Function(d) d.Caption & "/" & d.Type & "/" & d.Group))
    End Sub

    <Fact>
    Public Sub WatchedEventsAlsoGoIntoWatchedBy()
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1", "<Events>" &
            "<Event><EventType>Watched</EventType><Timestamp>2020-01-02T20:30:00</Timestamp><User FirstName=""Ann"" LastName=""Lee""/></Event>" &
            "<Event><EventType>Borrowed</EventType><Timestamp>2020-02-01T10:00:00</Timestamp><User FirstName=""Bob"" LastName=""Ray""/></Event></Events>"))

        Assert.Equal(2, Profile.NumberOfEvents)
        Assert.Equal("Borrowed", Profile.Events(1).EventType)
        ' Events keeps both entries in document order, but only the Watched one reaches WatchedBy.
        ' Assert.Single fails unless exactly one entry is there.
        Dim Watched As clsWatchedBy = Assert.Single(Profile.WatchedBy)
        Assert.Equal("Ann Lee", Watched.FirstName & " " & Watched.LastName)
        Assert.Equal(New Date(2020, 1, 2, 20, 30, 0), Watched.Timestamp)
    End Sub

    <Fact>
    Public Sub DiscsFormatAndFeaturesAreRead()
        ' The second Disc is empty yet still counted, giving 2. The empty DiscIDSideB is expected
        ' as "", not Nothing as Overview was at 21.
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1",
            "<Discs><Disc><DiscIDSideA>0123456789ABCDEF</DiscIDSideA><DiscIDSideB></DiscIDSideB><DualSided>False</DualSided></Disc><Disc/></Discs>" &
            "<Format><FormatAspectRatio>2.35</FormatAspectRatio><Format16X9>True</Format16X9>" &
            "<FormatColor><ClrColor>True</ClrColor></FormatColor><Dimensions><Dim3DBluRay>True</Dim3DBluRay></Dimensions></Format>" &
            "<Features><Commentary>True</Commentary><Trailer>False</Trailer></Features>"))

        Assert.Equal(2, Profile.NumberOfDiscs)
        Assert.Equal("0123456789ABCDEF", Profile.Discs(0).DiscIdSideA)
        Assert.Equal("", Profile.Discs(0).DiscIdSideB)
        Assert.Equal("2.35", Profile.Format.FormatAspectRatio)
        ' Flags nested under FormatColor and Dimensions are flattened onto Format, and every flag
        ' absent from the XML reads False.
        Assert.True(Profile.Format.Format16X9 And Profile.Format.ClrColor And Profile.Format.Dim3DBluRay)
        Assert.False(Profile.Format.FormatLetterBox Or Profile.Format.ClrMixed Or Profile.Format.Dim2D)
        Assert.True(Profile.Features.Commentary)
        ' Trailer given as False and SceneAccess left out must both read False.
        Assert.False(Profile.Features.Trailer Or Profile.Features.SceneAccess)
    End Sub

    <Fact>
    Public Sub PurchaseInfoCarriesItsAmountToTheProfile()
        ' SRP keeps its FormattedValue attribute next to its numeric text. PurchasePrice sits
        ' inside PurchaseInfo but is expected directly on the profile.
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1",
            "<SRP DenominationType=""USD"" FormattedValue=""$24.98"">24.98</SRP>" &
            "<PurchaseInfo><PurchasePrice DenominationType=""EUR"" DenominationDesc=""Euro"">19.99</PurchasePrice>" &
            "<PurchasePlace>Shop</PurchasePlace><PurchaseDate>2019-12-24</PurchaseDate><ReceivedAsGift>True</ReceivedAsGift>" &
            "<GiftFrom FirstName=""Ann"" LastName=""Lee""/></PurchaseInfo>"))

        Assert.Equal(24.98, Profile.SRP.Value)
        Assert.Equal("$24.98", Profile.SRP.FormattedValue)
        Assert.Equal(19.99, Profile.PurchasePrice.Value)
        Assert.Equal("Euro", Profile.PurchasePrice.DenominationDesc)
        Assert.Equal("Shop", Profile.PurchaseInfo.PurchasePlace)
        Assert.Equal(New Date(2019, 12, 24), Profile.PurchaseInfo.PurchaseDate)
        Assert.True(Profile.PurchaseInfo.ReceivedAsGift)
        ' GiftFrom is expected as a two-element array holding the first and last name attributes.
        Assert.Equal({"Ann", "Lee"}, Profile.PurchaseInfo.GiftFrom)
    End Sub

    <Fact>
    Public Sub LocksAreReadFlagByFlag()
        Dim Names As String() = {"Entire", "Covers", "Title", "MediaType", "Overview", "Regions", "Genres", "SRP", "Studios",
            "DiscInformation", "Cast", "Crew", "Features", "AudioTracks", "Subtitles", "EasterEggs", "RunningTime",
            "ReleaseDate", "ProductionYear", "CaseType", "VideoFormats", "Rating"}
        ' This builds one element per lock name. String.Format writes the Boolean as "True" or
        ' "False", so Title and Rating get True and every other flag gets False, for example
        ' <Entire>False</Entire>.
        Dim LocksXml As String = String.Concat(Names.Select(Function(n) String.Format("<{0}>{1}</{0}>", n, n = "Title" OrElse n = "Rating")))

        Dim Profile As clsProfile = ReadProfile(Dvd("P.1", "<Locks>" & LocksXml & "</Locks>"))

        Assert.True(Profile.Locks.Title)
        Assert.True(Profile.Locks.Rating)
        Assert.False(Profile.Locks.Entire Or Profile.Locks.Cast)

        ' A missing or empty flag reads False and the flags after it are still read.
        Dim Sparse As clsProfile = ReadProfile(Dvd("P.2", "<Locks><Covers/><Rating>True</Rating></Locks>"))
        ' Entire is missing and Covers is an empty element, and both read False. Rating, which
        ' follows them, is still set.
        Assert.False(Sparse.Locks.Entire Or Sparse.Locks.Covers)
        Assert.True(Sparse.Locks.Rating)
    End Sub

#End Region

#Region "Error paths"

    <Fact>
    Public Sub ProfileWithoutReviewKeepsBoxSetUnsetWhileObjectsAreStillRead()
        ' With the empty Review argument, box-set contents are expected to stay Nothing with a
        ' count of 0. Media types and the single empty Disc are still read.
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1", "<Discs><Disc/></Discs>", Contents:={"C.1"}, Review:=""))

        Assert.Equal({"DVD"}, Profile.MediaTypes)
        Assert.Null(Profile.BoxSetContents)
        Assert.Equal(0, Profile.NumberOfBoxsetChildren)
        Assert.Equal(1, Profile.NumberOfDiscs)
    End Sub

    <Fact>
    Public Sub UnconvertibleSingleValueLeavesTheLaterTagsUnset()
        ' "unknown" cannot become an Integer. Title before it is set, but ProductionYear and the
        ' RunningTime after it both stay 0, so reading stops at the failed conversion.
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1", "<Title>Alien</Title><ProductionYear>unknown</ProductionYear><RunningTime>117</RunningTime>"))

        Assert.Equal("Alien", Profile.Title)
        Assert.Equal(0, Profile.ProductionYear)
        Assert.Equal(0, Profile.RunningTime)
    End Sub

    <Fact>
    Public Sub TagWithoutAttributeSkipsTheRegions()
        ' A Tag with no attribute leaves Tags Nothing and also leaves Regions, which come after
        ' it, unread.
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1", "<Tags><Tag/></Tags><Regions><Region>2</Region></Regions>"))

        Assert.Null(Profile.Tags)
        Assert.Null(Profile.Regions)
    End Sub

#End Region

#Region "GetField and ScanImages"

    <Fact>
    Public Sub GetFieldReadsAGroupAnArrayGroupAndNothingForAnUnknownName()
        Dim Profile As clsProfile = ReadProfile(Dvd("P.1", "<Format><Format16X9>True</Format16X9></Format>" &
            "<Actors><Actor LastName=""Weaver""/><Actor LastName=""Skerritt""/></Actors>"))

        ' With a group and member name, GetField returns the member of that group. For the Actors
        ' array it returns an Object array with the member from each element in order. An unknown
        ' name at either level gives Nothing.
        Assert.Equal(True, Profile.GetField("Format", "Format16X9"))
        Assert.Equal(New Object() {"Weaver", "Skerritt"}, Profile.GetField("Actors", "LastName"))
        Assert.Null(Profile.GetField("NoSuchField"))
        Assert.Null(Profile.GetField("Format", "NoSuchField"))
    End Sub

    <Fact>
    Public Sub ScanImagesRecordsTheCoverSizes()
        ' The path is joined with a backslash, which on Linux is part of the file name, so the files
        ' stand beside the image folder.
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
        Dim ImageDirectory As String = Path.Combine(Folder, "Images")
        Directory.CreateDirectory(ImageDirectory)
        ' Cover files are named by profile ID plus "f" for front or "b" for back. New Byte(9) has
        ' upper bound 9, so it writes 10 bytes; P.1 gets 10-byte front and back, and P.2 gets a
        ' 5-byte front only.
        File.WriteAllBytes(ImageDirectory & "\P.1f.jpg", New Byte(9) {})
        File.WriteAllBytes(ImageDirectory & "\P.1b.jpg", New Byte(9) {})
        File.WriteAllBytes(ImageDirectory & "\P.2f.jpg", New Byte(4) {})
        Dim doc As New Xml.XmlDocument
        doc.LoadXml("<Collection>" & Dvd("P.1") & Dvd("P.2") & "</Collection>")
        ' ScanImages is called on fresh profiles with the raw Collection child nodes, without
        ' going through ReadProfile first.
        Dim Both As New clsProfile, FrontOnly As New clsProfile

        Both.ScanImages(doc.DocumentElement.ChildNodes(0), ImageDirectory)
        FrontOnly.ScanImages(doc.DocumentElement.ChildNodes(1), ImageDirectory)

        Assert.Equal(10, Both.FrontImageSize)
        ' Both covers are 10 zero bytes, so front and back are expected to compare equal.
        Assert.True(Both.FrontEqualsBack)
        Assert.Equal(5, FrontOnly.FrontImageSize)
        Assert.Equal(0, FrontOnly.BackImageSize)
        ' With no back file, BackImageSize stays 0 and FrontEqualsBack is False.
        Assert.False(FrontOnly.FrontEqualsBack)
        ' The recursive delete of the outer folder removes the files on either platform, whether
        ' they landed inside Images or beside it.
        Directory.Delete(Folder, True)
    End Sub

#End Region

End Class
