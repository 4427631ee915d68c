' Serves as the base for selector tool user controls, which hold a tool controller and copy
' display settings onto it. Assigning Controller first wires the controller's thread events, then
' has the subclass load its state from that controller. Subclasses supply selection retrieval,
' data refresh and display-mode reactions. They raise the drag-drop and long-fetch events through
' the protected helpers.
Imports System.ComponentModel
Imports com.sap.bi.et.selector.api


Friend MustInherit Class SelUICtrlToolBase
    Inherits UserControl

#Region " Member Variables "
    Protected mDisplayMode As SelUIDisplayMode
    Protected mDisplayTextType As SELTTextType
#End Region

#Region "Events"
    Event ItemsDragDropped()
    Event LongFetchInitiated()
    Event LongFetchCompleted()
#End Region
 
#Region " Properties "

    ''' <summary>
    ''' Because the field is declared WithEvents, the Handles clauses below bind to whatever object
    ''' is currently assigned to it.
    ''' </summary>
    Protected WithEvents mController As SelUIToolControllerBase

    Public Property Controller() As SelUIToolControllerBase
        Get
            Return mController
        End Get
        Set(ByVal iToolController As SelUIToolControllerBase)
            ' Handlers are attached before InitFromController runs, so events raised during the
            ' subclass's initialization reach this control. The stored DisplayMode and
            ' DisplayTextType are not pushed to the new controller here.
            mController = iToolController
            'Initialize Controller Event Handlers
            InitControllerEventHandlers()
            'Initialize Form data based on Tool Controller
            InitFromController()
        End Set
    End Property

    Public Property DisplayMode() As SelUIDisplayMode
        Get
            Return mDisplayMode
        End Get
        Set(ByVal iDisplayMode As SelUIDisplayMode)
            mDisplayMode = iDisplayMode
            If Not mController Is Nothing Then
                mController.DisplayMode = mDisplayMode
            End If
            ' Runs whether or not a controller exists, so the subclass can react even before
            ' Controller is assigned.
            OnDisplayModeChanged()

        End Set
    End Property

    Public Property DisplayTextType() As SELTTextType
        Get
            Return mDisplayTextType
        End Get
        Set(ByVal iDisplayTextType As SELTTextType)
            ' Unlike DisplayMode, no subclass hook fires, and the value reaches the controller
            ' only if one is already assigned.
            mDisplayTextType = iDisplayTextType

            If Not mController Is Nothing Then
                mController.DisplayTextType = mDisplayTextType
            End If
        End Set
    End Property
#End Region

#Region " Initialization Functions "
    ''' <summary>
    ''' Dereferences mController, so it must already hold an object. Subclasses may override to
    ''' attach further controller events.
    ''' </summary>
    Protected Overridable Sub InitControllerEventHandlers()
        AddHandler mController.ThreadOperationStarted, AddressOf Me.mController_ThreadOperationStarted
        AddHandler mController.ThreadOperationFinished, AddressOf Me.mController_ThreadOperationFinished
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region


#Region "Abstract Functions"
    Protected MustOverride Sub InitFromController()
    Protected MustOverride Sub OnDisplayModeChanged()
    Public MustOverride Function GetCurrentSelection(ByRef eErrorValues As ISelFullSelectedValues) As SelUISelection
    Public MustOverride Sub UpdateData()

#End Region

#Region " Controller Base Class Event Handlers "
    Private Sub mController_ThreadOperationStarted() Handles mController.ThreadOperationStarted
    End Sub

    Private Sub mController_ThreadOperationFinished() Handles mController.ThreadOperationFinished
    End Sub

    Private Sub DisplayBusy(ByVal iSender As Object, ByVal iEvents As EventArgs)
    End Sub
    Private Sub DisplayDefault(ByVal iSender As Object, ByVal iEvents As EventArgs)
    End Sub

#End Region

#Region "Protected Helper Functions"
    ''' <summary>
    ''' Events can only be raised from their declaring class, so these helpers let subclasses fire
    ''' them.
    ''' </summary>
    Protected Sub OnItemsDragDropped()
        RaiseEvent ItemsDragDropped()
    End Sub
    Protected Sub OnLongFetchInitiated()
        RaiseEvent LongFetchInitiated()
    End Sub
    Protected Sub OnLongFetchCompleted()
        RaiseEvent LongFetchCompleted()
    End Sub

#End Region

End Class
