' Keeps the program's user settings in shared properties and stores them under a per-user registry
' key. Load reads every value, using a default when it is missing, and converts it to the
' property's type. Save writes each property back, mostly as text that Load can parse again. Load
' must run before Save, because only Load creates the key and Save opens it expecting it to exist.
' Genre and accessory choices are nullable Booleans whose empty-string form stands for the third
' state, and the IP address can be detected from the local network route instead of read from
' storage.
Option Explicit On
Option Strict On

Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System.Net

Public Class clsSettings

#Region " Private Declarations"

    ''' <summary>
    ''' Relative to HKEY_CURRENT_USER, so each Windows user gets a separate set of settings; Load
    ''' creates this key and Save only opens it.
    ''' </summary>
    Private Const cRegKey As String = "Software\Example Author\BoxSetInfo"

    ''' <summary>
    ''' The constants below are registry value names; renaming one makes Load miss the stored value
    ''' and fall back to its default, while Save writes under the new name.
    ''' </summary>
    Private Const cEdit As String = "Edit"
    Private Const cShowPopup As String = "ShowPopup"
    Private Const cRuntimePermille As String = "RuntimePermille"
    Private Const cExclusion As String = "Exclusion"
    Private Const cUseHttpJolie As String = "UseHttpJolie"
    Private Const cUseLocalIP As String = "UseLocalIP"
    Private Const cIpAddress As String = "IpAddress"
    Private Const cPortNum As String = "PortNum"

    Private Const cDiscIds As String = "DiscIds"
    Private Const cEasterEggs As String = "EasterEggs"
    Private Const cCredits As String = "Credits"
    Private Const cSubtitles As String = "Subtitles"
    Private Const cAudio As String = "Audio"
    Private Const cFeatures As String = "Features"
    Private Const cProdYear As String = "ProdYear"
    Private Const cRuntime As String = "Runtime"
    Private Const cInvalidIDs As String = "InvalidIDs"
    Private Const cOptional As String = "Optional"

    Private Const cVideo As String = "Video"
    Private Const cDimensions As String = "Dimensions"
    Private Const cColor As String = "Color"
    Private Const cDynamic As String = "Dynamic"

    Private Const cGenres As String = "Genres"
    Private Const cCoO As String = "CoO"
    Private Const cStudios As String = "Studios"
    Private Const cAccessories As String = "Accessories"

    Private Const cAction As String = "Action"
    Private Const cAdult As String = "Adult"
    Private Const cAdventure As String = "Adventure"
    Private Const cAnimation As String = "Animation"
    Private Const cAnime As String = "Anime"
    ''' <summary>
    ''' The apostrophe is part of the stored value name, so it must stay as it is for existing data
    ''' to be read.
    ''' </summary>
    Private Const cChildrens As String = "Children's"
    Private Const cClassic As String = "Classic"
    Private Const cComedy As String = "Comedy"
    Private Const cCrime As String = "Crime"
    Private Const cDisaster As String = "Disaster"
    Private Const cDocumentary As String = "Documentary"
    Private Const cDrama As String = "Drama"
    Private Const cFamily As String = "Family"
    Private Const cFantasy As String = "Fantasy"
    Private Const cFilmNoir As String = "FilmNoir"
    Private Const cHorror As String = "Horror"
    Private Const cMartialArts As String = "MartialArts"
    Private Const cMusic As String = "Music"
    Private Const cMusical As String = "Musical"
    Private Const cRomance As String = "Romance"
    Private Const cScienceFiction As String = "ScienceFiction"
    Private Const cSpecialInterest As String = "SpecialInterest"
    Private Const cSports As String = "Sports"
    Private Const cSuspenseThriller As String = "SuspenseThriller"
    Private Const cTelevision As String = "Television"
    Private Const cWar As String = "War"
    Private Const cWestern As String = "Western"


#End Region

#Region " Variables"
    ''' <summary>
    ''' Neither Load nor Save reads or writes these two lists.
    ''' </summary>
    Public Shared GenreExcludeList As New List(Of String)
    Public Shared GenreIncludeList As New List(Of String)

#End Region
#Region " Properties"

    ''' <summary>
    ''' Section toggles loaded as plain Booleans; Load defaults all of them to True except Optional
    ''' and Dynamic, which default to False.
    ''' </summary>
    Public Shared Property Audio As Boolean
    Public Shared Property Color As Boolean
    Public Shared Property CoO As Boolean
    Public Shared Property Credits As Boolean
    Public Shared Property Dimensions As Boolean
    Public Shared Property DiscIds As Boolean
    Public Shared Property Dynamic As Boolean
    Public Shared Property EasterEggs As Boolean
    Public Shared Property Features As Boolean
    Public Shared Property Genres As Boolean
    Public Shared Property InvalidIDs As Boolean
    Public Shared Property ProdYear As Boolean
    Public Shared Property RunTime As Boolean
    Public Shared Property Studios As Boolean
    Public Shared Property Subtitles As Boolean
    Public Shared Property Video As Boolean
    ''' <summary>
    ''' Bracketed because Optional is a Visual Basic keyword.
    ''' </summary>
    Public Shared Property [Optional] As Boolean

    Public Shared Property EditOnDoubleClick As Boolean
    Public Shared Property ExclusionTag As String
    Public Shared Property IpAddress As String
    Public Shared Property PortNum As Integer
    ''' <summary>
    ''' Stored as a registry DWORD, unlike PortNum, which is saved as text; 0 is also Load's
    ''' default.
    ''' </summary>
    Public Shared Property RuntimePerMille As Integer = 0
    Public Shared Property ShowPopup As Boolean
    Public Shared Property UseHTTPJolie As Boolean
    Public Shared Property UseLocalIP As Boolean

    ''' <summary>
    ''' Nullable, so each has three states: True, False or Nothing. Nothing is saved as an empty
    ''' string and read back as Nothing by GetThreeState, while a value that was never saved loads
    ''' as True.
    ''' </summary>
    Public Shared Property Accessories As Boolean?
    Public Shared Property Action As Boolean?
    Public Shared Property Adult As Boolean?
    Public Shared Property Adventure As Boolean?
    Public Shared Property Animation As Boolean?
    Public Shared Property Anime As Boolean?
    Public Shared Property Childrens As Boolean?
    Public Shared Property Classic As Boolean?
    Public Shared Property Comedy As Boolean?
    Public Shared Property Crime As Boolean?
    Public Shared Property Disaster As Boolean?
    Public Shared Property Documentary As Boolean?
    Public Shared Property Drama As Boolean?
    Public Shared Property Family As Boolean?
    Public Shared Property Fantasy As Boolean?
    Public Shared Property FilmNoir As Boolean?
    Public Shared Property Horror As Boolean?
    Public Shared Property MartialArts As Boolean?
    Public Shared Property Music As Boolean?
    Public Shared Property Musical As Boolean?
    Public Shared Property Romance As Boolean?
    Public Shared Property ScienceFiction As Boolean?
    Public Shared Property SpecialInterest As Boolean?
    Public Shared Property Sports As Boolean?
    Public Shared Property SuspenseThriller As Boolean?
    Public Shared Property Television As Boolean?
    Public Shared Property War As Boolean?
    Public Shared Property Western As Boolean?

#End Region
#Region " Methods"

    ''' <summary>
    ''' Finds the address of the local interface that routes toward the outside network. Connecting
    ''' a datagram socket sends no packet; it only binds the socket to the interface that route
    ''' would use, and LocalEndPoint then reports that interface's address rather than a loopback
    ''' address.
    ''' </summary>
    Public Shared Function GetIpAddress() As String
        Dim IpAddress As String
        Using s As Socket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.IP)
            ' With no usable route this throws a SocketException. Inside Load, that skips every
            ' setting after this point; Load calls it only when the address is to be detected.
            s.Connect("8.8.8.8", 65530)
            ' The cast holds because an InterNetwork socket's local end point is an IPEndPoint.
            Dim endPoint As IPEndPoint = CType(s.LocalEndPoint, IPEndPoint)
            IpAddress = endPoint.Address.ToString()
        End Using

        Return IpAddress
    End Function

    ''' <summary>
    ''' Reads one three-state value. The default "True" covers a missing entry, an empty string
    ''' leaves the result Nothing, and any other text goes through CBool. For example, "False" gives
    ''' False and "" gives Nothing. Text that CBool cannot parse throws, which ends Load at its
    ''' Catch.
    ''' </summary>
    Private Shared Function GetThreeState(Name As String, RegKey As RegistryKey) As Boolean?

        GetThreeState = Nothing
        Dim vValue As String = CStr(RegKey.GetValue(Name, "True"))
        If vValue <> String.Empty Then
            GetThreeState = CBool(vValue)
        End If

    End Function

    ''' <summary>
    ''' Fills every shared property from the registry in a fixed order. Any exception, such as
    ''' unparseable text, stops the sequence, so properties after the failing one keep whatever
    ''' values they already had.
    ''' </summary>
    Public Shared Sub Load()

        Try
            ' CreateSubKey opens the key, or creates it empty on first run, in which case every
            ' GetValue below returns its default.
            Using RegKey As RegistryKey = Registry.CurrentUser.CreateSubKey(cRegKey)

                With RegKey
                    ' Booleans are kept as text; when the value is missing, the string default is
                    ' passed to CBool instead, so here a fresh install yields False.
                    EditOnDoubleClick = CBool(.GetValue(cEdit, "False"))
                    ShowPopup = CBool(.GetValue(cShowPopup, "True"))
                    ' CInt accepts both the DWORD that Save writes and the integer default of 0.
                    RuntimePerMille = CInt(.GetValue(cRuntimePermille, 0))
                    ExclusionTag = CStr(.GetValue(cExclusion, String.Empty))

                    UseHTTPJolie = CBool(.GetValue(cUseHttpJolie, "True"))
                    ' With UseLocalIP set, the address is detected on each load and any saved
                    ' address is ignored.
                    UseLocalIP = CBool(.GetValue(cUseLocalIP, "True"))
                    If UseLocalIP Then
                        IpAddress = GetIpAddress()
                    Else
                        ' Detection runs only when no address was saved.
                        IpAddress = CStr(.GetValue(cIpAddress))
                        ' Save stores an empty string when IpAddress is Nothing, and an empty
                        ' stored string is not Nothing, so this check only applies when the value
                        ' has never been written.
                        If IpAddress Is Nothing Then IpAddress = GetIpAddress()
                    End If
                    ' PortNum is saved as text, which CInt converts back; 41415 applies only when
                    ' the value is absent.
                    PortNum = CInt(.GetValue(cPortNum, 41415))

                    DiscIds = CBool(.GetValue(cDiscIds, "True"))
                    EasterEggs = CBool(.GetValue(cEasterEggs, "True"))
                    Credits = CBool(.GetValue(cCredits, "True"))
                    Subtitles = CBool(.GetValue(cSubtitles, "True"))
                    Audio = CBool(.GetValue(cAudio, "True"))
                    Features = CBool(.GetValue(cFeatures, "True"))
                    ProdYear = CBool(.GetValue(cProdYear, "True"))
                    RunTime = CBool(.GetValue(cRuntime, "True"))
                    InvalidIDs = CBool(.GetValue(cInvalidIDs, "True"))
                    [Optional] = CBool(.GetValue(cOptional, "False"))

                    CoO = CBool(.GetValue(cCoO, "True"))
                    Genres = CBool(.GetValue(cGenres, "True"))
                    Video = CBool(.GetValue(cVideo, "True"))
                    Dimensions = CBool(.GetValue(cDimensions, "True"))
                    Color = CBool(.GetValue(cColor, "True"))
                    Studios = CBool(.GetValue(cStudios, "True"))
                    Dynamic = CBool(.GetValue(cDynamic, "False"))

                    ' The three-state reads pass the open key explicitly, since GetThreeState is a
                    ' separate method and cannot use the With block.
                    Accessories = GetThreeState(cAccessories, RegKey)

                    Action = GetThreeState(cAction, RegKey)
                    Adult = GetThreeState(cAdult, RegKey)
                    Adventure = GetThreeState(cAdventure, RegKey)
                    Animation = GetThreeState(cAnimation, RegKey)
                    Anime = GetThreeState(cAnime, RegKey)
                    Childrens = GetThreeState(cChildrens, RegKey)
                    Classic = GetThreeState(cClassic, RegKey)
                    Comedy = GetThreeState(cComedy, RegKey)
                    Crime = GetThreeState(cCrime, RegKey)
                    Disaster = GetThreeState(cDisaster, RegKey)
                    Documentary = GetThreeState(cDocumentary, RegKey)
                    Drama = GetThreeState(cDrama, RegKey)
                    Family = GetThreeState(cFamily, RegKey)
                    Fantasy = GetThreeState(cFantasy, RegKey)
                    FilmNoir = GetThreeState(cFilmNoir, RegKey)
                    Horror = GetThreeState(cHorror, RegKey)
                    MartialArts = GetThreeState(cMartialArts, RegKey)
                    Music = GetThreeState(cMusic, RegKey)
                    Musical = GetThreeState(cMusical, RegKey)
                    Romance = GetThreeState(cRomance, RegKey)
                    ScienceFiction = GetThreeState(cScienceFiction, RegKey)
                    SpecialInterest = GetThreeState(cSpecialInterest, RegKey)
                    Sports = GetThreeState(cSports, RegKey)
                    SuspenseThriller = GetThreeState(cSuspenseThriller, RegKey)
                    Television = GetThreeState(cTelevision, RegKey)
                    War = GetThreeState(cWar, RegKey)
                    Western = GetThreeState(cWestern, RegKey)

                End With
            End Using

        Catch ex As Exception
            ' The exception is handed to clsError.ShowError here instead of reaching Load's
            ' caller.
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Writes all persisted properties back under the key Load created. OpenSubKey returns Nothing
    ''' when the key is missing, so Save depends on Load having run at least once for this user.
    ''' </summary>
    Public Shared Sub Save()

        Try
            Using RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey(cRegKey, True)

                With RegKey
                    ' Booleans are written as their ToString text, "True" or "False", which CBool
                    ' in Load parses back.
                    .SetValue(cEdit, EditOnDoubleClick.ToString)
                    .SetValue(cShowPopup, ShowPopup.ToString)
                    ' The explicit DWord kind keeps this one value numeric in the registry, unlike
                    ' the text values around it.
                    .SetValue(cRuntimePermille, RuntimePerMille, RegistryValueKind.DWord)
                    .SetValue(cExclusion, ExclusionTag)

                    .SetValue(cUseHttpJolie, UseHTTPJolie.ToString)
                    .SetValue(cUseLocalIP, UseLocalIP.ToString)
                    ' If() turns a Nothing address into an empty string, because SetValue rejects
                    ' a null value.
                    .SetValue(cIpAddress, If(IpAddress, String.Empty))
                    .SetValue(cPortNum, PortNum.ToString)

                    .SetValue(cDiscIds, DiscIds.ToString)
                    .SetValue(cEasterEggs, EasterEggs.ToString)
                    .SetValue(cCredits, Credits.ToString)
                    .SetValue(cSubtitles, Subtitles.ToString)
                    .SetValue(cAudio, Audio.ToString)
                    .SetValue(cFeatures, Features.ToString)
                    .SetValue(cProdYear, ProdYear.ToString)
                    .SetValue(cRuntime, RunTime.ToString)
                    .SetValue(cInvalidIDs, InvalidIDs.ToString)
                    .SetValue(cOptional, [Optional].ToString)

                    .SetValue(cVideo, Video.ToString)
                    .SetValue(cDimensions, Dimensions.ToString)
                    .SetValue(cColor, Color.ToString)

                    .SetValue(cDynamic, Dynamic.ToString)

                    .SetValue(cGenres, Genres.ToString)
                    .SetValue(cCoO, CoO.ToString)
                    .SetValue(cStudios, Studios.ToString)

                    ' Nullable ToString yields "True", "False", or an empty string when the value
                    ' is Nothing, matching the three cases GetThreeState reads back.
                    .SetValue(cAccessories, Accessories.ToString)

                    .SetValue(cAction, Action.ToString)
                    .SetValue(cAdult, Adult.ToString)
                    .SetValue(cAdventure, Adventure.ToString)
                    .SetValue(cAnimation, Animation.ToString)
                    .SetValue(cAnime, Anime.ToString)
                    .SetValue(cChildrens, Childrens.ToString)
                    .SetValue(cClassic, Classic.ToString)
                    .SetValue(cComedy, Comedy.ToString)
                    .SetValue(cCrime, Crime.ToString)
                    .SetValue(cDisaster, Disaster.ToString)
                    .SetValue(cDocumentary, Documentary.ToString)
                    .SetValue(cDrama, Drama.ToString)
                    .SetValue(cFamily, Family.ToString)
                    .SetValue(cFantasy, Fantasy.ToString)
                    .SetValue(cFilmNoir, FilmNoir.ToString)
                    .SetValue(cHorror, Horror.ToString)
                    .SetValue(cMartialArts, MartialArts.ToString)
                    .SetValue(cMusic, Music.ToString)
                    .SetValue(cMusical, Musical.ToString)
                    .SetValue(cRomance, Romance.ToString)
                    .SetValue(cScienceFiction, ScienceFiction.ToString)
                    .SetValue(cSpecialInterest, SpecialInterest.ToString)
                    .SetValue(cSports, Sports.ToString)
                    .SetValue(cSuspenseThriller, SuspenseThriller.ToString)
                    .SetValue(cTelevision, Television.ToString)
                    .SetValue(cWar, War.ToString)
                    .SetValue(cWestern, Western.ToString)
                End With
            End Using

        Catch ex As Exception
            ' The exception goes to clsError.ShowError here, so the caller of Save does not
            ' receive it.
            clsError.ShowError(ex)
        End Try

    End Sub

#End Region
End Class
