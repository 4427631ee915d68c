Option Explicit On
Option Strict On
Imports com.sap.bi.et.selector.api
''' <summary>
''' Auswahl von Hierarchien (Anzeige-Hierarchien und Drill-Hierarchien mit 0FLAT-Hierarchie)
''' </summary>
''' <remarks></remarks>
Friend Class SelUICtrlHierarchySelector
    Inherits System.Windows.Forms.UserControl
#Region "Events"
    ''' <summary>
    ''' Raised only when the combo's selection moves to another hierarchy object; setting
    ''' CurrentHierarchy does not raise it.
    ''' </summary>
    Public Event SelectedHierarchyChanged()
#End Region

#Region "Members"

    Private pContext As SelUIHierarchySelectorContext
    Private pCurrentHierarchy As SelUIHierarchy

#End Region

#Region "Public properties/methods"

    'Interaktionen
    ''' <summary>
    ''' Den HierarchySelector initialisieren
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Context() As SelUIHierarchySelectorContext
        Get
            Return pContext
        End Get
        Set(ByVal Value As SelUIHierarchySelectorContext)
            ' Nothing is ignored and the old context kept; a context that IsEqual to the current
            ' one does not reload the list.
            If (Not Value Is Nothing) Then
                If (Value Is Nothing) OrElse (Not Value.IsEqual(pContext)) Then
                    InitFromNewContext(Value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Aktuelle Hierarchie (ändert sich durch Selektion in der Combobox bzw. durch Rückgabe der Hierarchie). Auch bei der Selektion in der Combobox wird ein Event geworfen
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property CurrentHierarchy() As SelUIHierarchy
        Get
            Return pCurrentHierarchy
        End Get
        Set(ByVal Value As SelUIHierarchy)
            ' Compared by reference: assigning the current instance again does nothing.
            If pCurrentHierarchy Is Nothing OrElse pCurrentHierarchy IsNot Value Then
                ChangeHierarchy(Value)
            End If
        End Set
    End Property

#End Region

#Region "Private properties/methods"

    Private Sub InitFromNewContext(ByVal iContext As SelUIHierarchySelectorContext)
        pContext = iContext
        ' pContext must be assigned first, since the list is read back through Context.
        FillHierarchies(Context.Hierarchies)
    End Sub

    ''' <summary>
    ''' Die durchsuchbaren Hierarchien in den Hierarchieselektor laden:
    ''' Zum Laden eines InfoObjectes werden die durchsuchbaren Hierarchien passend zur Technischen Id aufbereitet.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillHierarchies(ByVal iHierarchies As SelUIHierarchies, Optional ByVal iInfoObject As ISelInfoObject = Nothing, Optional ByVal iMode As SelUIDisplayMode = SelUIDisplayMode.Default)
        ' If several flat lists are present only the last is kept; it is always placed first,
        ' ahead of the caption-sorted rest.
        Dim lHiers As ArrayList = New ArrayList
        Dim lFlatHier As SelUIHierarchy = Nothing
        'Es kann nur eine FLAT Hierarchie in der Liste der Hierarchien geben:
        For Each lHier As SelUIHierarchy In iHierarchies
            If (Not iInfoObject Is Nothing AndAlso Not lHier.IsFlatList) Then
                'Die Seite selbst wird noch nicht über Drag&Drop gefüllt weil hier nur eine readonly-Anzeige läuft.
                lHier.ChangeDisplayMode(iInfoObject, iMode)
            End If
            'Die 0FLAT Hierarchien trennen und nicht nach oben nach unten sortieren!
            If (Not lHier.IsFlatList) Then
                lHiers.Add(lHier)
            Else
                lFlatHier = lHier
            End If
        Next
        'Jetzt jeweils nach Technischer Id bzw. Kurzbeschreibung sortiert die Hierarchien zusammenstellen:
        lHiers.Sort(New SelHierEntryComparer)
        cmbHierarchies.Text = String.Empty
        'SelectedItem merken, ohne Event!
        Dim lTmpSelectedItem As Object = cmbHierarchies.SelectedItem
        cmbHierarchies.Items.Clear()
        If Not (lFlatHier Is Nothing) Then
            cmbHierarchies.Items.Add(lFlatHier)
        End If
        For Each lHier As SelUIHierarchy In lHiers
            cmbHierarchies.Items.Add(lHier)
        Next
        'Merken reloaden der Hierarchien
        cmbHierarchies.SelectedItem = lTmpSelectedItem
    End Sub

    'Interaktionen
    ''' <summary>
    ''' Fired when a hierarchy is selected by the combobox
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnSelectedHierarchyChanged()
        If (Not pCurrentHierarchy Is cmbHierarchies.SelectedItem) Then
            ' We dont wan't SelectedHierarchyChanged Event fired to the User Control multiple times 
            ' when user reselects the same hierarchy, hence checking pCurrentHierarchy with New selected item. 
            pCurrentHierarchy = CType(cmbHierarchies.SelectedItem, SelUIHierarchy)
            RaiseEvent SelectedHierarchyChanged()
        End If
    End Sub

    'Interaktionen
    ''' <summary>
    ''' Explizites Umsetzen der Hierarchie: ohne Event
    ''' </summary>
    ''' <param name="iHier"></param>
    ''' <remarks></remarks>
    Private Sub ChangeHierarchy(ByVal iHier As SelUIHierarchy)
        ' pCurrentHierarchy is set before the combo so the SelectedIndexChanged this causes finds
        ' them equal and raises no SelectedHierarchyChanged.
        pCurrentHierarchy = iHier
        cmbHierarchies.SelectedItem = iHier
    End Sub

    'Interaktionen
    ''' <summary>
    ''' Ändern des Anzeige Modus des Selektors.
    ''' Sichern des Status <= Müsste am Kontext passieren
    ''' Darstellen der Content Models
    ''' </summary>
    ''' <param name="iInfoObject"></param>
    ''' <example>ChangeDisplayMode(pSelInfoObject, pDisplayMode)</example>
    Public Sub ChangeDisplayMode(ByVal iInfoObject As ISelInfoObject, ByVal iMode As SelUIDisplayMode)
        ' Before a context is set pContext is Nothing and this throws a NullReferenceException.
        FillHierarchies(pContext.Hierarchies, iInfoObject, iMode)
    End Sub

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
#End Region

    Private Sub SelUICtrlHierarchySelector_Resize(ByVal iSender As Object, ByVal iEvents As System.EventArgs) Handles MyBase.Resize
        ' The height is pinned to the combo's 21 px on every resize.
        Me.Height = 21
    End Sub

    Private Sub cmbHierarchies_SelectedIndexChanged(ByVal iSender As Object, ByVal iEvents As System.EventArgs) Handles cmbHierarchies.SelectedIndexChanged
        OnSelectedHierarchyChanged()
    End Sub
End Class

''' <summary>
''' Orders hierarchies by Caption in the current culture; any other pair goes to the base comparer.
''' </summary>
Friend Class SelHierEntryComparer
    Implements System.Collections.IComparer

#Region "Members"

    Private pBaseComparer As System.Collections.IComparer = Nothing

#End Region

#Region "Constructor"
    Friend Sub New()
        pBaseComparer = StringComparer.CurrentCulture
    End Sub

    Friend Sub New(ByVal iBaseComparer As IComparer)
        pBaseComparer = iBaseComparer
    End Sub
#End Region

#Region "Comparer implementation"
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim lResult As Integer

        If (TypeOf x Is SelUIHierarchy AndAlso TypeOf y Is SelUIHierarchy) Then
            lResult = CompareInternal(CType(x, SelUIHierarchy), CType(y, SelUIHierarchy))
        Else
            ' A Nothing base comparer falls back to the culture string comparer.
            If Not pBaseComparer Is Nothing Then
                lResult = pBaseComparer.Compare(x, y)
            Else
                lResult = StringComparer.CurrentCulture.Compare(x, y)
            End If
        End If

        Return lResult
    End Function

    ''' <summary>
    ''' Equal captions compare as 0 and ArrayList.Sort is not stable, so their order is not fixed.
    ''' </summary>
    Public Function CompareInternal(ByVal x As SelUIHierarchy, ByVal y As SelUIHierarchy) As Integer
        Return StringComparer.CurrentCulture.Compare(x.Caption, y.Caption)
    End Function
#End Region
End Class
