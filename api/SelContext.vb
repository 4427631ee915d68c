Option Strict On
Option Explicit On

''' <summary>
''' What a selector works on: the characteristic, its value source, the values chosen so far
''' and how the selector behaves. A new context holds no selections yet, asks for no selector type
''' in no particular execution mode and lets the user expand and collapse.
''' </summary>
Public Class SelContext
    Implements ISelContext

#Region "Member fields"
    Private mSelectionObject As ISelInfoObject
    Private mValueSource As ISelGetMetaData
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

    Public Property ExecutionMode As SELTExecutionMode Implements ISelContext.ExecutionMode
    Public Property SelectorType As SELTSelectorType Implements ISelContext.SelectorType

    ''' <summary>How values are shown; Default leaves it to the characteristic.</summary>
    Public Property DisplayFormat As SELTPresentation Implements ISelContext.DisplayFormat
    Public Property Selections As ISelFullSelectedValues = New SelSelectedValues("") Implements ISelContext.Selections
    Public Property AllowContainsPattern As Boolean Implements ISelContext.AllowContainsPattern

    ''' <summary>True when the user may type values that are not in the value help.</summary>
    Public Property AllowExternalInput As Boolean Implements ISelContext.AllowExternalInput
    Public Property AllowExpandCollapse As Boolean = True Implements ISelContext.AllowExpandCollapse

End Class
