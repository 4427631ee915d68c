Option Strict On
Option Explicit On

''' <summary>
''' A variable: a named placeholder with the kind of values it takes.
''' </summary>
Public Class SelVariable
    Implements ISelVariable

#Region "Member fields"
    ''' <summary>
    ''' Uid and TechName are set once by the constructor and have no setter; every other property
    ''' can be changed afterwards.
    ''' </summary>
    Private mUid As String
    Private mTechName As String
#End Region

    ''' <summary>
    ''' Neither argument is checked, so Nothing or duplicate names are accepted.
    ''' </summary>
    Public Sub New(ByVal iUid As String, ByVal iTechName As String)
        mUid = iUid
        mTechName = iTechName
    End Sub

    Public ReadOnly Property Uid() As String Implements ISelVariable.Uid
        Get
            Return mUid
        End Get
    End Property

    Public ReadOnly Property TechName() As String Implements ISelVariable.TechName
        Get
            Return mTechName
        End Get
    End Property

    Public Property DisplayText As String Implements ISelVariable.DisplayText
    Public Property LongText As String Implements ISelVariable.LongText
    Public Property VariableType As SELTVariableType Implements ISelVariable.VariableType
    Public Property ParameterSelection As SELTParameterSelection Implements ISelVariable.ParameterSelection
    Public Property IsDate As Boolean Implements ISelVariable.IsDate
    Public Property IsVersion As Boolean Implements ISelVariable.IsVersion
    Public Property IsContextFree As Boolean Implements ISelVariable.IsContextFree

End Class

''' <summary>
''' Variables in order, reached also by technical name.
''' </summary>
Public Class SelVariables
    Implements ISelVariables

    Private mVariables As New List(Of ISelVariable)

    Public ReadOnly Property Count() As Integer Implements ISelVariables.Count
        Get
            Return mVariables.Count
        End Get
    End Property

    ''' <summary>
    ''' Positions are zero-based, and an index outside 0 to Count - 1 throws from the underlying
    ''' List.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ISelVariable Implements ISelVariables.Item
        Get
            Return mVariables(iIndex)
        End Get
    End Property

    ''' <summary>The variable with this technical name, or Nothing.</summary>
    Default Public ReadOnly Property Item(ByVal iTechName As String) As ISelVariable Implements ISelVariables.Item
        Get
            ' The search is linear in insertion order. Add does not check for duplicate technical
            ' names, so when two variables share a name the one added first is returned.
            For Each lVariable As ISelVariable In mVariables
                If lVariable.TechName = iTechName Then
                    Return lVariable
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Add(ByVal iVariable As ISelVariable) Implements ISelVariables.Add
        mVariables.Add(iVariable)
    End Sub

    Public Sub Clear() Implements ISelVariables.Clear
        mVariables.Clear()
    End Sub

    ''' <summary>
    ''' Returns a new, empty collection; no variables are copied from this one, so it serves only as
    ''' a factory for another instance.
    ''' </summary>
    Public Function CreateVariables() As ISelVariables Implements ISelVariables.CreateVariables
        Return New SelVariables
    End Function

    ''' <summary>
    ''' This enumerates the live list, so adding or clearing during a For Each throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mVariables.GetEnumerator()
    End Function

End Class
