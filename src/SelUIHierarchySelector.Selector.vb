' Implements ISelSelector for hierarchy selection by handing most of the work to an owned
' SelUIFormVariableHierarchy dialog. Selections are read back from that dialog. A context
' assignment goes to ChangeContext unless both the selector and the dialog already hold it.
' FillContextFromOptions loads attribute metadata and hierarchies from the context's value source
' and completes them from SelUIUtil.DefaultValueSource when only part could be loaded. Dispose
' drops the stored selections and detaches the dialog from its context.
Imports com.sap.bi.et.selector.api

'------------------------------------------------------------------
' <summary>a dialog that can be used to modify static aggregated
' structure by dragging and dropping objects</summary>
'
' <remarks></remarks>
'------------------------------------------------------------------
Partial Public Class SelUIHierarchySelector
    Implements ISelSelector

    Private pIsEditable As Boolean = False
    ''' <summary>
    ''' Created together with the selector; the Selections getter and the SelectorContext check both
    ''' read from this dialog.
    ''' </summary>
    Private pSelHierDialog As New SelUIFormVariableHierarchy
    Public Event ContextNeeded As api.ISelSelector.ContextNeededEventHandler Implements api.ISelSelector.ContextNeeded
    Public Event SelectionChanged As ISelSelector.SelectionChangedEventHandler Implements ISelSelector.SelectionChanged
    Private pContext As ISelContext
    Private pValidateUserEntries As Boolean

    Public Property Selections() As Api.ISelFullSelectedValues Implements Api.ISelSelector.Selections
        Get
            If Not pSelHierDialog Is Nothing Then
                Return pSelHierDialog.Selections
            End If
            ' Without a dialog a freshly created SelSelectedValues is returned rather than
            ' Nothing.
            Return New Api.SelSelectedValues("dummy")
        End Get
        Set(ByVal iValue As Api.ISelFullSelectedValues)
            pSelections = iValue
        End Set
    End Property

    Public Property SelectorContext() As Api.ISelContext Implements Api.ISelSelector.SelectorContext
        Get
            Return pContext
        End Get
        Set(ByVal iValue As Api.ISelContext)
            ' The early return needs both checks: after Dispose the dialog's context is Nothing,
            ' so assigning the same context again still runs ChangeContext.
            If iValue Is pContext Then
                If iValue Is pSelHierDialog.SelectorContext Then
                    Return
                End If
            End If
            ChangeContext(iValue)
        End Set
    End Property

#Region " ISelSelector Implementation "

    Friend Property ValidateUserEntries() As Boolean
        Get
            Return pValidateUserEntries
        End Get
        Set(ByVal iValue As Boolean)
            pValidateUserEntries = iValue
        End Set
    End Property

    Public Property IsEditable() As Boolean Implements Api.ISelSelector.IsEditable
        Get
            Return pIsEditable
        End Get
        Set(ByVal iValue As Boolean)
            pIsEditable = iValue
        End Set
    End Property

    Private Sub FillContextFromOptions(ByVal cContext As ISelContext)
        If cContext Is Nothing Then Exit Sub

        ' OK needs no further work; OKNotAllLoaded makes the default source fill the same
        ' SelectionObject; any other result is ignored.
        Select Case cContext.ValueSource.LoadInfoObject(cContext.SelectionObject.TechName, cContext.SelectionObject)
            Case Api.SELTProcessResult.OK
                ' everything to SELTProcessResult.OKNotAllLoaded we process with the first source as no data will be gathered there later
            Case Api.SELTProcessResult.OKNotAllLoaded
                SelUIUtil.DefaultValueSource.LoadInfoObject(cContext.SelectionObject.TechName, cContext.SelectionObject)
        End Select
        ' Hierarchies are loaded on every call, with the same fallback rule as the info object
        ' above.
        Select Case cContext.ValueSource.LoadHierarchies(cContext.SelectionObject.TechName, cContext.SelectionObject.Hierarchies)
            Case Api.SELTProcessResult.OK
                ' everything upto SELTProcessResult.OKNotAllLoaded we process with the first source as no data will be gathered there later
            Case Api.SELTProcessResult.OKNotAllLoaded
                SelUIUtil.DefaultValueSource.LoadHierarchies(cContext.SelectionObject.TechName, cContext.SelectionObject.Hierarchies)
        End Select
    End Sub

#End Region

    Private Sub Dispose()
        pSelections = Nothing
        pSelHierDialog.SelectorContext = Nothing
    End Sub
End Class
