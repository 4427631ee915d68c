Option Strict On
Option Explicit On

''' <summary>
''' What a selector works on: the characteristic, its value source, the values chosen so far
''' and how the selector behaves. A new context holds no selections yet, shows a tree view in
''' no particular execution mode and lets the user expand and collapse.
''' </summary>
Public Class SelContext
    Implements ISelContext

#Region "Member fields"
    Private mSelectionObject As ISelInfoObject
    Private mValueSource As ISelGetMetaData
    Private mExecutionMode As SELTExecutionMode
    Private mSelectorType As SELTSelectorType
    Private mDisplayFormat As SELTPresentation
    Private mSelections As ISelFullSelectedValues = New SelSelectedValues("")
    Private mAllowContainsPattern As Boolean
    Private mAllowExternalInput As Boolean
    Private mAllowExpandCollapse As Boolean = True
#End Region

    Public Sub New(ByVal iSelectionObject As ISelInfoObject, ByVal iValueSource As ISelGetMetaData)
        mSelectionObject = iSelectionObject
        mValueSource = iValueSource
    End Sub

    Public ReadOnly Property SelectionObject() As ISelInfoObject Implements ISelContext.SelectionObject
        Get
            Return mSelectionObject
        End Get
    End Property

    Public Property ValueSource() As ISelGetMetaData Implements ISelContext.ValueSource
        Get
            Return mValueSource
        End Get
        Set(ByVal iValue As ISelGetMetaData)
            mValueSource = iValue
        End Set
    End Property

    Public Property ExecutionMode() As SELTExecutionMode Implements ISelContext.ExecutionMode
        Get
            Return mExecutionMode
        End Get
        Set(ByVal iValue As SELTExecutionMode)
            mExecutionMode = iValue
        End Set
    End Property

    Public Property SelectorType() As SELTSelectorType Implements ISelContext.SelectorType
        Get
            Return mSelectorType
        End Get
        Set(ByVal iValue As SELTSelectorType)
            mSelectorType = iValue
        End Set
    End Property

    ''' <summary>How values are shown; Default leaves it to the characteristic.</summary>
    Public Property DisplayFormat() As SELTPresentation Implements ISelContext.DisplayFormat
        Get
            Return mDisplayFormat
        End Get
        Set(ByVal iValue As SELTPresentation)
            mDisplayFormat = iValue
        End Set
    End Property

    Public Property Selections() As ISelFullSelectedValues Implements ISelContext.Selections
        Get
            Return mSelections
        End Get
        Set(ByVal iValue As ISelFullSelectedValues)
            mSelections = iValue
        End Set
    End Property

    Public Property AllowContainsPattern() As Boolean Implements ISelContext.AllowContainsPattern
        Get
            Return mAllowContainsPattern
        End Get
        Set(ByVal iValue As Boolean)
            mAllowContainsPattern = iValue
        End Set
    End Property

    ''' <summary>True when the user may type values that are not in the value help.</summary>
    Public Property AllowExternalInput() As Boolean Implements ISelContext.AllowExternalInput
        Get
            Return mAllowExternalInput
        End Get
        Set(ByVal iValue As Boolean)
            mAllowExternalInput = iValue
        End Set
    End Property

    Public Property AllowExpandCollapse() As Boolean Implements ISelContext.AllowExpandCollapse
        Get
            Return mAllowExpandCollapse
        End Get
        Set(ByVal iValue As Boolean)
            mAllowExpandCollapse = iValue
        End Set
    End Property

End Class
