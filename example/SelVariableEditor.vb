Option Strict On
Option Explicit On

'****************************************************************************************************
' Stand-in for the host program's variable wizard (ISelVariableEditor), which is not rebuilt here.
' It creates a variable of the asked type for the characteristic in the backend stand-in's data,
' edits an existing variable's description and deletes a variable; the backend keeps the changes
' for the session. The description is asked through the function the host hands in.
'****************************************************************************************************

''' <summary>
''' The host's variable editor, as the variables tool calls it: one of NewVariable or
''' EditVariableByUID, then GetEditorResult for the variable worked on; or DeleteVariableByUID.
''' Variables are named by their technical name, which the backend stand-in also uses as Uid.
''' </summary>
Public Class SelVariableEditor
    Implements ISelVariableEditor

#Region "Member fields"
    Private ReadOnly mRfc As New SelRfcInterface
    ''' <summary>Asks the user for a description, given the current one; "" cancels.</summary>
    Private ReadOnly mAskDescription As Func(Of String, String)
    ''' <summary>The variable last created or edited; Nothing after a cancel.</summary>
    Private mVariable As SelRfcVariable
#End Region

    Public Sub New(ByVal iAskDescription As Func(Of String, String))
        mAskDescription = iAskDescription
    End Sub

#Region "ISelVariableEditor"
    ''' <summary>
    ''' The stand-in always keeps the type and characteristic it is asked for, so there is
    ''' nothing to restrict.
    ''' </summary>
    Public Sub SetRestrictions(ByVal iRestrictTypes As Boolean, ByVal iRestrictInfoObject As Boolean) Implements ISelVariableEditor.SetRestrictions
    End Sub

    ''' <summary>
    ''' Creates a variable of iVariableType for iInfoObjectName, named Z + the characteristic's
    ''' name + a free number, for a single value entered when the report runs. The stand-in
    ''' knows no query, so iIsFilterArea changes nothing.
    ''' </summary>
    Public Sub NewVariable(ByVal iVariableType As SELTVariableType, ByVal iInfoObjectName As String, ByVal iIsFilterArea As Boolean) Implements ISelVariableEditor.NewVariable
        mVariable = Nothing
        Dim lText As String = mAskDescription("")
        If String.IsNullOrEmpty(lText) Then
            Return
        End If
        Dim lVariable As New SelRfcVariable
        Dim lNumber As Integer = 0
        Do
            lNumber += 1
            lVariable.TechName = "Z" & iInfoObjectName.TrimStart("0"c) & "_" & lNumber.ToString()
        Loop While FindVariable(lVariable.TechName) IsNot Nothing
        lVariable.Text = lText
        lVariable.InfoObject = iInfoObjectName
        lVariable.Selection = "Single"
        Select Case iVariableType
            Case SELTVariableType.SELTVariableTypeHierarchyNode
                lVariable.Type = "HierarchyNode"
            Case SELTVariableType.SELTVariableTypeHierarchies
                lVariable.Type = "Hierarchy"
            Case SELTVariableType.SELTVariableTypeTexts
                lVariable.Type = "Text"
            Case SELTVariableType.SELTVariableTypeFormulas
                lVariable.Type = "Formula"
            Case Else
                lVariable.Type = "Value"
        End Select
        mRfc.WriteVariable(lVariable)
        mVariable = lVariable
    End Sub

    ''' <summary>
    ''' Asks for a new description of the variable iUid and stores it; its other properties and
    ''' values stay.
    ''' </summary>
    Public Sub EditVariableByUID(ByVal iUid As String) Implements ISelVariableEditor.EditVariableByUID
        mVariable = FindVariable(iUid)
        If mVariable Is Nothing Then
            Return
        End If
        Dim lText As String = mAskDescription(mVariable.Text)
        If String.IsNullOrEmpty(lText) Then
            mVariable = Nothing
            Return
        End If
        mVariable.Text = lText
        mRfc.WriteVariable(mVariable)
    End Sub

    ''' <summary>
    ''' Deletes the variable iUid; False when there is none.
    ''' </summary>
    Public Function DeleteVariableByUID(ByVal iUid As String) As Boolean Implements ISelVariableEditor.DeleteVariableByUID
        Return mRfc.DeleteVariable(iUid)
    End Function

    ''' <summary>
    ''' The variable last created or edited, as the value source reads it; the arguments stay
    ''' as they are after a cancel.
    ''' </summary>
    Public Sub GetEditorResult(ByRef cUid As String, ByRef cTechName As String, ByRef cVariableType As SELTVariableType, ByRef cLongText As String, ByRef cIsContextFree As Boolean, ByRef cParameterSelection As SELTParameterSelection, ByRef cIsDate As Boolean, ByRef cIsVersion As Boolean) Implements ISelVariableEditor.GetEditorResult
        If mVariable Is Nothing Then
            Return
        End If
        Dim lValueSource As New SelGetMetaData(mRfc)
        lValueSource.LoadVariables(New SelInfoObject(mVariable.InfoObject))
        Dim lVariable As ISelVariable = lValueSource.Variables(mVariable.TechName)
        cUid = lVariable.Uid
        cTechName = lVariable.TechName
        cVariableType = lVariable.VariableType
        cLongText = lVariable.LongText
        cIsContextFree = lVariable.IsContextFree
        cParameterSelection = lVariable.ParameterSelection
        cIsDate = lVariable.IsDate
        cIsVersion = lVariable.IsVersion
    End Sub
#End Region

    Private Function FindVariable(ByVal iTechName As String) As SelRfcVariable
        Return mRfc.ReadVariables().Find(Function(iVariable As SelRfcVariable) iVariable.TechName = iTechName)
    End Function

End Class
