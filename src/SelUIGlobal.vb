''' <summary>
''' Shared helpers for list display. DisplayText formats a key and a text according to a
''' SelUIDisplayMode. GetImageIndexFromSelType picks an integer image index from an item's selection
''' type, its exclusion flag and, for some types, its operator.
''' </summary>
Friend Class SelUIGlobal

#Region "public  constants"

#Region "Image List"
    ''' <summary>
    ''' One image list shared by every user of the class. Nothing in this class assigns it.
    ''' </summary>
    Public Shared OperatorImageList As ImageList
#End Region

#End Region

#Region "public Shared Functions"

    ''' <summary>
    ''' Example with key "A1" and text "North": Default or Text gives "North"; Key gives "[A1]", or
    ''' "A1" when pIsDropDownDisplay is True; TextKey gives "North [A1]"; KeyText gives "[A1]
    ''' North"; any other mode gives an empty string. pIsDropDownDisplay only affects Key mode.
    ''' </summary>
    Public Shared Function DisplayText(ByVal pKey As String, ByVal pText As String, ByVal pDisplayMode As SelUIDisplayMode, Optional ByVal pIsDropDownDisplay As Boolean = False) As String
        Select Case pDisplayMode
            Case SelUIDisplayMode.Default, SelUIDisplayMode.Text
                DisplayText = DisplayTextOnly(pText)
            Case SelUIDisplayMode.Key
                DisplayText = DisplayKeyOnly(pKey, pIsDropDownDisplay)
            Case SelUIDisplayMode.TextKey
                DisplayText = DisplayTextKey(pText, pKey)
            Case SelUIDisplayMode.KeyText
                DisplayText = DisplayKeyText(pKey, pText)
            Case Else
                DisplayText = ""
        End Select
    End Function

    Private Shared Function DisplayTextOnly(ByVal pText As String) As String
        DisplayTextOnly = pText
    End Function

    Private Shared Function DisplayKeyOnly(ByVal pKey As String, Optional ByVal pIsDropDownDisplay As Boolean = False) As String
        If pIsDropDownDisplay Then
            DisplayKeyOnly = pKey
        Else
            DisplayKeyOnly = "[" & pKey & "]"
        End If
    End Function

    Private Shared Function DisplayKeyText(ByVal pKey As String, ByVal pText As String) As String
        DisplayKeyText = "[" & pKey & "] " & pText
    End Function

    Private Shared Function DisplayTextKey(ByVal pText As String, ByVal pKey As String) As String
        DisplayTextKey = pText & " [" & pKey & "]"
    End Function

    ''' <summary>
    ''' Shows pMsg in a modal message box, which blocks until the user dismisses it.
    ''' </summary>
    Private Shared Sub DebugMessage(ByVal pMsg As String)

        MsgBox(pMsg)

    End Sub

    ''' <summary>
    ''' Returns its argument unchanged, so Text("Cancel") yields "Cancel".
    ''' </summary>
    Public Shared Function Text(ByVal pDefaultText As String) As String
        Text = pDefaultText
    End Function
#End Region

#Region "public Shared functions"
    ''' <summary>
    ''' pSelItem must not be Nothing, because its SelectionType is read first. For the plain node
    ''' and range types, the excluded item gets one index and the included item gets the next higher
    ''' one (115/116, 119/120, 111/112, 117/118).
    ''' </summary>
    Public Shared Function GetImageIndexFromSelType(ByVal pSelItem As ISelUISelectionItem) As Integer
        Select Case pSelItem.SelectionType
            Case SelUISelectionType.FixParentNode
                If pSelItem.IsExcluded Then
                    Return 115
                Else
                    Return 116
                End If
            Case SelUISelectionType.FixLeafNode
                If pSelItem.IsExcluded Then
                    Return 119
                Else
                    Return 120
                End If
            ' For EQL, NE, LT and GT, the index is the same whether the item is excluded or not
            ' (121 to 124). Only CP (133 excluded, 131 included) and the fallback (119/120,
            ' matching FixLeafNode) depend on the exclusion flag.
            Case SelUISelectionType.FixValue
                If pSelItem.IsExcluded Then
                    Select Case pSelItem.OperatorType
                        Case api.SELTOperatorType.EQL
                            Return 121
                        Case api.SELTOperatorType.NE
                            Return 122
                        Case api.SELTOperatorType.LT
                            Return 123
                        Case api.SELTOperatorType.GT
                            Return 124
                        Case api.SELTOperatorType.CP
                            Return 133
                        Case Else
                            Return 119
                    End Select
                Else
                    Select Case pSelItem.OperatorType
                        Case api.SELTOperatorType.EQL
                            Return 121
                        Case api.SELTOperatorType.NE
                            Return 122
                        Case api.SELTOperatorType.LT
                            Return 123
                        Case api.SELTOperatorType.GT
                            Return 124
                        Case api.SELTOperatorType.CP
                            Return 131
                        Case Else
                            Return 120
                    End Select
                End If
            Case SelUISelectionType.FixValueRange
                If pSelItem.IsExcluded Then
                    Return 111
                Else
                    Return 112
                End If
            ' EQL to GT map to 127 to 130 whatever the exclusion flag. Only the fallback differs:
            ' 125 when excluded, 126 when included.
            Case SelUISelectionType.VariableValue
                If pSelItem.IsExcluded Then
                    Select Case pSelItem.OperatorType
                        Case api.SELTOperatorType.EQL
                            Return 127
                        Case api.SELTOperatorType.NE
                            Return 128
                        Case api.SELTOperatorType.LT
                            Return 129
                        Case api.SELTOperatorType.GT
                            Return 130
                        Case Else
                            Return 125
                    End Select
                Else
                    Select Case pSelItem.OperatorType
                        Case api.SELTOperatorType.EQL
                            Return 127
                        Case api.SELTOperatorType.NE
                            Return 128
                        Case api.SELTOperatorType.LT
                            Return 129
                        Case api.SELTOperatorType.GT
                            Return 130
                        Case Else
                            Return 126
                    End Select
                End If
            Case SelUISelectionType.VariableRange
                If pSelItem.IsExcluded Then
                    ' When excluded, only BT gets its own index (113). Even EQL to GT fall back to
                    ' 125 here, unlike the included branch below.
                    Select Case pSelItem.OperatorType
                        Case api.SELTOperatorType.BT
                            Return 113
                        Case Else
                            Return 125
                    End Select
                Else
                    Select Case pSelItem.OperatorType
                        Case api.SELTOperatorType.BT
                            Return 114
                        Case api.SELTOperatorType.EQL
                            Return 127
                        Case api.SELTOperatorType.NE
                            Return 128
                        Case api.SELTOperatorType.LT
                            Return 129
                        Case api.SELTOperatorType.GT
                            Return 130
                        Case Else
                            Return 126
                    End Select
                End If
            Case SelUISelectionType.VariableNode
                If pSelItem.IsExcluded Then
                    Return 117
                Else
                    Return 118
                End If
            ' Compound items get 280 whether excluded or not. Any unlisted selection type gets 41.
            Case SelUISelectionType.Compound
                Return 280
            Case Else
                Return 41
        End Select
    End Function

#End Region

End Class
