Option Strict On
Option Explicit On

''' <summary>
''' The host's part: builds a context for one characteristic, starts the selector named on the
''' command line and prints what was chosen.
''' </summary>
Module Program

    Private Const cUSAGE As String = "usage: SelectorExample dialog|hierarchy|ddbox|settings <characteristic> [pre-selections, ';'-separated]"

    ''' <summary>
    ''' The exit code is 1 only for a usage error: fewer than two arguments or an unknown selector
    ''' name. Every shown selector returns 0, even when cancelled, because the answer is printed
    ''' rather than returned.
    ''' </summary>
    Function Main(ByVal iArgs As String()) As Integer
        ' The length check has to come before iArgs(0) and iArgs(1) are read.
        If iArgs.Length < 2 Then
            Console.WriteLine(cUSAGE)
            Return 1
        End If
        ' Visual styles must be enabled before the first form is created.
        Application.EnableVisualStyles()
        ' The host is connected: the date mask formats dates, the custom property starts the dialog on single values.
        com.sap.bi.et.Communication.CommunicationFactory.SAPConnection = New com.sap.bi.et.Communication.ServerConnection("dd.MM.yyyy", New Collections.Generic.Dictionary(Of String, String) From {{"ANA_DFT_SEL_SCR_SV", "X"}})

        Dim lContext As ISelContext = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, iArgs(1))
        With lContext.SelectionObject
            .AllowValueHelp = True
            .AllowExcludeOption = True
            .AllowRestrictions = True
            .AllowFavourites = True
            .AllowHistory = True
            .AllowVariables = True
            .AllowVariableMaintenance = True
            ' InputBox returns "" when cancelled, and SelVariableEditor treats "" as cancel, so no
            ' variable is created or changed.
            .VariableEditor = New SelVariableEditor(Function(iText As String) InputBox("Description of the variable", "Variable", iText))
            .VariableType = SELTVariableType.SELTVariableTypeCharacteristicValues
            .AllowSettings = True
            .ValueMultiplicity = SELTMultiplicity.Multiple
            .RangeMultiplicity = SELTMultiplicity.Multiple
            .HierMultiplicity = SELTMultiplicity.Multiple
        End With
        ' The optional third argument is split on ";" into pre-selections before any selector is
        ' shown, so each selector starts with them. For example, "dialog <characteristic> A;B"
        ' starts the dialog with A and B selected.
        If iArgs.Length > 2 Then
            lContext.Selections = SELConvert.ToSelectedValues(iArgs(2), lContext.SelectionObject, ";", False, False)
        End If

        Select Case iArgs(0)
            Case "dialog"
                Return Show(New SelUIDialog(), lContext)
            Case "hierarchy"
                Return Show(New SelUIHierarchySelector(), lContext)
            Case "ddbox"
                ' The drop-down box is hosted on a plain form. Its selections are read only after
                ' the modal form closes, and no selector answer is printed.
                Dim lForm As New Form()
                Dim lBox As New SelUICtrlDDBox()
                lForm.Text = iArgs(1)
                lBox.Location = New Drawing.Point(12, 12)
                lBox.Width = 260
                ' Typing is allowed (in key display, Ctrl+K), hierarchy nodes included.
                lBox.IsEditable = True
                lBox.IsHierEditable = True
                lForm.Controls.Add(lBox)
                lBox.SelectorContext = lContext
                lForm.ShowDialog()
                PrintSelections(lBox.Selections)
            Case "settings"
                Dim lSettings As New SelUIFormSettingsDialog()
                ' The info object and its settings are loaded into the SelectionObject before the
                ' dialog opens. PrintSettings then reads back that same object.
                lContext.ValueSource.LoadInfoObject(iArgs(1), lContext.SelectionObject)
                lContext.ValueSource.LoadSettings(lContext.SelectionObject)
                lSettings.SelectorContext = lContext
                Console.WriteLine(lSettings.ShowDialog().ToString())
                PrintSettings(lContext.SelectionObject)
            Case Else
                Console.WriteLine(cUSAGE)
                Return 1
        End Select
        Return 0
    End Function

    ''' <summary>Shows a selector on the context and prints its answer and selections.</summary>
    Private Function Show(ByVal iSelector As ISelSelector, ByVal iContext As ISelContext) As Integer
        ' The context's pre-selections are handed over explicitly before the context is set.
        iSelector.Selections = iContext.Selections
        iSelector.SelectorContext = iContext
        Console.WriteLine(iSelector.ShowSelector().ToString())
        PrintSelections(iSelector.Selections)
        Return 0
    End Function

    Private Sub PrintSelections(ByVal iSelections As ISelFullSelectedValues)
        ' Nothing prints no lines at all.
        If iSelections Is Nothing Then
            Return
        End If
        For Each lValue As ISelFullSelectedValue In iSelections
            ' One line per selection with nine tab-separated columns; Nothing fields become empty
            ' columns. A default SelSelectedValue with ValueLowExt "A" prints I, EQ and A, then
            ' six empty columns.
            Console.WriteLine(String.Join(vbTab, lValue.ValueSign, lValue.ValueOperator, lValue.ValueLowExt, lValue.ValueHighExt, lValue.ValueLowText, lValue.ValueHighText, lValue.HierName, lValue.HierVersion, lValue.HierDateTo))
        Next
    End Sub

    ''' <summary>
    ''' Four lines of settings are printed, then one line per attribute giving its technical name,
    ''' visibility and position.
    ''' </summary>
    Private Sub PrintSettings(ByVal iInfoObject As ISelInfoObject)
        Console.WriteLine("presentation" & vbTab & iInfoObject.UserSetPresentationType.ToString())
        Console.WriteLine("text type" & vbTab & iInfoObject.TextType.ToString())
        Console.WriteLine("max rows" & vbTab & iInfoObject.MaxRows.ToString())
        Console.WriteLine("read mode" & vbTab & iInfoObject.UserSetReadMode.ToString())
        For Each lAttribute As ISelAttribute In iInfoObject.Attributes
            Console.WriteLine("attribute" & vbTab & lAttribute.TechName & vbTab & lAttribute.Visible.ToString() & vbTab & lAttribute.Position.ToString())
        Next
    End Sub

End Module
