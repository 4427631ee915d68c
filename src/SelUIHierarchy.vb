''' <summary>
''' Wraps an api.ISelHierarchy with its name, version, valid-to date and display caption. One shared
''' instance stands for the flat list, and IsFlatList recognises it by reference. The public
''' constructor copies the wrapped hierarchy's fields and builds the caption through SelUIUtil.
''' ChangeDisplayMode later rebuilds the caption for a SelUIDisplayMode, and ToString returns the
''' caption so list controls show it.
''' </summary>
Friend Class SelUIHierarchy

#Region "private constants"
    Private Const gcListHierarchyName As String = "1LIST_HIERARCHY"
#End Region

#Region "private Attributes"
    Private mName As String
    Private mVersion As String
    Private mDateTo As Date
    Private mCaption As String
    Private mFullHierarchy As api.ISelHierarchy
    Private mInfoObject As api.ISelInfoObject
    Private mHierVerCollection As Collection
    Private Shared mListHierarchy As SelUIHierarchy
#End Region

#Region "constructors"

    ''' <summary>
    ''' Runs once, before the class is first used. The flat-list instance gets a fixed name, a
    ''' caption built from SELTexts.FlatList and an empty version collection. It has no full
    ''' hierarchy, version or date.
    ''' </summary>
    Shared Sub New()
        mListHierarchy = New SelUIHierarchy
        mListHierarchy.mName = gcListHierarchyName
        mListHierarchy.mCaption = "( " & api.SELTexts.FlatList & " )"
        mListHierarchy.mHierVerCollection = New Collection
    End Sub

    ''' <summary>
    ''' Private, so only the shared constructor can build a hierarchy without a full hierarchy.
    ''' </summary>
    Private Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal pFullHierarchy As api.ISelHierarchy, ByVal pInfoObject As api.ISelInfoObject)
        MyBase.New()
        mName = pFullHierarchy.TechName
        mVersion = pFullHierarchy.Version
        ' The valid-to date of the full hierarchy (internal yyyyMMdd), when it has one.
        If pFullHierarchy.DateTo IsNot Nothing AndAlso pFullHierarchy.DateTo.Trim() <> "" Then
            ' When DateTo is Nothing or blank, mDateTo stays at Date.MinValue. Otherwise
            ' ParseExact throws FormatException unless the converted string matches yyyyMMdd
            ' exactly.
            mDateTo = Date.ParseExact(api.SELConvert.ToDateFormat(pFullHierarchy.DateTo, "yyyyMMdd"), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
        End If
        mInfoObject = pInfoObject
        mHierVerCollection = New Collection

        mCaption = SelUIUtil.GetVarHierText(SelUIUtil.ToHierarchySelectionValue(pFullHierarchy, pInfoObject, False))
        mFullHierarchy = pFullHierarchy
    End Sub
#End Region

#Region "Properties"
    Public Property HierVersionCollection() As Collection
        Get
            HierVersionCollection = mHierVerCollection
        End Get
        Set(ByVal value As Collection)
            mHierVerCollection = value
        End Set
    End Property
    Public ReadOnly Property Name() As String
        Get
            Name = mName
        End Get
    End Property
    Public ReadOnly Property Version() As String
        Get
            Version = mVersion
        End Get
    End Property

    Public ReadOnly Property DateToAsString() As String
        Get
            ' Date.ToString uses the current culture's format and includes the time, so this text
            ' differs between cultures.
            DateToAsString = mDateTo.ToString
        End Get
    End Property

    Public ReadOnly Property DateTo() As Date
        Get
            DateTo = mDateTo
        End Get
    End Property

    Public ReadOnly Property Caption() As String
        Get
            Caption = mCaption
        End Get
    End Property

    Public ReadOnly Property FullHierarchy() As api.ISelHierarchy
        Get
            FullHierarchy = mFullHierarchy
        End Get
    End Property

    Public Shared ReadOnly Property ListHierarchy() As SelUIHierarchy
        Get
            ListHierarchy = mListHierarchy
        End Get
    End Property
#End Region

#Region "Methods"
    Public Overrides Function ToString() As String
        ToString = mCaption
    End Function

    Public Function IsFlatList() As Boolean
        ' This is a reference comparison: another instance named "1LIST_HIERARCHY" is not treated
        ' as the flat list.
        IsFlatList = (Me Is ListHierarchy)
    End Function

    Public Sub ChangeDisplayMode(ByVal iInfoObject As api.ISelInfoObject, ByVal iMode As SelUIDisplayMode)
        ' The key comes from GetVarHierExt and the text from GetVarHierText, both on the same
        ' selection value. DisplayText then combines them, so KeyText mode gives "[key] text".
        mCaption = SelUIGlobal.DisplayText(SelUIUtil.GetVarHierExt(SelUIUtil.ToHierarchySelectionValue(mFullHierarchy, iInfoObject, False)), SelUIUtil.GetVarHierText(SelUIUtil.ToHierarchySelectionValue(mFullHierarchy, iInfoObject, False)), iMode)
    End Sub
#End Region

End Class
