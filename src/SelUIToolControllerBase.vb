Option Strict On
Option Explicit On 

''' <summary>
''' Base for per-tool controllers. It holds the views, the current view and the cached data, and
''' fetches data for the current view on a separate thread unless UpdateDataIfNeeded chooses the
''' calling thread.
''' </summary>
Friend MustInherit Class SelUIToolControllerBase
  Protected mTool As SelUITool
  Protected mContext As selector.api.ISelContext
  Protected mViews As SelUIViews
  Protected mCurrentView As SelUIView
  Protected mAllowMultiSelection As Boolean
  ''' <summary>
  ''' Created with the field, so it already exists when CreateFromContext runs from the constructor.
  ''' </summary>
  Protected mDataCache As New SelUIDataCache
  Protected mDisplayMode As SelUIDisplayMode
  Protected mDisplayTextType As api.SELTTextType

  ''' <summary>Occurs when the current view is changed</summary>
  Public Event CurrentViewChanged()
  ''' <summary>Occurs when a new thread operation is started</summary>
  Public Event ThreadOperationStarted()
  ''' <summary>Occurs when a thread operation is finished</summary>
  Public Event ThreadOperationFinished()
  ''' <summary>Occurs when a long fetch operation is initiated</summary>
  Public Event LongFetchInitiated()
  ''' <summary>Occurs when a long fetch operation is completed</summary>
  Public Event LongFetchCompleted()

  Protected Overridable Sub OnThreadFinished()
    RaiseEvent ThreadOperationFinished()
  End Sub

  Protected Overridable Sub OnThreadStarted()
    RaiseEvent ThreadOperationStarted()
  End Sub

  Protected Overridable Sub OnLongFetchInitiated()
    RaiseEvent LongFetchInitiated()
  End Sub

  Protected Overridable Sub OnLongFetchCompleted()
    RaiseEvent LongFetchCompleted()
  End Sub

  Protected MustOverride Sub CreateFromContext()

  Protected Sub New(ByVal pTool As SelUITool, ByVal pContext As selector.api.ISelContext)
    mTool = pTool : mContext = pContext
    With mContext.SelectionObject
      ' Multi-selection is allowed when any of the value, range or hierarchy multiplicities is
      ' multi. Or evaluates all three.
      mAllowMultiSelection = CBool(.ValueMultiplicity = api.SELTMultiplicity.SELTMultiMultiplicity Or _
                                   .RangeMultiplicity = api.SELTMultiplicity.SELTMultiMultiplicity Or _
                                   .HierMultiplicity = api.SELTMultiplicity.SELTMultiMultiplicity)
    End With
    ' This runs before the derived class's field initializers and constructor body. Overrides can
    ' rely only on mTool, mContext, mAllowMultiSelection and base fields.
    Me.CreateFromContext()
  End Sub

  Private Sub New()
    Debug.Assert(False)
  End Sub

  ''' <summary>Returns the tool linked to the current controller</summary>
  ''' <returns>Tool</returns>
  Public ReadOnly Property Tool() As SelUITool
    Get
      Return mTool
    End Get
  End Property

  ''' <summary>Returns the Views available for the tool of the current controller</summary>
  ''' <returns>View</returns>
  Public ReadOnly Property Views() As SelUIViews
    Get
      Views = mViews
    End Get
  End Property

  ''' <summary>Is used to get/set the current view of the current tool</summary>
  ''' <value>View</value>
  ''' <returns>View</returns>
  Public Property CurrentView() As SelUIView
    Get
      CurrentView = mCurrentView
    End Get
    Set(ByVal Value As SelUIView)
      ' Assigning the current view again does nothing.
      If Not Value Is mCurrentView Then ChangeView(Value)
    End Set
  End Property

  ''' <summary>Indicates if more than one selection is allowed for the InfoObject used in the context of the current tool</summary>
  ''' <returns>Boolean</returns>
  Public ReadOnly Property AllowMultiSelection() As Boolean
    Get
      Return mAllowMultiSelection
    End Get
  End Property

  ''' <summary>Retrieves the data for the currently displayed tool and view</summary>
  Public Sub UpdateData()
    UpdateDataIfNeeded()
  End Sub

  Friend Sub ClearCache()
    mDataCache.Clear()
  End Sub

  ''' <summary>Indicates what is displayed in the table</summary>
  ''' <value>SelUIDisplayMode</value>
  ''' <returns>SelUIDisplayMode</returns>
  Public Property DisplayMode() As SelUIDisplayMode
    Get
      Return mDisplayMode
    End Get
    Set(ByVal Value As SelUIDisplayMode)
      ' Setting DisplayMode or DisplayTextType does not refetch data; call UpdateData afterwards.
      mDisplayMode = Value
    End Set
  End Property

  ''' <summary>Indicates which textType is used in the table view</summary>
  ''' <value>SELTTextType</value>
  ''' <returns>SELTTextType</returns>
  Public Property DisplayTextType() As api.SELTTextType
    Get
      Return mDisplayTextType
    End Get
    Set(ByVal Value As api.SELTTextType)
      mDisplayTextType = Value
    End Set
  End Property

  Private Sub ChangeView(ByVal pView As SelUIView)
    ' A view not in mViews is ignored, and the current view stays unchanged.
    If mViews.Contains(pView) Then
      mCurrentView = pView
      ' The event is raised before the fetch, so handlers already see the new view when the data
      ' arrives.
      RaiseCurrentViewChanged()
      UpdateData()
    End If
  End Sub

  Protected Sub RaiseCurrentViewChanged()
    RaiseEvent CurrentViewChanged()
  End Sub

  Private Class FetchData
        Implements ISelThreadExecutable

    Private pController As SelUIToolControllerBase

    Public Sub New(ByVal iController As SelUIToolControllerBase)
      pController = iController
    End Sub

    ''' <summary>
    ''' When threaded, this method and the events it raises run on the worker thread, so Windows
    ''' Forms handlers must marshal to the UI thread.
    ''' </summary>
    Public Sub Execute() Implements ISelThreadExecutable.Execute
      Try
        pController.OnThreadStarted()
        pController.GetDataAndNotifyUIIfNeeded(pController.GetDataReadParamsForCurrentState)
        pController.OnThreadFinished()
      Catch ex As Threading.ThreadAbortException
        ' Cancels the abort from DisposeAll so the thread ends without rethrowing.
        ' ThreadOperationFinished is then not raised.
        Threading.Thread.ResetAbort()
      Catch ex As Exception
        ' A failed read (e.g. a backend error) is shown, and the operation still ends.
        api.SELErrorHandler.ShowError(ex.Message)
        pController.OnThreadFinished()
      End Try
    End Sub
  End Class

  Protected MustOverride Function GetDataReadParamsForCurrentState() As SelUIDataReadParams
  Protected MustOverride Function GetData(ByVal pReadParams As SelUIDataReadParams) As SelUICacheEntry
  Protected MustOverride Sub NotifyUIWithDataIfNeeded(ByVal lCacheEntry As SelUICacheEntry, ByVal lIsNewEntry As Boolean)

  Protected Sub UpdateDataIfNeeded()
    Dim lFetchData As ISelThreadExecutable = New FetchData(Me)
    ' Date selections and the 1TEXT base characteristic are fetched on the calling thread. The
    ' call then blocks until the data is fetched and the UI is notified.
    If mContext.SelectionObject.IsDate Then
      SelUIThreadController.ExecuteInSeparateThread(lFetchData, False)
    Else
      If Not mContext.SelectionObject.BaseCharName Is Nothing Then
        If mContext.SelectionObject.BaseCharName.Equals("1TEXT") Then
          SelUIThreadController.ExecuteInSeparateThread(lFetchData, False)
        Else
          SelUIThreadController.ExecuteInSeparateThread(lFetchData, True)
        End If
      Else
        SelUIThreadController.ExecuteInSeparateThread(lFetchData, True)
      End If
    End If
  End Sub

  Protected Function CreateHierarchy(ByVal pHier As selector.api.ISelHierarchy) As SelUIHierarchy
    Return New SelUIHierarchy(pHier, mContext.SelectionObject)
  End Function

  Protected Overridable Sub GetDataAndNotifyUIIfNeeded(ByVal pReadParams As SelUIDataReadParams)
    ' With no read params, nothing is fetched and the UI is not notified.
    If Not pReadParams Is Nothing Then
      Dim lCacheEntry As SelUICacheEntry = mDataCache(pReadParams)
      If lCacheEntry Is Nothing Then
        lCacheEntry = GetData(pReadParams)
        ' A Nothing result is neither cached nor reported, so the next update fetches again.
        If Not lCacheEntry Is Nothing Then
          mDataCache.Add(lCacheEntry)
          NotifyUIWithDataIfNeeded(lCacheEntry, True)
        End If
      Else
        ' Cached entries are reported with the flag False, fresh ones with True.
        NotifyUIWithDataIfNeeded(lCacheEntry, False)
      End If
    End If
  End Sub
End Class
