Option Strict On
Option Explicit On

''' <summary>
''' The value source that reads from the backend (SelRfcInterface). It serves every service
''' itself and holds what it has loaded until the next load replaces it.
''' </summary>
Public Class SelGetMetaData
    Implements ISelGetMetaData

#Region "Member fields"
    ''' <summary>The backend the data is read from.</summary>
    Protected mRfc As SelRfcInterface
    Protected mVariables As ISelVariables
    Protected mValues As ISelSelectionValues
    Protected mSearchResults As ISelSelectionValues
    Protected mHierSearchResults As ISelSelectionValues
    Protected mHierNodeValues As ISelHierNodeValues
    Protected mHistory As ISelPersonalValues
    Protected mHierHistory As ISelPersonalValues
    Protected mFavourites As ISelPersonalValues
#End Region

    Public Sub New(ByVal iRfc As SelRfcInterface)
        mRfc = iRfc
    End Sub

#Region "Services"
    Public ReadOnly Property SupportsVariables() As SELTSupport Implements ISelGetMetaData.SupportsVariables
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsValidations() As SELTSupport Implements ISelGetMetaData.SupportsValidations
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsSearch() As SELTSupport Implements ISelGetMetaData.SupportsSearch
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsHierNodes() As SELTSupport Implements ISelGetMetaData.SupportsHierNodes
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsValues() As SELTSupport Implements ISelGetMetaData.SupportsValues
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsHistory() As SELTSupport Implements ISelGetMetaData.SupportsHistory
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsHierHistory() As SELTSupport Implements ISelGetMetaData.SupportsHierHistory
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsSettings() As SELTSupport Implements ISelGetMetaData.SupportsSettings
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsContextFreeVariableConversion() As SELTSupport Implements ISelGetMetaData.SupportsContextFreeVariableConversion
        Get
            Return SELTSupport.Supported
        End Get
    End Property
#End Region

#Region "Loaded data"
    Public ReadOnly Property Variables() As ISelVariables Implements ISelGetMetaData.Variables
        Get
            Return mVariables
        End Get
    End Property

    Public ReadOnly Property Values() As ISelSelectionValues Implements ISelGetMetaData.Values
        Get
            Return mValues
        End Get
    End Property

    Public ReadOnly Property SearchResults() As ISelSelectionValues Implements ISelGetMetaData.SearchResults
        Get
            Return mSearchResults
        End Get
    End Property

    Public ReadOnly Property HierSearchResults() As ISelSelectionValues Implements ISelGetMetaData.HierSearchResults
        Get
            Return mHierSearchResults
        End Get
    End Property

    Public ReadOnly Property HierNodeValues() As ISelHierNodeValues Implements ISelGetMetaData.HierNodeValues
        Get
            Return mHierNodeValues
        End Get
    End Property

    Public ReadOnly Property History() As ISelPersonalValues Implements ISelGetMetaData.History
        Get
            Return mHistory
        End Get
    End Property

    Public ReadOnly Property HierHistory() As ISelPersonalValues Implements ISelGetMetaData.HierHistory
        Get
            Return mHierHistory
        End Get
    End Property

    Public ReadOnly Property Favourites() As ISelPersonalValues Implements ISelGetMetaData.Favourites
        Get
            Return mFavourites
        End Get
    End Property
#End Region

#Region "Backend data work (issue 5)"
    ' Reading from and writing to SelRfcInterface is not written yet (issue 5). Each member
    ' below throws until then; loaded results go into the fields above.

    Private Shared Function NotWrittenYet(ByVal iMember As String) As NotImplementedException
        Return New NotImplementedException("SelGetMetaData." & iMember & ": reading from the backend (SelRfcInterface) is not written yet.")
    End Function

    Public Function LoadInfoObject(ByVal iTechName As String, ByVal iInfoObject As ISelInfoObject) As SELTProcessResult Implements ISelDataProvider.LoadInfoObject
        Throw NotWrittenYet("LoadInfoObject")
    End Function

    Public Function LoadHierarchies(ByVal iTechName As String, ByVal iHierarchies As ISelHierarchies) As SELTProcessResult Implements ISelDataProvider.LoadHierarchies
        Throw NotWrittenYet("LoadHierarchies")
    End Function

    Public Sub LoadSettings(ByVal iInfoObject As ISelInfoObject) Implements ISelDataProvider.LoadSettings
        Throw NotWrittenYet("LoadSettings")
    End Sub

    Public Sub SaveSettings(ByVal iInfoObject As ISelInfoObject) Implements ISelGetMetaData.SaveSettings
        Throw NotWrittenYet("SaveSettings")
    End Sub

    Public Sub LoadVariables(ByVal iInfoObject As ISelInfoObject) Implements ISelGetMetaData.LoadVariables
        Throw NotWrittenYet("LoadVariables")
    End Sub

    Public Sub LoadValues(ByVal iInfoObject As ISelInfoObject, ByVal iConditions As ISelSelectionConditions, ByVal iAttributes As ISelAttributes, ByVal iReadAttributes As Boolean) Implements ISelGetMetaData.LoadValues
        Throw NotWrittenYet("LoadValues")
    End Sub

    Public Sub LoadSearchResults(ByVal iInfoObject As ISelInfoObject, ByVal iConditions As ISelHierSelectionConditions, ByVal iAttributes As ISelAttributes, ByVal iReadAttributes As Boolean) Implements ISelGetMetaData.LoadSearchResults
        Throw NotWrittenYet("LoadSearchResults")
    End Sub

    Public Sub LoadHierSearchResults(ByVal iInfoObject As ISelInfoObject, ByVal iConditions As ISelHierSelectionConditions, ByVal iAttributes As ISelAttributes, ByVal iHierarchy As ISelHierarchy) Implements ISelGetMetaData.LoadHierSearchResults
        Throw NotWrittenYet("LoadHierSearchResults")
    End Sub

    Public Sub LoadHierNodes(ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByVal iConditions As ISelHierSelectionConditions, ByVal iAllLevels As Boolean, ByVal iWithLeaves As Boolean) Implements ISelGetMetaData.LoadHierNodes
        Throw NotWrittenYet("LoadHierNodes")
    End Sub

    Public Sub LoadChildNodes(ByVal iInfoObject As ISelInfoObject, ByVal iParent As ISelHierNodeValue, ByVal iConditions As ISelHierSelectionConditions, ByVal iHierarchy As ISelHierarchy) Implements ISelGetMetaData.LoadChildNodes
        Throw NotWrittenYet("LoadChildNodes")
    End Sub

    Public Sub LoadHistory(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iAllowContainsPattern As Boolean) Implements ISelGetMetaData.LoadHistory
        Throw NotWrittenYet("LoadHistory")
    End Sub

    Public Sub LoadHierHistory(ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByVal iFilter As SelPersFilterCondition()) Implements ISelGetMetaData.LoadHierHistory
        Throw NotWrittenYet("LoadHierHistory")
    End Sub

    Public Sub SaveHistory(ByVal iInfoObject As ISelInfoObject) Implements ISelGetMetaData.SaveHistory
        Throw NotWrittenYet("SaveHistory")
    End Sub

    Public Sub LoadFavourites(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iUser As String) Implements ISelGetMetaData.LoadFavourites
        Throw NotWrittenYet("LoadFavourites")
    End Sub

    Public Function LoadFavouriteChildren(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iValueSetId As String) As ISelPersonalValues Implements ISelGetMetaData.LoadFavouriteChildren
        Throw NotWrittenYet("LoadFavouriteChildren")
    End Function

    Public Sub SaveUserFavourites(ByVal iInfoObject As ISelInfoObject, ByVal iValues As ISelPersonalValues, ByVal iKey As String, ByVal iText As String) Implements ISelGetMetaData.SaveUserFavourites
        Throw NotWrittenYet("SaveUserFavourites")
    End Sub

    Public Sub DeleteFavourites(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iUser As String, ByVal iValueSetId As String) Implements ISelGetMetaData.DeleteFavourites
        Throw NotWrittenYet("DeleteFavourites")
    End Sub

    Public Sub ValidateInputString(ByVal iInput As String, ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByRef cValidValues As ISelFullSelectedValues, ByRef cInvalidValues As ISelFullSelectedValues, ByRef cMessage As String) Implements ISelGetMetaData.ValidateInputString
        Throw NotWrittenYet("ValidateInputString")
    End Sub

    Public Sub ValidateHierSelections(ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByVal cValues As ISelFullSelectedValues) Implements ISelGetMetaData.ValidateHierSelections
        Throw NotWrittenYet("ValidateHierSelections")
    End Sub

    Public Sub GetValuesForVariables(ByVal iInfoObject As ISelInfoObject, ByVal iVariables As ISelVariables, ByRef cValues As ISelFullSelectedValues) Implements ISelGetMetaData.GetValuesForVariables
        Throw NotWrittenYet("GetValuesForVariables")
    End Sub
#End Region

End Class

''' <summary>
''' The backend value source for a characteristic selected in a hierarchy.
''' </summary>
Public Class SelHierMetaData
    Inherits SelGetMetaData

    Public Sub New(ByVal iRfc As SelRfcInterface)
        MyBase.New(iRfc)
    End Sub

End Class

''' <summary>
''' The backend value source of the values a temporary hierarchy can be joined to.
''' </summary>
Public Class SelTempHierMetaData
    Inherits SelGetMetaData

    Public Sub New()
        MyBase.New(New SelRfcInterface)
    End Sub

End Class
