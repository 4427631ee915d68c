Option Explicit On
Option Strict On

Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

'****************************************************************************************************
' Stand-in for the backend server that the value source SelGetMetaData reads over RFC in the larger
' program, which can't be had here. It serves the server's tables (info objects, master data,
' hierarchies, variables) from SelRfcData.xml, invented sample data embedded in this assembly, and
' keeps each user's history, favourites and settings in the file <PersonalDataFolder>\<User>.xml.
' Variables that the host's variable editor creates, changes or deletes are kept in memory for the
' session. It only hands out and stores rows: searching, filtering and validating are
' SelGetMetaData's work.
'****************************************************************************************************

Namespace com.sap.bi.et.selector.api

    ''' <summary>
    ''' The backend server: reads its tables and reads and writes the user's personal data.
    ''' Every read returns new rows; an unknown name gives Nothing (ReadInfoObject) or an empty list.
    ''' </summary>
    Public Class SelRfcInterface

#Region "Members"
        Private Const cDATA_RESOURCE As String = "SelRfcData.xml"

        Private Shared ReadOnly mLock As New Object
        Private Shared mData As XElement
        Private Shared mPersonalDataFolder As String = _
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Selector")

        ' The user logged on to the server; names the personal file.
        Private ReadOnly mUser As String = Environment.UserName
#End Region

#Region "Properties"
        ''' <summary>
        ''' Folder of the users' personal files, for every instance (tests point it at a temporary
        ''' folder). Created on the first write.
        ''' </summary>
        Public Shared Property PersonalDataFolder() As String
            Get
                Return mPersonalDataFolder
            End Get
            Set(ByVal iValue As String)
                mPersonalDataFolder = iValue
            End Set
        End Property
#End Region

#Region "Server tables"
        ''' <summary>
        ''' The info object's properties and attributes, or Nothing when the server has none of
        ''' that name.
        ''' </summary>
        Public Function ReadInfoObject(ByVal iTechName As String) As SelRfcInfoObject
            Dim lElement As XElement = FindInfoObject(iTechName)
            If lElement Is Nothing Then Return Nothing

            Dim lInfoObject As New SelRfcInfoObject
            lInfoObject.TechName = lElement.@name
            lInfoObject.Text = Field(lElement, "text")
            lInfoObject.DataType = Field(lElement, "dataType")
            lInfoObject.Options = Words(lElement, "allow")
            lInfoObject.TextTypes = Words(lElement, "texts")
            lInfoObject.Presentation = Field(lElement, "presentation")
            lInfoObject.TextType = Field(lElement, "textType")
            lInfoObject.ReadModes = Words(lElement, "readModes")
            lInfoObject.MaxRows = CInt(Field(lElement, "maxRows", "-1"))
            lInfoObject.TimeDependent = Field(lElement, "timeDependent") = "true"
            lInfoObject.StructureTimeDependent = Field(lElement, "structureTimeDependent") = "true"
            lInfoObject.VersionDependent = Field(lElement, "versionDependent") = "true"
            lInfoObject.Compound = Field(lElement, "compound") = "true"
            lInfoObject.BaseCharName = Field(lElement, "baseChar")
            For Each lAttributeElement As XElement In lElement.<attribute>
                Dim lAttribute As New SelRfcAttribute
                lAttribute.TechName = lAttributeElement.@name
                lAttribute.Text = Field(lAttributeElement, "text")
                lAttribute.Visible = Field(lAttributeElement, "visible") = "true"
                lInfoObject.Attributes.Add(lAttribute)
            Next
            Return lInfoObject
        End Function

        ''' <summary>
        ''' Every info object the server serves, in the order of its tables.
        ''' </summary>
        Public Function ReadInfoObjects() As List(Of SelRfcInfoObject)
            Dim lInfoObjects As New List(Of SelRfcInfoObject)
            For Each lElement As XElement In Data.<infoObject>
                lInfoObjects.Add(ReadInfoObject(lElement.@name))
            Next
            Return lInfoObjects
        End Function

        ''' <summary>
        ''' The info object's master data in the server's order (by key), with texts and attribute
        ''' values; with iOnlyAuthorized only the values the user is authorized for.
        ''' </summary>
        Public Function ReadMasterData(ByVal iInfoObject As String, ByVal iOnlyAuthorized As Boolean) As List(Of SelRfcValue)
            Dim lValues As New List(Of SelRfcValue)
            Dim lInfoObject As XElement = FindInfoObject(iInfoObject)
            If lInfoObject Is Nothing Then Return lValues

            For Each lElement As XElement In lInfoObject.<value>
                If iOnlyAuthorized AndAlso Field(lElement, "authorized") = "false" Then Continue For
                Dim lValue As New SelRfcValue
                lValue.Key = lElement.@key
                lValue.ShortText = Field(lElement, "short")
                lValue.MediumText = Field(lElement, "medium")
                lValue.LongText = Field(lElement, "long")
                For Each lAttribute As XElement In lElement.<attr>
                    lValue.Attributes(lAttribute.@name) = Field(lAttribute, "key")
                Next
                lValues.Add(lValue)
            Next
            Return lValues
        End Function

        ''' <summary>
        ''' The hierarchies over the info object's values: one row per version and validity.
        ''' </summary>
        Public Function ReadHierarchies(ByVal iInfoObject As String) As List(Of SelRfcHierarchy)
            Dim lHierarchies As New List(Of SelRfcHierarchy)
            Dim lSid As Integer = 0
            For Each lElement As XElement In Data.<hierarchy>
                lSid += 1
                If lElement.@infoObject <> iInfoObject Then Continue For
                Dim lHierarchy As New SelRfcHierarchy
                lHierarchy.TechName = lElement.@name
                lHierarchy.Text = Field(lElement, "text")
                lHierarchy.Version = Field(lElement, "version")
                lHierarchy.DateTo = Field(lElement, "dateTo")
                lHierarchy.Sid = CStr(lSid)
                lHierarchies.Add(lHierarchy)
            Next
            Return lHierarchies
        End Function

        ''' <summary>
        ''' All nodes of one hierarchy, each parent before its children and children in their
        ''' order. Root nodes have ParentId "". With iDateTo (yyyyMMdd) the hierarchy of that name and
        ''' version valid on that date is read, without it the first one.
        ''' </summary>
        Public Function ReadHierarchyNodes(ByVal iInfoObject As String, ByVal iHierarchy As String, _
                                           ByVal iVersion As String, ByVal iDateTo As String) As List(Of SelRfcHierNode)
            Dim lNodes As New List(Of SelRfcHierNode)
            For Each lElement As XElement In Data.<hierarchy>
                If lElement.@infoObject = iInfoObject AndAlso lElement.@name = iHierarchy _
                   AndAlso Field(lElement, "version") = If(iVersion, "") _
                   AndAlso (String.IsNullOrEmpty(iDateTo) OrElse (String.CompareOrdinal(Field(lElement, "dateFrom"), iDateTo) <= 0 _
                                                                AndAlso String.CompareOrdinal(iDateTo, Field(lElement, "dateTo")) <= 0)) Then
                    Dim lTexts As New Dictionary(Of String, SelRfcValue)
                    For Each lValue As SelRfcValue In ReadMasterData(iInfoObject, False)
                        lTexts(lValue.Key) = lValue
                    Next
                    AddChildNodes(lElement, "", iInfoObject, lTexts, lNodes)
                    Exit For
                End If
            Next
            Return lNodes
        End Function

        ''' <summary>
        ''' All the server's variables, with their values.
        ''' </summary>
        Public Function ReadVariables() As List(Of SelRfcVariable)
            Dim lVariables As New List(Of SelRfcVariable)
            For Each lElement As XElement In Data.<variable>
                Dim lVariable As New SelRfcVariable
                lVariable.TechName = lElement.@name
                lVariable.Text = Field(lElement, "text")
                lVariable.InfoObject = Field(lElement, "infoObject")
                lVariable.Type = Field(lElement, "type")
                lVariable.Selection = Field(lElement, "selection")
                lVariable.Hierarchy = Field(lElement, "hierarchy")
                lVariable.ContextFree = Field(lElement, "contextFree") = "true"
                For Each lValueElement As XElement In lElement.<value>
                    Dim lValue As New SelRfcVariableValue
                    lValue.Sign = Field(lValueElement, "sign")
                    lValue.Operator = Field(lValueElement, "option")
                    lValue.Low = Field(lValueElement, "low")
                    lValue.High = Field(lValueElement, "high")
                    lVariable.Values.Add(lValue)
                Next
                lVariables.Add(lVariable)
            Next
            Return lVariables
        End Function

        ''' <summary>
        ''' Adds iVariable (with its values) to the server's variables, or replaces the variable
        ''' of its name, for the rest of the session: the data file itself is not written.
        ''' </summary>
        Public Sub WriteVariable(ByVal iVariable As SelRfcVariable)
            Dim lElement As New XElement("variable", New XAttribute("name", iVariable.TechName), _
                New XAttribute("text", If(iVariable.Text, "")), New XAttribute("infoObject", iVariable.InfoObject), _
                New XAttribute("type", iVariable.Type), New XAttribute("selection", iVariable.Selection), _
                New XAttribute("hierarchy", If(iVariable.Hierarchy, "")), New XAttribute("contextFree", If(iVariable.ContextFree, "true", "false")))
            For Each lValue As SelRfcVariableValue In iVariable.Values
                lElement.Add(New XElement("value", New XAttribute("sign", lValue.Sign), New XAttribute("option", lValue.Operator), _
                    New XAttribute("low", If(lValue.Low, "")), New XAttribute("high", If(lValue.High, ""))))
            Next
            SyncLock mLock
                Dim lOld As XElement = FindElement("variable", iVariable.TechName)
                If lOld Is Nothing Then
                    Data.Add(lElement)
                Else
                    lOld.ReplaceWith(lElement)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Removes the variable iTechName from the server's variables for the rest of the
        ''' session; False when there is none of that name.
        ''' </summary>
        Public Function DeleteVariable(ByVal iTechName As String) As Boolean
            SyncLock mLock
                Dim lElement As XElement = FindElement("variable", iTechName)
                If lElement Is Nothing Then Return False
                lElement.Remove()
                Return True
            End SyncLock
        End Function
#End Region

#Region "Personal data"
        ''' <summary>
        ''' The user's history for the info object, most recent first as it was written.
        ''' </summary>
        Public Function ReadHistory(ByVal iInfoObject As String) As List(Of SelRfcPersonalValue)
            Return ReadPersonalValues(iInfoObject, "history")
        End Function

        ''' <summary>
        ''' Replaces the user's history for the info object.
        ''' </summary>
        Public Sub WriteHistory(ByVal iInfoObject As String, ByVal iValues As IEnumerable(Of SelRfcPersonalValue))
            WritePersonalValues(iInfoObject, "history", iValues)
        End Sub

        ''' <summary>
        ''' The user's favourites for the info object; a value set holds its values in Children.
        ''' </summary>
        Public Function ReadFavourites(ByVal iInfoObject As String) As List(Of SelRfcPersonalValue)
            Return ReadPersonalValues(iInfoObject, "favourites")
        End Function

        ''' <summary>
        ''' Replaces the user's favourites for the info object, value sets with their Children.
        ''' </summary>
        Public Sub WriteFavourites(ByVal iInfoObject As String, ByVal iValues As IEnumerable(Of SelRfcPersonalValue))
            WritePersonalValues(iInfoObject, "favourites", iValues)
        End Sub

        ''' <summary>
        ''' The user's settings for the info object, by name; empty when none were written.
        ''' </summary>
        Public Function ReadSettings(ByVal iInfoObject As String) As Dictionary(Of String, String)
            Dim lSettings As New Dictionary(Of String, String)
            SyncLock mLock
                Dim lList As XElement = PersonalList(LoadPersonalFile(), iInfoObject, "settings", False)
                If lList IsNot Nothing Then
                    For Each lElement As XElement In lList.<setting>
                        lSettings(lElement.@name) = Field(lElement, "value")
                    Next
                End If
            End SyncLock
            Return lSettings
        End Function

        ''' <summary>
        ''' Replaces the user's settings for the info object.
        ''' </summary>
        Public Sub WriteSettings(ByVal iInfoObject As String, ByVal iSettings As IDictionary(Of String, String))
            SyncLock mLock
                Dim lFile As XDocument = LoadPersonalFile()
                Dim lList As XElement = PersonalList(lFile, iInfoObject, "settings", True)
                lList.RemoveNodes()
                For Each lSetting As KeyValuePair(Of String, String) In iSettings
                    lList.Add(New XElement("setting", New XAttribute("name", lSetting.Key), New XAttribute("value", If(lSetting.Value, ""))))
                Next
                SavePersonalFile(lFile)
            End SyncLock
        End Sub
#End Region

#Region "Private helpers"
        ''' <summary>
        ''' The server's tables, read once from the embedded data file.
        ''' </summary>
        Private Shared ReadOnly Property Data() As XElement
            Get
                SyncLock mLock
                    If mData Is Nothing Then
                        Using lStream As Stream = GetType(SelRfcInterface).Assembly.GetManifestResourceStream(cDATA_RESOURCE)
                            mData = XDocument.Load(lStream).Root
                        End Using
                    End If
                    Return mData
                End SyncLock
            End Get
        End Property

        Private Shared Function FindInfoObject(ByVal iTechName As String) As XElement
            Return FindElement("infoObject", iTechName)
        End Function

        ''' <summary>
        ''' The server's iElementName element named iTechName, or Nothing.
        ''' </summary>
        Private Shared Function FindElement(ByVal iElementName As String, ByVal iTechName As String) As XElement
            For Each lElement As XElement In Data.Elements(iElementName)
                If lElement.@name = iTechName Then Return lElement
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' An XML attribute's value; iDefault when the element has no such attribute.
        ''' </summary>
        Private Shared Function Field(ByVal iElement As XElement, ByVal iName As String, Optional ByVal iDefault As String = "") As String
            Dim lAttribute As XAttribute = iElement.Attribute(iName)
            If lAttribute Is Nothing Then Return iDefault
            Return lAttribute.Value
        End Function

        Private Shared Function Words(ByVal iElement As XElement, ByVal iName As String) As List(Of String)
            Return New List(Of String)(Field(iElement, iName).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
        End Function

        ''' <summary>
        ''' Adds the child nodes and leaves of iParent, each followed by its own subtree; ids count
        ''' up from 1 in that order.
        ''' </summary>
        Private Shared Sub AddChildNodes(ByVal iParent As XElement, ByVal iParentId As String, ByVal iInfoObject As String, _
                                         ByVal iTexts As Dictionary(Of String, SelRfcValue), _
                                         ByVal cNodes As List(Of SelRfcHierNode))
            For Each lElement As XElement In iParent.<node>
                Dim lNode As New SelRfcHierNode
                lNode.NodeId = CStr(cNodes.Count + 1)
                lNode.ParentId = iParentId
                lNode.InfoObject = "0HIER_NODE"
                lNode.Name = lElement.@name
                lNode.ShortText = Field(lElement, "text")
                lNode.MediumText = lNode.ShortText
                lNode.LongText = lNode.ShortText
                lNode.HasChildren = lElement.Element("node") IsNot Nothing OrElse Field(lElement, "leaves") <> ""
                cNodes.Add(lNode)
                AddChildNodes(lElement, lNode.NodeId, iInfoObject, iTexts, cNodes)
            Next
            For Each lKey As String In Words(iParent, "leaves")
                Dim lLeaf As New SelRfcHierNode
                lLeaf.NodeId = CStr(cNodes.Count + 1)
                lLeaf.ParentId = iParentId
                lLeaf.InfoObject = iInfoObject
                lLeaf.Name = lKey
                If iTexts.ContainsKey(lKey) Then
                    lLeaf.ShortText = iTexts(lKey).ShortText
                    lLeaf.MediumText = iTexts(lKey).MediumText
                    lLeaf.LongText = iTexts(lKey).LongText
                End If
                cNodes.Add(lLeaf)
            Next
        End Sub

        Private Function PersonalFilePath() As String
            Return Path.Combine(PersonalDataFolder, mUser & ".xml")
        End Function

        Private Function LoadPersonalFile() As XDocument
            If File.Exists(PersonalFilePath()) Then
                Return XDocument.Load(PersonalFilePath())
            End If
            Return New XDocument(New XElement("personal"))
        End Function

        Private Sub SavePersonalFile(ByVal iFile As XDocument)
            Directory.CreateDirectory(PersonalDataFolder)
            iFile.Save(PersonalFilePath())
        End Sub

        ''' <summary>
        ''' The list element (history, favourites, settings) of the info object in the personal
        ''' file; with iCreate it is added when missing, otherwise Nothing is returned then.
        ''' </summary>
        Private Shared Function PersonalList(ByVal iFile As XDocument, ByVal iInfoObject As String, _
                                             ByVal iList As String, ByVal iCreate As Boolean) As XElement
            Dim lInfoObject As XElement = Nothing
            For Each lElement As XElement In iFile.Root.<infoObject>
                If lElement.@name = iInfoObject Then lInfoObject = lElement
            Next
            If lInfoObject Is Nothing Then
                If Not iCreate Then Return Nothing
                lInfoObject = New XElement("infoObject", New XAttribute("name", iInfoObject))
                iFile.Root.Add(lInfoObject)
            End If
            Dim lList As XElement = lInfoObject.Element(iList)
            If lList Is Nothing AndAlso iCreate Then
                lList = New XElement(iList)
                lInfoObject.Add(lList)
            End If
            Return lList
        End Function

        Private Function ReadPersonalValues(ByVal iInfoObject As String, ByVal iList As String) As List(Of SelRfcPersonalValue)
            Dim lValues As New List(Of SelRfcPersonalValue)
            SyncLock mLock
                Dim lList As XElement = PersonalList(LoadPersonalFile(), iInfoObject, iList, False)
                If lList IsNot Nothing Then
                    For Each lElement As XElement In lList.<value>
                        lValues.Add(ToPersonalValue(lElement))
                    Next
                End If
            End SyncLock
            Return lValues
        End Function

        Private Sub WritePersonalValues(ByVal iInfoObject As String, ByVal iList As String, ByVal iValues As IEnumerable(Of SelRfcPersonalValue))
            SyncLock mLock
                Dim lFile As XDocument = LoadPersonalFile()
                Dim lList As XElement = PersonalList(lFile, iInfoObject, iList, True)
                lList.RemoveNodes()
                For Each lValue As SelRfcPersonalValue In iValues
                    lList.Add(ToElement(lValue))
                Next
                SavePersonalFile(lFile)
            End SyncLock
        End Sub

        ''' <summary>
        ''' A personal value as a "value" element: each String field that is set as an XML
        ''' attribute of its name, each child as a "value" element inside.
        ''' </summary>
        Private Shared Function ToElement(ByVal iValue As SelRfcPersonalValue) As XElement
            Dim lElement As New XElement("value")
            For Each lField As FieldInfo In GetType(SelRfcPersonalValue).GetFields()
                If lField.FieldType Is GetType(String) AndAlso lField.GetValue(iValue) IsNot Nothing Then
                    lElement.SetAttributeValue(lField.Name, lField.GetValue(iValue))
                End If
            Next
            For Each lChild As SelRfcPersonalValue In iValue.Children
                lElement.Add(ToElement(lChild))
            Next
            Return lElement
        End Function

        Private Shared Function ToPersonalValue(ByVal iElement As XElement) As SelRfcPersonalValue
            Dim lValue As New SelRfcPersonalValue
            For Each lField As FieldInfo In GetType(SelRfcPersonalValue).GetFields()
                If lField.FieldType Is GetType(String) AndAlso iElement.Attribute(lField.Name) IsNot Nothing Then
                    lField.SetValue(lValue, iElement.Attribute(lField.Name).Value)
                End If
            Next
            For Each lChild As XElement In iElement.<value>
                lValue.Children.Add(ToPersonalValue(lChild))
            Next
            Return lValue
        End Function
#End Region

    End Class

#Region "Rows"
    ''' <summary>
    ''' An info object (characteristic) as the server describes it.
    ''' </summary>
    Public Class SelRfcInfoObject
        Public TechName As String
        Public Text As String
        ''' <summary>CHAR, NUMC or DATS (a date).</summary>
        Public DataType As String
        ''' <summary>
        ''' What the server offers for the characteristic: DirectInput, LowerCase, VariableOffset,
        ''' Hierarchies, HierarchyVariables, OnlyHierarchies, TempHierJoin.
        ''' </summary>
        Public Options As New List(Of String)
        ''' <summary>The text types the values have: Short, Medium, Long.</summary>
        Public TextTypes As New List(Of String)
        ''' <summary>Default display: Key, Text, KeyAndText or TextAndKey.</summary>
        Public Presentation As String
        ''' <summary>Default text type: Short, Medium or Long.</summary>
        Public TextType As String
        ''' <summary>The allowed read modes, the default first.</summary>
        Public ReadModes As New List(Of String)
        ''' <summary>Default maximum number of values read; -1 for no limit.</summary>
        Public MaxRows As Integer
        Public TimeDependent As Boolean
        Public StructureTimeDependent As Boolean
        Public VersionDependent As Boolean
        Public Compound As Boolean
        ''' <summary>The reference characteristic, "" when none.</summary>
        Public BaseCharName As String
        Public Attributes As New List(Of SelRfcAttribute)

        Public Function Allows(ByVal iOption As String) As Boolean
            Return Options.Contains(iOption)
        End Function
    End Class

    ''' <summary>
    ''' An attribute of an info object; TechName names an info object of the server, whose master
    ''' data holds the texts of the attribute's values.
    ''' </summary>
    Public Class SelRfcAttribute
        Public TechName As String
        Public Text As String
        ''' <summary>Shown as a column by default.</summary>
        Public Visible As Boolean
    End Class

    ''' <summary>
    ''' A master data value; Attributes maps attribute names to the attribute value keys.
    ''' </summary>
    Public Class SelRfcValue
        Public Key As String
        Public ShortText As String
        Public MediumText As String
        Public LongText As String
        Public Attributes As New Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' A hierarchy in one version and validity period (dates yyyyMMdd); Sid identifies it.
    ''' </summary>
    Public Class SelRfcHierarchy
        Public TechName As String
        Public Text As String
        Public Version As String
        Public DateTo As String
        Public Sid As String
    End Class

    ''' <summary>
    ''' A hierarchy node: a text node (InfoObject 0HIER_NODE) or a leaf holding a value of the
    ''' hierarchy's info object (Name is the value's key).
    ''' </summary>
    Public Class SelRfcHierNode
        Public NodeId As String
        Public ParentId As String
        Public InfoObject As String
        Public Name As String
        Public ShortText As String
        Public MediumText As String
        Public LongText As String
        Public HasChildren As Boolean
    End Class

    ''' <summary>
    ''' A variable: Type is Value, HierarchyNode, Hierarchy, Text or Formula; Selection is Single,
    ''' Multiple, Interval or SelectionOption; Hierarchy names the hierarchy of a node variable.
    ''' </summary>
    Public Class SelRfcVariable
        Public TechName As String
        Public Text As String
        Public InfoObject As String
        Public Type As String
        Public Selection As String
        Public Hierarchy As String
        Public ContextFree As Boolean
        Public Values As New List(Of SelRfcVariableValue)
    End Class

    ''' <summary>
    ''' A value of a variable: Sign I or E, Operator EQ, BT, CP, ...; High only for BT.
    ''' </summary>
    Public Class SelRfcVariableValue
        Public Sign As String
        Public [Operator] As String
        Public Low As String
        Public High As String
    End Class

    ''' <summary>
    ''' A history or favourite entry as stored for the user. Every String field that is set is
    ''' written and read back as it is (flags, operator and sign in whatever form the caller
    ''' chooses); a value set keeps its values in Children.
    ''' </summary>
    Public Class SelRfcPersonalValue
        Public Key As String
        Public TechName As String
        Public DisplayText As String
        Public LowFlag As String
        Public HighFlag As String
        Public [Operator] As String
        Public Sign As String
        Public LowValue As String
        Public LowExternalValue As String
        Public LowExternalValueNC As String
        Public LowText As String
        Public HighValue As String
        Public HighExternalValue As String
        Public HighText As String
        Public NodeIObjName As String
        Public HierName As String
        Public HierVersion As String
        Public HierDateTo As String
        Public ValueSetId As String
        Public ValueSetText As String
        Public Children As New List(Of SelRfcPersonalValue)
    End Class
#End Region

End Namespace
