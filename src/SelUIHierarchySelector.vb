Imports com.sap.bi.et.selector.api

''' <summary>
''' Selector that shows the hierarchy dialog. Context and selections are only stored until
''' ShowSelector hands them to the dialog.
''' </summary>
Public Class SelUIHierarchySelector
    Implements ISelSelector

#Region "Member"
    Friend pSelHierDialog As New SelUIFormVariableHierarchy
    ' the current selections
    Private pSelections As ISelFullSelectedValues
    ' the selector context
    Private pContext As ISelContext
    ' the selector editable flag
    Private pIsEditable As Boolean = False
    ' Validate User Entries
    Private pValidateUserEntries As Boolean
#End Region

#Region "Events"
    Public Event ContextNeeded As ISelSelector.ContextNeededEventHandler Implements ISelSelector.ContextNeeded
    Public Event SelectionChanged As ISelSelector.SelectionChangedEventHandler Implements ISelSelector.SelectionChanged
#End Region

#Region "ISelSelector"

#Region "Properties"

    Public Property Selections() As ISelFullSelectedValues Implements ISelSelector.Selections
        Get
            Dim lSelection As ISelFullSelectedValues
            If pSelHierDialog IsNot Nothing Then
                lSelection = Me.pSelHierDialog.Selections
            Else
                ' Callers never get Nothing from this getter, even when there is no dialog.
                lSelection = New SelSelectedValues("dummy")
            End If
            Return lSelection
        End Get
        Set(ByVal iValue As ISelFullSelectedValues)
            pSelections = iValue
        End Set
    End Property

    Public Property SelectorContext() As ISelContext Implements ISelSelector.SelectorContext
        Get
            Return pContext
        End Get
        Set(ByVal iValue As ISelContext)
            ' The setter also reloads when the dialog's context differs. After Dispose clears the
            ' dialog's context, assigning the same context again still reloads its metadata.
            If Not (iValue Is pContext) OrElse Not (iValue Is pSelHierDialog.SelectorContext) Then
                ChangeContext(iValue)
            End If
        End Set
    End Property

    Friend Property ValidateUserEntries() As Boolean Implements ISelSelector.ValidateUserEntries
        Get
            Return pValidateUserEntries
        End Get
        Set(ByVal iValue As Boolean)
            pValidateUserEntries = iValue
        End Set
    End Property

    Public Function ShowSelector() As Boolean Implements ISelSelector.ShowSelector
        Dim Result As Boolean = False
        Me.pSelHierDialog.SelectorContext = pContext
        Me.pSelHierDialog.Selections = pSelections
        If Me.pSelHierDialog.ShowDialog = DialogResult.OK Then
            Result = True
        End If
        ' This clears the stored selections and the dialog's context after every showing. A second
        ' ShowSelector without a new Selections assignment passes Nothing to the dialog.
        Me.Dispose()
        Return Result
    End Function


#End Region

    Public Property IsEditable() As Boolean Implements ISelSelector.IsEditable
        Get
            Return pIsEditable
        End Get
        Set(ByVal iValue As Boolean)
            pIsEditable = iValue
        End Set
    End Property

    Private Sub ChangeContext(ByVal cContext As ISelContext)
        ' Metadata is loaded before the context is stored, so the dialog only ever receives a
        ' filled context.
        FillContextFromOptions(cContext)
        pContext = cContext
        Me.pSelHierDialog.SelectorContext = pContext
    End Sub

    ''' <summary>
    ''' The default source is used only when the result is ResultWithWarning. Any other non-zero
    ''' result is left as it is. Hierarchies are loaded whatever the hierarchy multiplicity is.
    ''' </summary>
    Private Sub FillContextFromOptions(ByVal cContext As ISelContext)
        If cContext IsNot Nothing Then
            Dim lRes As SELTProcessResult
            lRes = cContext.ValueSource.LoadInfoObject(cContext.SelectionObject.TechName, cContext.SelectionObject)
            If lRes <> 0 Then
                If lRes = SELTProcessResult.ResultWithWarning Then
                    SelUIUtil.DefaultValueSource.LoadInfoObject(cContext.SelectionObject.TechName, cContext.SelectionObject)
                End If
            End If
            lRes = cContext.ValueSource.LoadHierarchies(cContext.SelectionObject.TechName, cContext.SelectionObject.Hierarchies)
            If lRes <> 0 Then
                If lRes = SELTProcessResult.ResultWithWarning Then
                    SelUIUtil.DefaultValueSource.LoadHierarchies(cContext.SelectionObject.TechName, cContext.SelectionObject.Hierarchies)
                End If
            End If
        End If
    End Sub

    Private Sub Dispose()
        pSelections = Nothing
        pSelHierDialog.SelectorContext = Nothing
    End Sub
#End Region

End Class
