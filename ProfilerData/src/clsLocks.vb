' Holds 22 independent Boolean lock flags and fills them from the child elements of one XML node.
' SetLocks is the only code here that sets them in bulk. It reads each flag through GetValue and
' assigns it to the public property of the same name. Read and conversion errors go to
' clsError.ShowError instead of propagating. The IDisposable support has no resources to release
' and only records that Dispose has run.
Imports System.Xml

Public Class clsLocks
    Implements IDisposable

#Region "Private Variables"

    ''' <summary>
    ''' Set by Dispose(Boolean) and read only there, so a second Dispose call sees it and skips the
    ''' empty cleanup block.
    ''' </summary>
    Private disposed As Boolean = False
#End Region

#Region "Private Properties"

    ''' <summary>
    ''' Backing fields for the public properties. As Boolean fields they start False, so every flag
    ''' reads False until SetLocks or a setter changes it.
    ''' </summary>
    Private _Entire As Boolean
    Private _Covers As Boolean
    Private _Title As Boolean
    Private _MediaType As Boolean
    Private _Overview As Boolean
    Private _Regions As Boolean
    Private _Genres As Boolean
    Private _SRP As Boolean
    Private _Studios As Boolean
    Private _DiscInformation As Boolean
    Private _Cast As Boolean
    Private _Crew As Boolean
    Private _Features As Boolean
    Private _AudioTracks As Boolean
    Private _Subtitles As Boolean
    Private _EasterEggs As Boolean
    Private _RunningTime As Boolean
    Private _ReleaseDate As Boolean
    Private _ProductionYear As Boolean
    Private _CaseType As Boolean
    Private _VideoFormats As Boolean
    Private _Rating As Boolean
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Each property only stores its own field, so setting Entire leaves the other 21 flags as they
    ''' are.
    ''' </summary>
    Public Property Entire() As Boolean
        Get
            Return _Entire
        End Get
        Set(ByVal value As Boolean)
            _Entire = value
        End Set
    End Property
    Public Property Covers() As Boolean
        Get
            Return _Covers
        End Get
        Set(ByVal value As Boolean)
            _Covers = value
        End Set
    End Property
    Public Property Title() As Boolean
        Get
            Return _Title
        End Get
        Set(ByVal value As Boolean)
            _Title = value
        End Set
    End Property
    Public Property MediaType() As Boolean
        Get
            Return _MediaType
        End Get
        Set(ByVal value As Boolean)
            _MediaType = value
        End Set
    End Property
    Public Property Overview() As Boolean
        Get
            Return _Overview
        End Get
        Set(ByVal value As Boolean)
            _Overview = value
        End Set
    End Property
    Public Property Regions() As Boolean
        Get
            Return _Regions
        End Get
        Set(ByVal value As Boolean)
            _Regions = value
        End Set
    End Property
    Public Property Genres() As Boolean
        Get
            Return _Genres
        End Get
        Set(ByVal value As Boolean)
            _Genres = value
        End Set
    End Property
    Public Property SRP() As Boolean
        Get
            Return _SRP
        End Get
        Set(ByVal value As Boolean)
            _SRP = value
        End Set
    End Property
    Public Property Studios() As Boolean
        Get
            Return _Studios
        End Get
        Set(ByVal value As Boolean)
            _Studios = value
        End Set
    End Property
    Public Property DiscInformation() As Boolean
        Get
            Return _DiscInformation
        End Get
        Set(ByVal value As Boolean)
            _DiscInformation = value
        End Set
    End Property
    Public Property Cast() As Boolean
        Get
            Return _Cast
        End Get
        Set(ByVal value As Boolean)
            _Cast = value
        End Set
    End Property
    Public Property Crew() As Boolean
        Get
            Return _Crew
        End Get
        Set(ByVal value As Boolean)
            _Crew = value
        End Set
    End Property
    Public Property Features() As Boolean
        Get
            Return _Features
        End Get
        Set(ByVal value As Boolean)
            _Features = value
        End Set
    End Property
    Public Property AudioTracks() As Boolean
        Get
            Return _AudioTracks
        End Get
        Set(ByVal value As Boolean)
            _AudioTracks = value
        End Set
    End Property
    Public Property Subtitles() As Boolean
        Get
            Return _Subtitles
        End Get
        Set(ByVal value As Boolean)
            _Subtitles = value
        End Set
    End Property
    Public Property EasterEggs() As Boolean
        Get
            Return _EasterEggs
        End Get
        Set(ByVal value As Boolean)
            _EasterEggs = value
        End Set
    End Property
    Public Property RunningTime() As Boolean
        Get
            Return _RunningTime
        End Get
        Set(ByVal value As Boolean)
            _RunningTime = value
        End Set
    End Property
    Public Property ReleaseDate() As Boolean
        Get
            Return _ReleaseDate
        End Get
        Set(ByVal value As Boolean)
            _ReleaseDate = value
        End Set
    End Property
    Public Property ProductionYear() As Boolean
        Get
            Return _ProductionYear
        End Get
        Set(ByVal value As Boolean)
            _ProductionYear = value
        End Set
    End Property
    Public Property CaseType() As Boolean
        Get
            Return _CaseType
        End Get
        Set(ByVal value As Boolean)
            _CaseType = value
        End Set
    End Property
    Public Property VideoFormats() As Boolean
        Get
            Return _VideoFormats
        End Get
        Set(ByVal value As Boolean)
            _VideoFormats = value
        End Set
    End Property
    Public Property Rating() As Boolean
        Get
            Return _Rating
        End Get
        Set(ByVal value As Boolean)
            _Rating = value
        End Set
    End Property
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Each flag is reassigned from its own child name, so a flag that was True before becomes
    ''' False if that child is missing from this node.
    ''' </summary>
    Public Sub SetLocks(ByVal Locks As XmlNode)
        Try
            ' A Nothing node skips every assignment, so all flags keep whatever values they
            ' already had rather than being reset.
            If Locks IsNot Nothing Then
                ' GetValue gives each flag on its own, so a missing, empty or unreadable one
                ' reads False and the flags below it are still read.
                Entire = GetValue(Locks, "Entire")
                Covers = GetValue(Locks, "Covers")
                Title = GetValue(Locks, "Title")
                MediaType = GetValue(Locks, "MediaType")
                Overview = GetValue(Locks, "Overview")
                Regions = GetValue(Locks, "Regions")
                Genres = GetValue(Locks, "Genres")
                SRP = GetValue(Locks, "SRP")
                Studios = GetValue(Locks, "Studios")
                DiscInformation = GetValue(Locks, "DiscInformation")
                Cast = GetValue(Locks, "Cast")
                Crew = GetValue(Locks, "Crew")
                Features = GetValue(Locks, "Features")
                AudioTracks = GetValue(Locks, "AudioTracks")
                Subtitles = GetValue(Locks, "Subtitles")
                EasterEggs = GetValue(Locks, "EasterEggs")
                RunningTime = GetValue(Locks, "RunningTime")
                ReleaseDate = GetValue(Locks, "ReleaseDate")
                ProductionYear = GetValue(Locks, "ProductionYear")
                CaseType = GetValue(Locks, "CaseType")
                VideoFormats = GetValue(Locks, "VideoFormats")
                Rating = GetValue(Locks, "Rating")
            End If
        Catch ex As Exception
            ' GetValue catches its own errors, so this handler only sees failures that happen
            ' outside those calls. Flags already assigned before such a failure keep their new
            ' values.
            clsError.ShowError(ex)
        End Try
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Converts the inner text of the first child matching NodeName to a Boolean: True or False in
    ''' any case, or a number where zero means False. A missing or empty child gives False.
    ''' NodeName is used as an XPath relative to Node, so a plain name only matches direct child
    ''' elements.
    ''' </summary>
    Private Function GetValue(ByVal Node As XmlNode, ByVal NodeName As String) As Boolean
        Try
            ' Starting from an empty string lets a missing child fall through to the empty check
            ' below and give False without calling CBool.
            Dim ret As String = String.Empty
            Dim nodRet As XmlNode
            ' SelectSingleNode returns only the first match, so a duplicate child after it is
            ' ignored.
            nodRet = Node.SelectSingleNode(NodeName)
            If nodRet IsNot Nothing Then ret = nodRet.InnerText
            ' AndAlso short-circuits, so CBool never sees an empty string. For example, "2" gives
            ' True and "0" gives False. "yes" makes CBool throw InvalidCastException, which the
            ' Catch turns into False.
            Return ret <> String.Empty AndAlso CBool(ret)
        Catch ex As Exception
            ' The error is shown once for each bad flag, and SetLocks still goes on to read the
            ' remaining children.
            clsError.ShowError(ex)
            Return False
        End Try
    End Function

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' There are no managed or unmanaged resources, so the disposing branch is empty. Any cleanup
    ''' added there runs only on the first call, because disposed is checked first.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
            End If
        End If
        ' Set on every call, including repeat calls, which has no further effect.
        Me.disposed = True
    End Sub

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' The class declares no finalizer, so this call follows the standard dispose pattern and
        ' changes nothing for the garbage collector here.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
