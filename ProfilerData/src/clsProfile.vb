' Builds a flat, property-based record of one profile from an XML profile element, and separately
' records the byte sizes of its front and back cover images found on disk. SetProfile drives the
' load in four passes run in a fixed order: plain child elements copied by name through late
' binding, repeated text elements gathered into string arrays, media-type flags with review scores
' and box-set links, then nested elements handed to helper classes whose results are stored as
' arrays with matching counts. Each pass, and each public loading or lookup method, catches its
' own exceptions and reports them through clsError.ShowError, so a failure ends only that pass and
' leaves values already set in place. GetField reads any public property by name through
' reflection, optionally projecting one property out of every element of an array property.
' ScanImages reads only the ID element of the node it is given, so it does not depend on
' SetProfile having run.
Imports System.Xml

''' <summary>
''' Holds one profile as simple properties whose setters store the value as given with no checks, so
''' keeping each array in step with its NumberOf count depends on the scan methods below setting
''' both together.
''' </summary>
Public Class clsProfile

    Implements IDisposable

    ''' <summary>
    ''' Set by Dispose(Boolean) and read only there; nothing else in the class checks it before use.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Each entry is both the name of a direct child element of the profile node and the exact name
    ''' of the public property that receives its text through CallByName, so renaming a property
    ''' without updating this list makes that property silently stop loading, because the resulting
    ''' exception is caught.
    ''' </summary>
    Private m_SingleTags As String() = {"ProfileTimestamp", "ID", "ID_Base", "ID_VariantNum", "ID_LocalityID", "ID_LocalityDesc", "ID_Type",
        "UPC", "CollectionNumber", "CollectionType", "IsOwned", "Title", "DistTrait", "OriginalTitle", "CountryOfOrigin", "CountryOfOrigin2",
        "CountryOfOrigin3", "ProductionYear", "Released", "RunningTime", "RatingSystem", "Rating", "RatingAge", "RatingVariant",
        "RatingDetails", "CaseType", "Overview", "EasterEggs", "SortTitle", "LastEdited", "WishPriority", "CountAs", "Notes",
        "CaseSlipCover"}

    ''' <summary>
    ''' Array fields start as Nothing; those filled through BuildArray stay Nothing when the XML has
    ''' no entries, while those built from lists in ScanObjects become empty arrays.
    ''' </summary>
    Private _Actors() As clsActor
    Private _Audio() As clsAudioTrack
    Private _BoxSetContents() As String
    Private _BoxSetParent As String
    Private _CaseType As String
    Private _CaseSlipCover As Boolean
    Private _CollectionNumber As Integer
    Private _CollectionType As String
    Private _CountAs As Integer
    Private _CountryOfOrigin As String
    Private _CountryOfOrigin2 As String
    Private _CountryOfOrigin3 As String
    Private _Credits() As clsCredit
    Private _Director As String
    Private _Discs() As clsDisc
    Private _Dividers() As clsDivider
    Private _DistTrait As String
    Private _EasterEggs As String
    Private _Events() As clsEvent
    Private _Exclusions As clsExclusions
    Private _Features As clsFeatures
    Private _Format As clsFormat
    Private _Genres() As String
    Private _ID As String
    Private _ID_Base As String
    Private _ID_LocalityDesc As String
    Private _ID_LocalityID As String
    Private _ID_Type As String
    Private _ID_VariantNum As String
    ''' <summary>
    ''' The box-set flags and child count are derived in ScanSpecial from the BoxSet element;
    ''' _HasMissingBoxsetChildren is only stored and returned in the shown code.
    ''' </summary>
    Private _HasMissingBoxsetChildren As Boolean
    Private _IsBoxSetParent As Boolean
    Private _IsBoxSetChild As Boolean
    Private _IsOwned As Boolean
    Private _LastEdited As DateTime
    Private _LoanInfo As clsLoanInfo
    Private _Locks As clsLocks
    Private _MediaBanners As clsMediaBanners
    Private _MediaCompanies() As String
    Private _MediaTypes() As String
    Private _NumberOfBoxsetChildren As Integer
    Private _NumberOfEvents As Integer
    Private _NumberOfMediaTypes As Integer
    Private _Notes As String
    Private _OriginalTitle As String
    Private _Overview As String
    Private _ProductionYear As Integer
    Private _ProfileTimestamp As DateTime
    Private _PurchaseInfo As clsPurchaseInfo
    Private _PurchasePrice As clsAmount
    Private _Rating As String
    Private _RatingAge As Integer
    Private _RatingDetails As String
    Private _RatingSystem As String
    Private _RatingVariant As Integer
    Private _Regions() As String
    Private _Released As DateTime
    ''' <summary>
    ''' Four scores in the order movie, video, audio, extras, after the rescaling done in
    ''' ScanSpecial; the four single Review fields hold copies of the same values.
    ''' </summary>
    Private _Review() As Double
    Private _ReviewAudio As Double
    Private _ReviewExtras As Double
    Private _ReviewMovie As Double
    Private _ReviewVideo As Double
    Private _RunningTime As Integer
    Private _SortTitle As String
    Private _SRP As clsAmount
    Private _Studios() As String
    Private _Subtitles() As String
    Private _Tags() As String
    Private _Title As String
    Private _UPC As String
    Private _WatchedBy() As clsWatchedBy
    Private _WishPriority As Integer

    ''' <summary>
    ''' Each count is set in the same step as the array it describes, so it equals that array's
    ''' length after a successful scan.
    ''' </summary>
    Private _NumberOfDiscs As Integer
    Private _NumberOfSubtitles As Integer
    Private _NumberOfTags As Integer
    Private _NumberOfAudiotracks As Integer
    Private _NumberOfCast As Integer
    Private _NumberOfCrew As Integer

    ''' <summary>
    ''' Byte sizes of the cover image files, filled only by ScanImages; both stay 0 when the
    ''' directory or the file is missing.
    ''' </summary>
    Private _FrontImageSize As Integer
    Private _BackImageSize As Integer
    Private _FrontEqualsBack As Boolean

    ' Accessors

    Public Property Actors() As clsActor()
        Get
            Return _Actors
        End Get
        Set(value As clsActor())
            _Actors = value
        End Set
    End Property
    Public Property Audio() As clsAudioTrack()
        Get
            Return _Audio
        End Get
        Set(value As clsAudioTrack())
            _Audio = value
        End Set
    End Property
    Public Property BoxSetContents() As String()
        Get
            Return _BoxSetContents
        End Get
        Set(value As String())
            _BoxSetContents = value
        End Set
    End Property
    Public Property BoxSetParent() As String
        Get
            Return _BoxSetParent
        End Get
        Set(value As String)
            _BoxSetParent = value
        End Set
    End Property
    Public Property CaseType() As String
        Get
            Return _CaseType
        End Get
        Set(value As String)
            _CaseType = value
        End Set
    End Property
    Public Property CaseSlipCover() As Boolean
        Get
            Return _CaseSlipCover
        End Get
        Set(value As Boolean)
            _CaseSlipCover = value
        End Set
    End Property
    Public Property CollectionNumber() As Integer
        Get
            Return _CollectionNumber
        End Get
        Set(value As Integer)
            _CollectionNumber = value
        End Set
    End Property
    Public Property CollectionType() As String
        Get
            Return _CollectionType
        End Get
        Set(value As String)
            _CollectionType = value
        End Set
    End Property
    Public Property CountAs() As Integer
        Get
            Return _CountAs
        End Get
        Set(value As Integer)
            _CountAs = value
        End Set
    End Property
    Public Property CountryOfOrigin() As String
        Get
            Return _CountryOfOrigin
        End Get
        Set(value As String)
            _CountryOfOrigin = value
        End Set
    End Property
    Public Property CountryOfOrigin2() As String
        Get
            Return _CountryOfOrigin2
        End Get
        Set(value As String)
            _CountryOfOrigin2 = value
        End Set
    End Property
    Public Property CountryOfOrigin3() As String
        Get
            Return _CountryOfOrigin3
        End Get
        Set(value As String)
            _CountryOfOrigin3 = value
        End Set
    End Property
    Public Property Credits() As clsCredit()
        Get
            Return _Credits
        End Get
        Set(value As clsCredit())
            _Credits = value
        End Set
    End Property
    ''' <summary>
    ''' Names of every credit whose subtype is "Director", joined with ", "; an empty string when
    ''' there are none.
    ''' </summary>
    Public Property Director() As String
        Get
            Return _Director
        End Get
        Set(value As String)
            _Director = value
        End Set
    End Property
    Public Property Discs() As clsDisc()
        Get
            Return _Discs
        End Get
        Set(value As clsDisc())
            _Discs = value
        End Set
    End Property
    ''' <summary>
    ''' Cast dividers come first, then crew dividers, each in document order, with "EndDiv" markers
    ''' left out.
    ''' </summary>
    Public Property Dividers() As clsDivider()
        Get
            Return _Dividers
        End Get
        Set(value As clsDivider())
            _Dividers = value
        End Set
    End Property
    Public Property DistTrait() As String
        Get
            Return _DistTrait
        End Get
        Set(value As String)
            _DistTrait = value
        End Set
    End Property
    Public Property EasterEggs() As String
        Get
            Return _EasterEggs
        End Get
        Set(value As String)
            _EasterEggs = value
        End Set
    End Property
    Public Property Events() As clsEvent()
        Get
            Return _Events
        End Get
        Set(value As clsEvent())
            _Events = value
        End Set
    End Property
    Public Property Exclusions() As clsExclusions
        Get
            Return _Exclusions
        End Get
        Set(value As clsExclusions)
            _Exclusions = value
        End Set
    End Property
    Public Property Features() As clsFeatures
        Get
            Return _Features
        End Get
        Set(value As clsFeatures)
            _Features = value
        End Set
    End Property
    Public Property Format() As clsFormat
        Get
            Return _Format
        End Get
        Set(value As clsFormat)
            _Format = value
        End Set
    End Property
    Public Property Genres() As String()
        Get
            Return _Genres
        End Get
        Set(value As String())
            _Genres = value
        End Set
    End Property
    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(value As String)
            _ID = value
        End Set
    End Property
    Public Property ID_Base() As String
        Get
            Return _ID_Base
        End Get
        Set(value As String)
            _ID_Base = value
        End Set
    End Property
    Public Property ID_LocalityDesc() As String
        Get
            Return _ID_LocalityDesc
        End Get
        Set(value As String)
            _ID_LocalityDesc = value
        End Set
    End Property
    Public Property ID_LocalityID() As String
        Get
            Return _ID_LocalityID
        End Get
        Set(value As String)
            _ID_LocalityID = value
        End Set
    End Property
    Public Property ID_Type() As String
        Get
            Return _ID_Type
        End Get
        Set(value As String)
            _ID_Type = value
        End Set
    End Property
    Public Property ID_VariantNum() As String
        Get
            Return _ID_VariantNum
        End Get
        Set(value As String)
            _ID_VariantNum = value
        End Set
    End Property
    Public Property HasMissingBoxsetChildren() As Boolean
        Get
            Return _HasMissingBoxsetChildren
        End Get
        Set(value As Boolean)
            _HasMissingBoxsetChildren = value
        End Set
    End Property
    Public Property IsBoxSetParent() As Boolean
        Get
            Return _IsBoxSetParent
        End Get
        Set(value As Boolean)
            _IsBoxSetParent = value
        End Set
    End Property
    Public Property IsBoxSetChild() As Boolean
        Get
            Return _IsBoxSetChild
        End Get
        Set(value As Boolean)
            _IsBoxSetChild = value
        End Set
    End Property
    Public Property IsOwned() As Boolean
        Get
            Return _IsOwned
        End Get
        Set(value As Boolean)
            _IsOwned = value
        End Set
    End Property
    Public Property LastEdited() As DateTime
        Get
            Return _LastEdited
        End Get
        Set(value As DateTime)
            _LastEdited = value
        End Set
    End Property
    Public Property LoanInfo() As clsLoanInfo
        Get
            Return _LoanInfo
        End Get
        Set(value As clsLoanInfo)
            _LoanInfo = value
        End Set
    End Property
    Public Property Locks() As clsLocks
        Get
            Return _Locks
        End Get
        Set(value As clsLocks)
            _Locks = value
        End Set
    End Property
    Public Property MediaBanners() As clsMediaBanners
        Get
            Return _MediaBanners
        End Get
        Set(value As clsMediaBanners)
            _MediaBanners = value
        End Set
    End Property
    Public Property MediaCompanies() As String()
        Get
            Return _MediaCompanies
        End Get
        Set(value As String())
            _MediaCompanies = value
        End Set
    End Property
    ''' <summary>
    ''' Holds only the labels of enabled media types, in the fixed order DVD, HDDVD, Bluray,
    ''' UltraHD.
    ''' </summary>
    Public Property MediaTypes() As String()
        Get
            Return _MediaTypes
        End Get
        Set(value As String())
            _MediaTypes = value
        End Set
    End Property
    ''' <summary>
    ''' Counts the Content entries under BoxSet, so a value above 0 goes with IsBoxSetParent being
    ''' True.
    ''' </summary>
    Public Property NumberOfBoxsetChildren() As Integer
        Get
            Return _NumberOfBoxsetChildren
        End Get
        Set(value As Integer)
            _NumberOfBoxsetChildren = value
        End Set
    End Property
    Public Property NumberOfEvents() As Integer
        Get
            Return _NumberOfEvents
        End Get
        Set(value As Integer)
            _NumberOfEvents = value
        End Set
    End Property
    Public Property NumberOfMediaTypes() As Integer
        Get
            Return _NumberOfMediaTypes
        End Get
        Set(value As Integer)
            _NumberOfMediaTypes = value
        End Set
    End Property
    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(value As String)
            _Notes = value
        End Set
    End Property
    Public Property OriginalTitle() As String
        Get
            Return _OriginalTitle
        End Get
        Set(value As String)
            _OriginalTitle = value
        End Set
    End Property
    Public Property Overview() As String
        Get
            Return _Overview
        End Get
        Set(value As String)
            _Overview = value
        End Set
    End Property
    Public Property ProductionYear() As Integer
        Get
            Return _ProductionYear
        End Get
        Set(value As Integer)
            _ProductionYear = value
        End Set
    End Property
    Public Property ProfileTimestamp() As DateTime
        Get
            Return _ProfileTimestamp
        End Get
        Set(value As DateTime)
            _ProfileTimestamp = value
        End Set
    End Property
    Public Property PurchaseInfo() As clsPurchaseInfo
        Get
            Return _PurchaseInfo
        End Get
        Set(value As clsPurchaseInfo)
            _PurchaseInfo = value
        End Set
    End Property
    Public Property PurchasePrice() As clsAmount
        Get
            Return _PurchasePrice
        End Get
        Set(value As clsAmount)
            _PurchasePrice = value
        End Set
    End Property
    Public Property Rating() As String
        Get
            Return _Rating
        End Get
        Set(value As String)
            _Rating = value
        End Set
    End Property
    Public Property RatingAge() As Integer
        Get
            Return _RatingAge
        End Get
        Set(value As Integer)
            _RatingAge = value
        End Set
    End Property
    Public Property RatingDetails() As String
        Get
            Return _RatingDetails
        End Get
        Set(value As String)
            _RatingDetails = value
        End Set
    End Property
    Public Property RatingSystem() As String
        Get
            Return _RatingSystem
        End Get
        Set(value As String)
            _RatingSystem = value
        End Set
    End Property
    Public Property RatingVariant() As Integer
        Get
            Return _RatingVariant
        End Get
        Set(value As Integer)
            _RatingVariant = value
        End Set
    End Property
    Public Property Regions() As String()
        Get
            Return _Regions
        End Get
        Set(value As String())
            _Regions = value
        End Set
    End Property
    Public Property Released() As DateTime
        Get
            Return _Released
        End Get
        Set(value As DateTime)
            _Released = value
        End Set
    End Property
    ''' <summary>
    ''' The array is stored by reference, so changing an element later does not update ReviewMovie,
    ''' ReviewVideo, ReviewAudio or ReviewExtras.
    ''' </summary>
    Public Property Review() As Double()
        Get
            Return _Review
        End Get
        Set(value As Double())
            _Review = value
        End Set
    End Property
    Public Property ReviewAudio() As Double
        Get
            Return _ReviewAudio
        End Get
        Set(value As Double)
            _ReviewAudio = value
        End Set
    End Property
    Public Property ReviewExtras() As Double
        Get
            Return _ReviewExtras
        End Get
        Set(value As Double)
            _ReviewExtras = value
        End Set
    End Property
    Public Property ReviewMovie() As Double
        Get
            Return _ReviewMovie
        End Get
        Set(value As Double)
            _ReviewMovie = value
        End Set
    End Property
    Public Property ReviewVideo() As Double
        Get
            Return _ReviewVideo
        End Get
        Set(value As Double)
            _ReviewVideo = value
        End Set
    End Property
    Public Property RunningTime() As Integer
        Get
            Return _RunningTime
        End Get
        Set(value As Integer)
            _RunningTime = value
        End Set
    End Property
    Public Property SortTitle() As String
        Get
            Return _SortTitle
        End Get
        Set(value As String)
            _SortTitle = value
        End Set
    End Property
    Public Property SRP() As clsAmount
        Get
            Return _SRP
        End Get
        Set(value As clsAmount)
            _SRP = value
        End Set
    End Property
    Public Property Studios() As String()
        Get
            Return _Studios
        End Get
        Set(value As String())
            _Studios = value
        End Set
    End Property
    Public Property Subtitles() As String()
        Get
            Return _Subtitles
        End Get
        Set(value As String())
            _Subtitles = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the value of each Tag element's first attribute, not its inner text.
    ''' </summary>
    Public Property Tags() As String()
        Get
            Return _Tags
        End Get
        Set(value As String())
            _Tags = value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property
    Public Property UPC() As String
        Get
            Return _UPC
        End Get
        Set(value As String)
            _UPC = value
        End Set
    End Property
    ''' <summary>
    ''' One entry per event whose type is "Watched", built from the same node as that event, so it
    ''' is always a subset of Events.
    ''' </summary>
    Public Property WatchedBy() As clsWatchedBy()
        Get
            Return _WatchedBy
        End Get
        Set(value As clsWatchedBy())
            _WatchedBy = value
        End Set
    End Property
    Public Property WishPriority() As Integer
        Get
            Return _WishPriority
        End Get
        Set(value As Integer)
            _WishPriority = value
        End Set
    End Property

    Public Property NumberOfDiscs() As Integer
        Get
            Return _NumberOfDiscs
        End Get
        Set(value As Integer)
            _NumberOfDiscs = value
        End Set
    End Property
    Public Property NumberOfSubtitles() As Integer
        Get
            Return _NumberOfSubtitles
        End Get
        Set(value As Integer)
            _NumberOfSubtitles = value
        End Set
    End Property
    Public Property NumberOfTags() As Integer
        Get
            Return _NumberOfTags
        End Get
        Set(value As Integer)
            _NumberOfTags = value
        End Set
    End Property
    Public Property NumberOfAudiotracks() As Integer
        Get
            Return _NumberOfAudiotracks
        End Get
        Set(value As Integer)
            _NumberOfAudiotracks = value
        End Set
    End Property
    Public Property NumberOfCast() As Integer
        Get
            Return _NumberOfCast
        End Get
        Set(value As Integer)
            _NumberOfCast = value
        End Set
    End Property
    Public Property NumberOfCrew() As Integer
        Get
            Return _NumberOfCrew
        End Get
        Set(value As Integer)
            _NumberOfCrew = value
        End Set
    End Property

    Public Property FrontImageSize As Integer
        Get
            Return _FrontImageSize
        End Get
        Set(value As Integer)
            _FrontImageSize = value
        End Set
    End Property
    Public Property BackImageSize As Integer
        Get
            Return _BackImageSize
        End Get
        Set(value As Integer)
            _BackImageSize = value
        End Set
    End Property
    ''' <summary>
    ''' Compares file sizes only, not file contents; two different images of equal length also give
    ''' True.
    ''' </summary>
    Public Property FrontEqualsBack As Boolean
        Get
            Return _FrontEqualsBack
        End Get
        Set(value As Boolean)
            _FrontEqualsBack = value
        End Set
    End Property

    ' Subs

    Private Function BuildArray(nodeList As XmlNodeList) As String()

        ' Turns each node's InnerText into one string array entry in node order; a null or empty
        ' list returns Nothing rather than an empty array, which lets callers keep the previous
        ' value of the property.
        Try
            If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                Dim ctr As Integer
                Dim temp(nodeList.Count - 1) As String
                For ctr = 0 To nodeList.Count - 1
                    temp(ctr) = nodeList(ctr).InnerText
                Next
                Return temp
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ' An exception is reported and treated like an empty list, so the caller's Nothing
            ' check skips the assignment.
            clsError.ShowError(ex)

            Return Nothing

        End Try


    End Function

    ''' <summary>
    ''' Fills the string-array properties from repeated child elements, each with a relative XPath
    ''' of the form "Parent/Child"; only subtitles and tags also set a count.
    ''' </summary>
    Private Sub ScanMultiValues(ProfileNode As XmlNode)

        Dim temp() As String
        Dim nodeList As XmlNodeList

        ' One Try covers every list, so an exception while reading one list stops the lists after
        ' it in this method while keeping those already assigned.
        Try
            ' get genres
            nodeList = ProfileNode.SelectNodes("Genres/Genre")
            temp = BuildArray(nodeList)
            If Not temp Is Nothing Then Genres = temp

            ' get studios
            nodeList = ProfileNode.SelectNodes("Studios/Studio")
            temp = BuildArray(nodeList)
            If Not temp Is Nothing Then Studios = temp

            ' get mediacompanies
            nodeList = ProfileNode.SelectNodes("MediaCompanies/MediaCompany")
            temp = BuildArray(nodeList)
            If Not temp Is Nothing Then MediaCompanies = temp

            ' get Subtitles
            nodeList = ProfileNode.SelectNodes("Subtitles/Subtitle")
            temp = BuildArray(nodeList)
            If Not temp Is Nothing Then
                Subtitles = temp
                ' Count here is the LINQ extension on the array, giving its length; for three
                ' Subtitle elements this sets 3.
                NumberOfSubtitles = temp.Count
            End If

            ' get tags
            nodeList = ProfileNode.SelectNodes("Tags/Tag")
            ' Unlike the other lists, tags do not go through BuildArray: when the node list is
            ' empty, Tags becomes an empty array and NumberOfTags becomes 0 instead of keeping
            ' earlier values.
            If Not nodeList Is Nothing Then
                Dim list As New List(Of String)
                For Each node As XmlNode In nodeList
                    ' Reads the first attribute by position, so a Tag element with no attributes
                    ' throws here and ends the whole method, skipping the regions read below.
                    list.Add(node.Attributes(0).Value)
                Next
                Tags = list.ToArray
                NumberOfTags = list.Count
            End If

            ' get regions
            nodeList = ProfileNode.SelectNodes("Regions/Region")
            temp = BuildArray(nodeList)
            If Not temp Is Nothing Then Regions = temp

        Catch ex As Exception
            clsError.ShowError(ex)

        End Try

    End Sub


    ''' <summary>
    ''' Converts nested elements into helper objects: single elements go to one object each, and
    ''' repeated elements are looped into lists that become arrays together with their counts.
    ''' </summary>
    Private Sub ScanObjects(Profile As XmlNode)

        Dim fmt As clsFormat
        Dim formatnode As XmlNode

        Dim feat As clsFeatures
        Dim featuresnode As XmlNode

        Dim audiotracks As XmlNodeList
        Dim audiotracklist As List(Of clsAudioTrack)
        Dim audiotrack As clsAudioTrack

        Dim srpnode As XmlNode
        Dim amount As clsAmount

        Dim medianodes As XmlNode
        Dim banners As clsMediaBanners

        Dim actornodes As XmlNodeList
        Dim actorlist As List(Of clsActor)
        Dim actor As clsActor

        Dim dividerlist As List(Of clsDivider)
        Dim actordividernodes As XmlNodeList
        Dim creditdividernodes As XmlNodeList

        Dim crewnodes As XmlNodeList
        Dim creditlist As List(Of clsCredit)
        Dim credit As clsCredit
        Dim directorlist As List(Of String)

        Dim discnodes As XmlNodeList
        Dim disclist As List(Of clsDisc)
        Dim disc As clsDisc

        Dim purchaseinfonode As XmlNode
        Dim purchase As clsPurchaseInfo

        Dim eventnodes As XmlNodeList
        Dim eventlist As List(Of clsEvent)
        Dim [event] As clsEvent
        Dim watchedbylist As List(Of clsWatchedBy)
        Dim watched As clsWatchedBy
        Dim loaninfonode As XmlNode
        Dim loan As clsLoanInfo

        Dim locksnode As XmlNode
        Dim lockInfo As clsLocks

        Dim exclusionsnode As XmlNode
        Dim exclusionInfo As clsExclusions

        ' The sections run in a fixed order under a single Try, so an exception in any helper
        ' leaves every later section, down to exclusions, unset.
        Try
            ' format
            fmt = New clsFormat
            ' SelectSingleNode returns Nothing when the element is absent, and that Nothing is
            ' passed on to the helper as is; the same holds for Features, SRP, MediaBanners,
            ' PurchaseInfo, LoanInfo, Locks and Exclusions below.
            formatnode = Profile.SelectSingleNode("Format")
            fmt.SetFormat(formatnode)
            Me.Format = fmt
            fmt.Dispose()
            fmt = Nothing

            ' features
            feat = New clsFeatures
            featuresnode = Profile.SelectSingleNode("Features")
            feat.SetFeatures(featuresnode)
            Me.Features = feat
            feat.Dispose()
            feat = Nothing

            ' audiotracks
            audiotracks = Profile.SelectNodes("Audio/AudioTrack")
            audiotracklist = New List(Of clsAudioTrack)
            For Each node As XmlNode In audiotracks
                audiotrack = New clsAudioTrack
                audiotrack.SetAudioTrack(node)
                audiotracklist.Add(audiotrack)
                audiotrack.Dispose()
                audiotrack = Nothing
            Next
            Me.Audio = audiotracklist.ToArray
            Me.NumberOfAudiotracks = audiotracklist.Count

            ' srp
            srpnode = Profile.SelectSingleNode("SRP")
            amount = New clsAmount
            amount.SetAmount(srpnode)
            Me.SRP = amount
            amount.Dispose()
            amount = Nothing

            ' images
            medianodes = Profile.SelectSingleNode("MediaBanners")
            banners = New clsMediaBanners
            banners.SetMediaBanners(medianodes)
            Me.MediaBanners = banners
            banners.Dispose()
            banners = Nothing

            ' actors
            actornodes = Profile.SelectNodes("Actors/Actor")
            actorlist = New List(Of clsActor)
            For Each node As XmlNode In actornodes
                actor = New clsActor
                actor.SetActor(node)
                actorlist.Add(actor)
                actor.Dispose()
                actor = Nothing
            Next
            Me.Actors = actorlist.ToArray
            Me.NumberOfCast = actorlist.Count

            ' dividers
            dividerlist = New List(Of clsDivider)

            ' Dividers are picked up from both the cast and the crew lists so they can be kept in
            ' one array tagged "Cast" or "Crew".
            actordividernodes = Profile.SelectNodes("Actors/Divider")
            creditdividernodes = Profile.SelectNodes("Credits/Divider")

            For Each node As XmlNode In actordividernodes
                ' A divider without a Type attribute is skipped, as are "EndDiv" markers; checking
                ' for Nothing first stops the Value read from throwing.
                If Not node.Attributes("Type") Is Nothing AndAlso node.Attributes("Type").Value <> "EndDiv" Then
                    Dim divider As New clsDivider
                    divider.SetDivider(node, "Cast")
                    dividerlist.Add(divider)
                    divider.Dispose()
                    divider = Nothing
                End If
            Next
            For Each node As XmlNode In creditdividernodes
                If Not node.Attributes("Type") Is Nothing AndAlso node.Attributes("Type").Value <> "EndDiv" Then
                    Dim divider As New clsDivider
                    divider.SetDivider(node, "Crew")
                    dividerlist.Add(divider)
                    divider.Dispose()
                    divider = Nothing
                End If
            Next
            Me.Dividers = dividerlist.ToArray

            ' credits
            crewnodes = Profile.SelectNodes("Credits/Credit")
            creditlist = New List(Of clsCredit)
            directorlist = New List(Of String)
            For Each node As XmlNode In crewnodes
                credit = New clsCredit
                credit.SetCredit(node)
                creditlist.Add(credit)
                ' The director list is built from the parsed credit rather than the raw node, so
                ' it depends on SetCredit filling CreditSubtype and FullName.
                If credit.CreditSubtype = "Director" Then
                    directorlist.Add(credit.FullName)
                End If
                credit.Dispose()
                credit = Nothing
            Next
            ' For example, two director credits named A and B give "A, B"; with no directors,
            ' String.Join over an empty list gives an empty string.
            Me.Director = String.Join(", ", directorlist)
            Me.Credits = creditlist.ToArray
            Me.NumberOfCrew = creditlist.Count

            ' discs
            discnodes = Profile.SelectNodes("Discs/Disc")
            disclist = New List(Of clsDisc)
            For Each node As XmlNode In discnodes
                disc = New clsDisc
                disc.SetDisc(node)
                disclist.Add(disc)
                disc.Dispose()
                disc = Nothing
            Next
            Me.Discs = disclist.ToArray
            Me.NumberOfDiscs = disclist.Count

            ' purchase info
            purchaseinfonode = Profile.SelectSingleNode("PurchaseInfo")
            purchase = New clsPurchaseInfo
            purchase.SetPurchaseInfo(purchaseinfonode)
            Me.PurchaseInfo = purchase
            ' PurchasePrice is copied out of the parsed purchase info so it can be read directly
            ' as a top-level property.
            Me.PurchasePrice = purchase.PurchasePrice
            purchase.Dispose()
            purchase = Nothing

            ' events
            eventnodes = Profile.SelectNodes("Events/Event")
            eventlist = New List(Of clsEvent)
            watchedbylist = New List(Of clsWatchedBy)
            ' Each Event node yields a clsEvent, and "Watched" events also yield a clsWatchedBy
            ' read from the same node, so one node can feed both arrays.
            For Each node As XmlNode In eventnodes
                [event] = New clsEvent
                [event].SetEvent(node)
                eventlist.Add([event])
                If [event].EventType = "Watched" Then
                    watched = New clsWatchedBy
                    watched.SetWatchedBy(node)
                    watchedbylist.Add(watched)
                End If
                [event].Dispose()
                [event] = Nothing
            Next
            Me.Events = eventlist.ToArray
            Me.WatchedBy = watchedbylist.ToArray
            Me.NumberOfEvents = eventlist.Count


            ' loaninfo
            loaninfonode = Profile.SelectSingleNode("LoanInfo")
            loan = New clsLoanInfo
            loan.SetLoanInfo(loaninfonode)
            Me.LoanInfo = loan
            loan.Dispose()
            loan = Nothing

            ' locks
            locksnode = Profile.SelectSingleNode("Locks")
            lockInfo = New clsLocks
            lockInfo.SetLocks(locksnode)
            Me.Locks = lockInfo
            lockInfo.Dispose()
            lockInfo = Nothing

            ' exclusions
            exclusionsnode = Profile.SelectSingleNode("Exclusions")
            exclusionInfo = New clsExclusions
            exclusionInfo.SetExclusions(exclusionsnode)
            Me.Exclusions = exclusionInfo
            exclusionInfo.Dispose()
            exclusionInfo = Nothing


        Catch ex As Exception
            clsError.ShowError(ex)

        End Try


    End Sub

    ''' <summary>
    ''' Copies the text of each element named in m_SingleTags into the property of the same name.
    ''' </summary>
    Private Sub ScanSingleValues(ProfileNode As XmlNode)

        Dim node As XmlNode
        Dim value As String

        Try
            ' get single values
            For Each name As String In m_SingleTags
                ' The XPath is just the bare name, so only direct children of the profile node are
                ' matched.
                node = ProfileNode.SelectSingleNode(name)
                If Not node Is Nothing Then
                    value = node.InnerText
                    ' Empty or absent elements are skipped, so the property keeps its previous
                    ' value, which is the type default (Nothing, 0, False or DateTime.MinValue) on
                    ' a new object.
                    If value <> String.Empty Then
                        ' CallByName sets the property with a String argument, and Visual Basic
                        ' late binding converts it to the property's type; text that cannot be
                        ' converted, such as "abc" for an Integer property, throws and ends the
                        ' loop, leaving every later tag unset.
                        CallByName(Me, name, CallType.Set, value)
                    End If
                End If
            Next

        Catch ex As Exception
            clsError.ShowError(ex)

        End Try

    End Sub


    ''' <summary>
    ''' Reads values that need more than a text copy: media-type flags turned into labels, review
    ''' attributes rescaled, and box-set links turned into flags and a count.
    ''' </summary>
    Private Sub ScanSpecial(ProfileNode As XmlNode)

        Dim list As List(Of String)
        Dim hd, uhd, dvd, bluray As Boolean
        Dim reviewnode As XmlNode
        Dim reviews() As Double
        Dim boxsetnode As XmlNode
        Dim contentnodes As XmlNodeList

        Try
            ' The same list first collects media-type labels and is then reused for box-set
            ' contents, which is why it is cleared in between.
            list = New List(Of String)

            ' media types
            dvd = ProfileNode.SelectSingleNode("MediaTypes/DVD").InnerText
            hd = ProfileNode.SelectSingleNode("MediaTypes/HDDVD").InnerText
            bluray = ProfileNode.SelectSingleNode("MediaTypes/BluRay").InnerText
            ' UltraHD is checked for presence first, so a profile without that element still gets
            ' a media-type list with UltraHD treated as absent.
            If Not ProfileNode.SelectSingleNode("MediaTypes/UltraHD") Is Nothing Then
                uhd = ProfileNode.SelectSingleNode("MediaTypes/UltraHD").InnerText
            Else
                uhd = False
            End If

            ' For example, DVD and BluRay set to true with the others false give {"DVD", "Bluray"}
            ' and a count of 2.
            If dvd Then list.Add("DVD")
            If hd Then list.Add("HDDVD")
            If bluray Then list.Add("Bluray")
            If uhd Then list.Add("UltraHD")

            MediaTypes = list.ToArray
            NumberOfMediaTypes = list.Count
            list.Clear()

            ' reviews
            reviewnode = ProfileNode.SelectSingleNode("Review")
            ' ReDim with upper bound 3 gives four elements, indexes 0 to 3, one for each review
            ' attribute.
            ReDim reviews(3)
            For ctr As Integer = 0 To 3
                ' Attributes are read by position, not by name, so the order of attributes on the
                ' Review element decides which score lands in which slot; fewer than four
                ' attributes throws and skips the box-set section.
                reviews(ctr) = CInt(reviewnode.Attributes(ctr).Value)
                ' Only positive scores are rescaled, and "/" is floating-point division: 9 becomes
                ' 5, 4 becomes 2.5, 1 stays 1, and 0 stays 0.
                If reviews(ctr) > 0 Then
                    reviews(ctr) = (reviews(ctr) + 1) / 2
                End If
            Next
            ReviewMovie = reviews(0)
            ReviewVideo = reviews(1)
            ReviewAudio = reviews(2)
            ReviewExtras = reviews(3)
            Review = reviews

            ' box set
            boxsetnode = ProfileNode.SelectSingleNode("BoxSet")
            ' A missing BoxSet or Parent element throws here and leaves all box-set properties
            ' unset.
            BoxSetParent = boxsetnode.SelectSingleNode("Parent").InnerText
            contentnodes = boxsetnode.SelectNodes("Contents/Content")
            For Each node As XmlNode In contentnodes
                list.Add(node.InnerText)
            Next
            BoxSetContents = list.ToArray
            ' A profile can be both a parent and a child: it is a parent when it lists any Content
            ' entries and a child when its Parent text is not empty.
            IsBoxSetParent = list.Count > 0
            IsBoxSetChild = BoxSetParent <> String.Empty
            NumberOfBoxsetChildren = contentnodes.Count

        Catch ex As Exception
            clsError.ShowError(ex)

        End Try

    End Sub

    ' Methods

    Public Sub SetProfile(ProfileNode As XmlNode)

        ' Runs the four scans in order on the same node; each scan catches its own exceptions, so
        ' this outer handler only sees failures outside them, and a failing scan does not stop the
        ' scans after it.
        Try
            ScanSingleValues(ProfileNode)
            ScanMultiValues(ProfileNode)
            ScanSpecial(ProfileNode)
            ScanObjects(ProfileNode)

        Catch ex As Exception
            clsError.ShowError(ex)

        End Try

    End Sub


    ''' <summary>
    ''' Looks for "&lt;ID&gt;f.jpg" and "&lt;ID&gt;b.jpg" in ImageDirectory and stores their byte
    ''' lengths; when the directory does not exist, nothing is changed.
    ''' </summary>
    Public Sub ScanImages(ProfileNode As XmlNode, ImageDirectory As String)

        Dim profileId As String
        Dim file1, file2 As String
        Dim fileinfo1, fileinfo2 As IO.FileInfo
        Dim length1, length2 As Long

        Try
            If IO.Directory.Exists(ImageDirectory) Then
                ' The ID is read from the node rather than from the ID property, so this works
                ' even if SetProfile has not been called; a missing ID element throws and is
                ' reported.
                profileId = ProfileNode.SelectSingleNode("ID").InnerText
                file1 = String.Format("{0}\{1}f.jpg", ImageDirectory, profileId)
                file2 = String.Format("{0}\{1}b.jpg", ImageDirectory, profileId)

                If IO.File.Exists(file1) Then
                    fileinfo1 = New IO.FileInfo(file1)
                    length1 = fileinfo1.Length
                Else
                    ' A missing file counts as size 0, which also keeps FrontEqualsBack False when
                    ' there is no front image.
                    length1 = 0
                End If

                If IO.File.Exists(file2) Then
                    fileinfo2 = New IO.FileInfo(file2)
                    length2 = fileinfo2.Length
                Else
                    length2 = 0
                End If

                ' CInt throws an OverflowException for files larger than Integer.MaxValue bytes;
                ' it is caught below and leaves all three image properties unchanged.
                FrontImageSize = CInt(length1)
                BackImageSize = CInt(length2)
                ' Both images must be non-empty and the same size; for example, front 0 and back 0
                ' give False, and front 2048 and back 2048 give True.
                FrontEqualsBack = FrontImageSize > 0 AndAlso FrontImageSize = BackImageSize


            End If

        Catch ex As Exception
            clsError.ShowError(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Resolves GroupName as a property of this profile, then reads FieldName from it: for an array
    ''' property such as Actors, it returns an Object array with that field from every element in
    ''' order; for a single object such as Format, it returns the field's value.
    ''' </summary>
    Public Function GetField(GroupName As String, FieldName As String) As Object

        Dim group, item, value As Object
        Dim valuelist As List(Of Object)

        Try
            group = GetField(GroupName)
            ' An empty array property gives an empty Object array; a group that is Nothing reaches
            ' the Else branch and throws, which is reported and returns Nothing.
            If IsArray(group) Then
                valuelist = New List(Of Object)
                For Each item In CType(group, Array)
                    ' The property is looked up on each element's own runtime type, so the lookup
                    ' works for any element type that has a public FieldName property, and throws
                    ' when one lacks it.
                    value = item.GetType.GetProperty(FieldName).GetValue(item, Nothing)
                    valuelist.Add(value)
                Next
                Return valuelist.ToArray
            Else
                Return group.GetType.GetProperty(FieldName).GetValue(group, Nothing)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Reflection lookup of a public instance property by exact, case-sensitive name; an unknown
    ''' name makes GetProperty return Nothing, and the call on it throws, so the caller gets Nothing
    ''' after the error is shown.
    ''' </summary>
    Public Function GetField(FieldName As String) As Object

        Try
            Return Me.GetType.GetProperty(FieldName).GetValue(Me, Nothing)

        Catch ex As Exception
            clsError.ShowError(ex)
            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Releases nothing in the shown code and only records that disposal happened; calling it again
    ''' has no further effect.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposed Then
            ' Here is where you will place code responsible for freeing unmanaged resources.
        End If
        ' The flag is set on every call, whether or not the body above ran.
        Me.disposed = True
    End Sub


    ''' <summary>
    ''' Callers may dispose a profile right after use; properties remain readable afterwards because
    ''' nothing here clears them.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Calls the Dispose method in the preceding code.
        ' Set disposing to true since Dispose was called by code (not by the runtime).
        Dispose(True)
        ' Take this object off the finalization queue.
        GC.SuppressFinalize(Me)
    End Sub

End Class
