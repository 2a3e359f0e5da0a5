' Holds the purchase details of one item and fills them from an XML purchase-info element.
' SetPurchaseInfo reads each child element by name through the GetValue overloads and hands the
' price element to a clsAmount. It then builds the gift giver's name pair. Failures go to
' clsError.ShowError instead of reaching the caller, so a bad element leaves the object partly
' filled. Dispose only marks the instance as disposed.
Imports System.Xml

Public Class clsPurchaseInfo
    Implements IDisposable
    ''' <summary>
    ''' Set by Dispose(Boolean); nothing else in the class reads it.
    ''' </summary>
    Private disposed As Boolean = False
    Private _PurchasePrice As clsAmount 'in: <PurchasePrice/> out: clsAmount
    Private _PurchasePlace As String 'in: <PurchasePlace/> out: string
    Private _PurchasePlaceType As String 'in: <PurchasePlaceType/> out: string
    Private _PurchasePlaceWebsite As String 'in: <PurchasePlaceWebsite/> out: string
    Private _PurchaseDate As Date 'in: <PurchaseDate/> out: date
    Private _ReceivedAsGift As Boolean 'in: <ReceivedAsGift/> out: boolean
    ''' <summary>
    ''' Filled by SetPurchaseInfo as a two-element array, even when no GiftFrom element exists.
    ''' </summary>
    Private _GiftFrom As String() 'in: <GiftFrom FirstName="" LastName=""/> out: string()

    Public Property PurchasePrice() As clsAmount
        Get
            Return _PurchasePrice
        End Get
        Set(ByVal value As clsAmount)
            _PurchasePrice = value
        End Set
    End Property
    Public Property PurchasePlace() As String
        Get
            Return _PurchasePlace
        End Get
        Set(ByVal value As String)
            _PurchasePlace = value
        End Set
    End Property
    Public Property PurchasePlaceType() As String
        Get
            Return _PurchasePlaceType
        End Get
        Set(ByVal value As String)
            _PurchasePlaceType = value
        End Set
    End Property
    Public Property PurchasePlaceWebsite() As String
        Get
            Return _PurchasePlaceWebsite
        End Get
        Set(ByVal value As String)
            _PurchasePlaceWebsite = value
        End Set
    End Property
    Public Property PurchaseDate() As Date
        Get
            Return _PurchaseDate
        End Get
        Set(ByVal value As Date)
            _PurchaseDate = value
        End Set
    End Property
    Public Property ReceivedAsGift() As Boolean
        Get
            Return _ReceivedAsGift
        End Get
        Set(ByVal value As Boolean)
            _ReceivedAsGift = value
        End Set
    End Property
    Public Property GiftFrom() As String()
        Get
            Return _GiftFrom
        End Get
        Set(ByVal value As String())
            _GiftFrom = value
        End Set
    End Property

    Public Sub SetPurchaseInfo(ByVal PurchaseInfo As XmlNode)
        ' Any exception is reported and swallowed, so properties assigned before the failing step
        ' keep their new values and later ones keep their old values.
        Try
            'If null
            If PurchaseInfo Is Nothing Then
                Return
            End If
            Dim PurchasePriceNode As XmlNode = PurchaseInfo.SelectSingleNode("PurchasePrice")
            Dim GiftFromNode As XmlNode = PurchaseInfo.SelectSingleNode("GiftFrom")
            Me.PurchasePlace = GetValue(PurchaseInfo, "PurchasePlace")
            Me.PurchasePlaceType = GetValue(PurchaseInfo, "PurchasePlaceType")
            Me.PurchasePlaceWebsite = GetValue(PurchaseInfo, "PurchasePlaceWebsite")
            ' A missing or empty PurchaseDate element yields the default string instead, and the
            ' string is then converted implicitly to Date; text that cannot convert throws into
            ' the Catch below.
            Me.PurchaseDate = GetValue(PurchaseInfo, "PurchaseDate", "#12:00:00 AM#")
            ' A missing or empty element reads False; other text that does not convert throws
            ' before price and gift giver are set.
            Me.ReceivedAsGift = GetFlag(PurchaseInfo, "ReceivedAsGift")
            Dim amount As New clsAmount
            ' PurchasePriceNode is Nothing when the element is absent.
            amount.SetAmount(PurchasePriceNode)
            Me.PurchasePrice = amount
            amount.Dispose()
            amount = Nothing
            ' A missing GiftFrom element or attribute gives an empty name. Index 0 holds the first
            ' name and index 1 the last name.
            Me.GiftFrom = New String() {GetAttribute(GiftFromNode, "FirstName"), GetAttribute(GiftFromNode, "LastName")}
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' A present but empty element is treated like a missing one. For example,
    ''' &lt;PurchaseDate/&gt; and no element at all both return DefaultValue.
    ''' </summary>
    Private Function GetValue(ByVal Node As XmlNode, ByVal NodeName As String, ByVal DefaultValue As String) As String
        Dim sResult As String = GetValue(Node, NodeName)
        If sResult = String.Empty Then
            sResult = DefaultValue
        End If
        Return sResult
    End Function
    ''' <summary>
    ''' A plain name passed to SelectSingleNode matches only direct child elements, and only the
    ''' first match is read. InnerText joins all descendant text.
    ''' </summary>
    Private Function GetValue(ByVal Node As XmlNode, ByVal NodeName As String) As String
        Try
            Dim sResult As String = String.Empty
            Dim CurrentValue As XmlNode = Node.SelectSingleNode(NodeName)
            If Not CurrentValue Is Nothing Then
                sResult = CurrentValue.InnerText
            End If
            Return sResult
        Catch ex As Exception
            ' Reached when Node is Nothing, because SelectSingleNode then throws.
            clsError.ShowError(ex)
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' No resources are released; the call only records that disposal happened, and repeated calls
    ''' are harmless.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
        End If
        Me.disposed = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
