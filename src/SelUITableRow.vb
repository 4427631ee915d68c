' Builds one table row from one of four sources: a selection value, a variable, a fully selected
' value or a status value. Each row stores a row type, a key/text pair, attribute values and the
' source object as Tag. Each constructor picks the row type from its input. Only the
' selection-value constructor fills attribute values; the others leave the list empty. Rows are
' read-only after construction.
Option Strict On
Option Explicit On 

Friend Class SelUITableRow
    Implements ISelUITableRow

  Private mValueType As SelUIKeyTextValueType
  Private mValue As ISelUIKeyTextValue
  Private mAttributeValues As SelUIKeyTextValueList
  Private mTag As Object

  Public Sub New(ByVal iValue As api.ISelSelectionValue, ByVal iInfoObject As api.ISelInfoObject, ByVal iIsHierNode As Boolean, ByVal iExecutionMode As api.SELTExecutionMode)
    With iValue
      ' Hierarchy nodes become FixLeafNode or FixNode depending on IsLeafNode; everything else is
      ' a plain FixValue.
      If iIsHierNode Then
        If iValue.IsLeafNode Then
          mValueType = SelUIKeyTextValueType.FixLeafNode
        Else
          mValueType = SelUIKeyTextValueType.FixNode
        End If
      Else
        mValueType = SelUIKeyTextValueType.FixValue
      End If

      Dim lText As String = String.Empty
      ' The text length follows the info object's text type, and iValue must also implement
      ' ISelTexts or the cast fails. A text type other than these three leaves lText empty.
      Select Case iInfoObject.TextType
        Case api.SELTTextType.LongText : lText = CType(iValue, api.ISelTexts).LongText
        Case api.SELTTextType.MediumText : lText = CType(iValue, api.ISelTexts).MediumText
        Case api.SELTTextType.ShortText : lText = CType(iValue, api.ISelTexts).ShortText
      End Select
      ' An empty or missing text falls back to DisplayText. For example, a value with no long text
      ' still shows its display text when LongText is requested.
      If lText Is Nothing OrElse lText = String.Empty Then
        lText = CType(iValue, api.ISelTexts).DisplayText
      End If
      ' The key is the technical name built from the value's technical name and external value. It
      ' is shaped by the info object's concatenation and compound flags and by the execution mode.
      mValue = New SelUIKeyTextValue(SelUIUtil.ToTechnicalName(.TechName, .ExternalValueNC, iInfoObject.UseConcatenatedValue, iInfoObject.IsCompoundCharacteristic, iExecutionMode), lText)

      mAttributeValues = Me.GetAttributeValues(iValue, iInfoObject)
      mTag = iValue
    End With
  End Sub

  Public Sub New(ByVal pVariable As api.ISelVariable)
    With pVariable
      mValueType = SelUIKeyTextValueType.VariableValue
      mValue = New SelUIKeyTextValue(.TechName, .DisplayText)
      mAttributeValues = New SelUIKeyTextValueList
      mTag = pVariable
    End With
  End Sub

  Public Sub New(ByVal pSelectionRow As api.ISelFullSelectedValue, ByVal iInfoObject As api.ISelInfoObject)
    With pSelectionRow
      ' Single values become FixValue, variables become VariableValue, and every other low flag
      ' becomes AutoNode.
      If .LowFlag = api.SELTLowHighFlag.SELTLHFSingleValue Then
        mValueType = SelUIKeyTextValueType.FixValue
      ElseIf .LowFlag = api.SELTLowHighFlag.SELTLHFVariable Then
        mValueType = SelUIKeyTextValueType.VariableValue
      Else
        mValueType = SelUIKeyTextValueType.AutoNode
      End If

      ' Here the high and low external values feed the key, with no execution mode, and the text
      ' is always the low value's text.
      Dim lValueNC As String = SelUIUtil.ToTechnicalName(.ValueHighExt, .ValueLowExtNC, iInfoObject.UseConcatenatedValue, iInfoObject.IsCompoundCharacteristic, api.SELTExecutionMode.None)
      mValue = New SelUIKeyTextValue(lValueNC, .ValueLowText)

      mAttributeValues = New SelUIKeyTextValueList
      mTag = pSelectionRow
    End With
  End Sub

  Friend Sub New(ByVal iStatusValue As SelUIStatusValue)
    mValueType = SelUIKeyTextValueType.StatusValue
    mValue = New SelUIKeyTextValue(iStatusValue.Key, iStatusValue.Text)
    mAttributeValues = New SelUIKeyTextValueList
    mTag = iStatusValue
  End Sub

  Public ReadOnly Property ValueType() As SelUIKeyTextValueType Implements ISelUITableRow.ValueType
    Get
      ValueType = mValueType
    End Get
  End Property

  Public ReadOnly Property Value() As ISelUIKeyTextValue Implements ISelUITableRow.Value
    Get
      Value = mValue
    End Get
  End Property

  Public ReadOnly Property AttributeValues() As SelUIKeyTextValueList Implements ISelUITableRow.AttributeValues
    Get
      AttributeValues = mAttributeValues
    End Get
  End Property

  Public ReadOnly Property Tag() As Object Implements ISelUITableRow.Tag
    Get
      Tag = mTag
    End Get
  End Property

  ''' <summary>
  ''' Produces one key/text pair per visible attribute, in the order the info object lists them.
  ''' Hidden attributes are skipped, and with none visible the list is empty.
  ''' </summary>
  Private Function GetAttributeValues(ByVal iValue As api.ISelSelectionValue, ByVal iInfoObject As api.ISelInfoObject) As SelUIKeyTextValueList
    Dim lReturnValue As New SelUIKeyTextValueList
    Dim lKeyTextValue As SelUIKeyTextValue
    For Each lAttribute As api.ISelAttribute In iInfoObject.Attributes
      If lAttribute.Visible Then
        lKeyTextValue = New SelUIKeyTextValue(iValue.AttributeKey(lAttribute.TechName), iValue.AttributeText(lAttribute.TechName))
        lReturnValue.Add(lKeyTextValue)
      End If
    Next lAttribute
    GetAttributeValues = lReturnValue
  End Function
End Class
