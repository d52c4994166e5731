' Stand-in for the host program (the designer): its parameter model, namespace
' com.sap.bi.et.wad.WADServices (WADcParameterSet, WADcParameterInstance, WADcMDParam,
' PSParameterSet, ParameterSetResizeException). Written from what the src callers need.
'
' DATA FORMAT
' A parameter set is an XML document in the namespace http://xml.sap.com/2005/01/bi/wad/bisp
' (prefix bi):
'
'   <bi:parameterset xmlns:bi="http://xml.sap.com/2005/01/bi/wad/bisp">
'     <bi:item type="COMPONENT_TYPE" name="ITEM_1">
'       <bi:param name="WIDTH" type="Int2" label="Width" default="300" value="400"/>
'       ...
'     </bi:item>
'   </bi:parameterset>
'
' Every element in that namespace is a WADcParameterInstance. The first element below
' bi:parameterset is the ParameterRoot, and it is the ContextNode of every bi:param below it.
' A bi:param carries its metadata and its value as attributes; all are optional:
'   name         technical name (ParamName)
'   type         display type, an ENUMTypeName member name: String, Value, Curr, Int2, DECi2,
'                DECt, Range, dtl, Number, DECi4, Boolean, Text, TSSDD, Color (default String;
'                an unknown name gives -1, reported by the fields as an unknown type)
'   category     display category, EnumAttributeDisplayCategory member names, comma-separated
'                when combined (e.g. "sscCompTemplate, sscCompTemplateUnresolved"). Without it:
'                sscCtlCompositeVerticalBox when the param has bi:param children, otherwise
'                sscCtlParameterLine. An unknown name gives 0 (the grid's "Unknown category").
'                sscCtlDisplayCompositeSubDialogLine at the top level (the root of its popup)
'                is shown as sscCtlCompositeVerticalBox.
'   label        LabelText (absent = Nothing; the technical-name mode shows name instead)
'   description  LabelDescription (absent = Nothing)
'   explanation  ParameterExplanation (absent: description, then "")
'   default      the value in force while not set (PrevValue, IndeterminedText)
'   value        the current value. Absent or %NV% = not set; %NM% = mandatory and not set.
'   text         display text of the value, written by setValue(key, text) when it differs
'                from the value list's text
'   mandatory, readonly, hidden, ordered, volatile, history
'                flags: X, true or 1 mean set. readonly is inherited by the children.
'   f4type       value-help type (e.g. LI)
'   maxlength    maximum input length (0 or absent = no limit)
'   group        ExpansionKey (group filter and kept expansion state); absent = name
'   textstyle    EnumTextDisplayStyle member name: automatic (default; lists show texts) or
'                keyAndText (lists show keys and texts)
'   option       on a child of a choice: the choice value it belongs to
' Value list: <bi:value key="..." text="..." description="..."/> children of the bi:param
'   (ValueText/ValueDescription, and the dropdowns' value help, see ValueHelp.vb).
'
' Composites: nested bi:param children.
' Choices (category sscCtlRadioVertical or sscCompTemplateVChoice): the choice's own value is
'   the chosen value; its children with an option attribute are visible only when option equals
'   the chosen value (or the default while not set); children without option always are. For a
'   Boolean choice, X/true/True count as "X" and anything else as "".
' Collections (category sscCtlCollectionBox, sscCtlOrderedCollectionBox,
'   sscCompTemplateCollection, sscCompTemplateOrderedCollection): the first bi:param child is
'   the template (sample) row, the rows follow in order. insertRow adds a copy of the template,
'   MakeNonSampleRow on the template moves it to the end as a real row and puts a fresh copy of
'   it (as it was before the edit) at index 0. Ordered = the ordered flag, or an Ordered
'   category when the flag is absent. More than 50 rows make a huge collection.
' Everything edited lives in the attributes, so OuterXml of the document is the edited set.

Imports System.Xml
Imports System.Windows.Forms

Namespace com.sap.bi.et.wad.WADServices

    ''' <summary>Thrown by the controls when asked for a size they cannot take.</summary>
    Public Class ParameterSetResizeException
        Inherits Exception

        Public Sub New(ByVal iMessage As String)
            MyBase.New(iMessage)
        End Sub
    End Class

    ''' <summary>Shared things of the parameter grid.</summary>
    Public NotInheritable Class PSParameterSet

        Friend Const cNamespace As String = "http://xml.sap.com/2005/01/bi/wad/bisp"

        ''' <summary>Values of WADcParameterInstance.PARAMTYPE and WADcMDParam.ParamType. The
        ''' properties return these very instances, so callers may compare with Is.</summary>
        Public NotInheritable Class PARAMTYPE
            Public Shared ReadOnly [BOOLEAN] As String = "BOOLEAN"
            Public Shared ReadOnly COLOR As String = "COLOR"
            Public Shared ReadOnly scHIDDEN As String = "HIDDEN"
        End Class

        Public Shared cNSMGR As XmlNamespaceManager = MakeNamespaceManager()
        Private Shared mTooltip As ToolTip
        Private Shared mColorDialog As ColorDialog

        ''' <summary>The grid's tooltip; the tables put theirs here. Made on first use, so that
        ''' the rest of this class works without a display.</summary>
        Public Shared Property ctlTooltip() As ToolTip
            Get
                If mTooltip Is Nothing Then mTooltip = New ToolTip()
                Return mTooltip
            End Get
            Set(ByVal iValue As ToolTip)
                mTooltip = iValue
            End Set
        End Property

        ''' <summary>The colour dialog of the colour fields, made on first use.</summary>
        Public Shared ReadOnly Property cColorDialog1() As ColorDialog
            Get
                If mColorDialog Is Nothing Then mColorDialog = New ColorDialog()
                Return mColorDialog
            End Get
        End Property

        ''' <summary>Composites with more visible children than this show one summary line.</summary>
        Public Const cCompositeMaxColsCompact As Integer = 4

        Private Shared Function MakeNamespaceManager() As XmlNamespaceManager
            Dim lMgr As New XmlNamespaceManager(New NameTable())
            lMgr.AddNamespace("bi", cNamespace)
            Return lMgr
        End Function

        ''' <summary>Writes the value into the parameter held in the control's Tag.</summary>
        Public Shared Sub SetTagNode(ByVal iCtl As Control, ByVal iValue As String, ByVal iIsNotSet As Boolean)
            If TypeOf iCtl.Tag Is WADcParameterInstance Then
                DirectCast(iCtl.Tag, WADcParameterInstance).setValue(iValue, iIsNotSet)
            ElseIf TypeOf iCtl.Tag Is XmlElement Then
                DirectCast(iCtl.Tag, XmlElement).SetAttribute("value", If(iIsNotSet, "%NV%", iValue))
            End If
        End Sub
    End Class

    ''' <summary>A parameter set document; its bi elements are WADcParameterInstance.</summary>
    Public Class WADcParameterSet
        Inherits XmlDocument

        Public Overrides Function CreateElement(ByVal prefix As String, ByVal localName As String, ByVal namespaceURI As String) As XmlElement
            If namespaceURI = PSParameterSet.cNamespace Then
                Return New WADcParameterInstance(prefix, localName, namespaceURI, Me)
            End If
            Return MyBase.CreateElement(prefix, localName, namespaceURI)
        End Function

        ''' <summary>The first element below bi:parameterset (the item).</summary>
        Public ReadOnly Property ParameterRoot() As WADcParameterInstance
            Get
                Return TryCast(SelectSingleNode("/bi:parameterset/bi:*[1]", PSParameterSet.cNSMGR), WADcParameterInstance)
            End Get
        End Property
    End Class

    ''' <summary>One parameter (a bi:param element), or the item above them.</summary>
    Public Class WADcParameterInstance
        Inherits XmlElement

        Friend Const cHugeCollectionRows As Integer = 50

        Public Class WADcParameterInstanceEventArgs
            Inherits EventArgs
            ''' <summary>The new template row.</summary>
            Public ReadOnly Template As WADcParameterInstance
            Public Sub New(ByVal iTemplate As WADcParameterInstance)
                Template = iTemplate
            End Sub
        End Class

        ''' <summary>Raised by a collection when its template row had to be made anew other than
        ''' by MakeNonSampleRow (DeleteRow on the template).</summary>
        Public Event RecreateDefaultLine(ByVal iSender As Object, ByVal eEventArgs As WADcParameterInstanceEventArgs)

        Private mIndex As Integer = -1

        Friend Sub New(ByVal iPrefix As String, ByVal iLocalName As String, ByVal iNamespaceURI As String, ByVal iDoc As XmlDocument)
            MyBase.New(iPrefix, iLocalName, iNamespaceURI, iDoc)
        End Sub

#Region "Helpers"
        Friend Function Attr(ByVal iName As String) As String
            If HasAttribute(iName) Then Return GetAttribute(iName)
            Return Nothing
        End Function

        Friend Function Flag(ByVal iName As String) As Boolean
            Return IsTrue(GetAttribute(iName))
        End Function

        Friend Shared Function IsTrue(ByVal iText As String) As Boolean
            Return iText = "X" OrElse iText = "1" OrElse String.Equals(iText, "true", StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function IsParam(ByVal iNode As XmlNode) As Boolean
            Return TypeOf iNode Is WADcParameterInstance AndAlso iNode.LocalName = "param"
        End Function

        Private Function Category() As WADcMDParam.EnumAttributeDisplayCategory
            Dim lCat As String = Attr("category")
            If String.IsNullOrEmpty(lCat) Then
                If ChildParams.Count > 0 Then Return WADcMDParam.EnumAttributeDisplayCategory.sscCtlCompositeVerticalBox
                Return WADcMDParam.EnumAttributeDisplayCategory.sscCtlParameterLine
            End If
            ' An unknown name gives 0, which the grid reports as an unknown category.
            Dim lResult As WADcMDParam.EnumAttributeDisplayCategory
            If [Enum].TryParse(lCat, True, lResult) Then Return lResult
            Return 0
        End Function

        Friend ReadOnly Property IsChoice() As Boolean
            Get
                Dim lCat As WADcMDParam.EnumAttributeDisplayCategory = Category()
                Return lCat = WADcMDParam.EnumAttributeDisplayCategory.sscCtlRadioVertical OrElse
                       lCat = WADcMDParam.EnumAttributeDisplayCategory.sscCompTemplateVChoice
            End Get
        End Property

        Friend ReadOnly Property IsCollection() As Boolean
            Get
                Return (Category() And (WADcMDParam.EnumAttributeDisplayCategory.sscCtlCollectionBox Or
                                        WADcMDParam.EnumAttributeDisplayCategory.sscCtlOrderedCollectionBox Or
                                        WADcMDParam.EnumAttributeDisplayCategory.sscCompTemplateCollection Or
                                        WADcMDParam.EnumAttributeDisplayCategory.sscCompTemplateOrderedCollection)) <> 0
            End Get
        End Property

        Friend ReadOnly Property IsOrderedCategory() As Boolean
            Get
                Return (Category() And (WADcMDParam.EnumAttributeDisplayCategory.sscCtlOrderedCollectionBox Or
                                        WADcMDParam.EnumAttributeDisplayCategory.sscCompTemplateOrderedCollection)) <> 0
            End Get
        End Property

        ''' <summary>Shown in the grid: not hidden, or hidden ones are unhidden.</summary>
        Private Shared Function IsShown(ByVal iParam As WADcParameterInstance) As Boolean
            Return Not iParam.isHidden OrElse (Settings() IsNot Nothing AndAlso Settings().UnhideHidden)
        End Function

        Private Shared Function Settings() As com.sap.bi.et.wad.wadconst.AppSettingsType
            Return com.sap.bi.et.wad.wadconst.PubSettings.AppSettings
        End Function

        ''' <summary>The value in force: the value, or the default while not set.</summary>
        Private Function KeyInForce() As String
            If IsNotSet Then Return PrevValue
            Return Value
        End Function

        ''' <summary>Choice values compare as written; for Boolean ones X/true count as "X".</summary>
        Private Function ChoiceKey(ByVal iValue As String) As String
            If MDParam.DisplayType = WADcMDParam.ENUMTypeName.Boolean Then
                If IsTrue(iValue) Then Return "X"
                Return ""
            End If
            Return iValue
        End Function

        ''' <summary>The bi:value element for a key, or Nothing.</summary>
        Friend Function ValueEntry(ByVal iKey As String) As XmlElement
            For Each lNode As XmlNode In ChildNodes
                If lNode.LocalName = "value" AndAlso lNode.NamespaceURI = PSParameterSet.cNamespace Then
                    If DirectCast(lNode, XmlElement).GetAttribute("key") = iKey Then Return DirectCast(lNode, XmlElement)
                End If
            Next
            Return Nothing
        End Function

        Private ReadOnly Property ParentParam() As WADcParameterInstance
            Get
                If IsParam(ParentNode) Then Return DirectCast(ParentNode, WADcParameterInstance)
                Return Nothing
            End Get
        End Property

        Private Sub RenumberRows()
            Dim lRows As ArrayList = ChildParams
            For i As Integer = 1 To lRows.Count - 1
                DirectCast(lRows(i), WADcParameterInstance).setIndex(i)
            Next
        End Sub

        Private Function TemplateCopy() As WADcParameterInstance
            Return DirectCast(DirectCast(ChildParams(0), XmlNode).CloneNode(True), WADcParameterInstance)
        End Function
#End Region

#Region "Identity and metadata"
        Public ReadOnly Property ParamName() As String
            Get
                Return GetAttribute("name")
            End Get
        End Property

        Public ReadOnly Property MDParam() As WADcMDParam
            Get
                Return New WADcMDParam(Me)
            End Get
        End Property

        ''' <summary>PSParameterSet.PARAMTYPE.BOOLEAN / COLOR (the same instances) for those
        ''' types, otherwise the display type name.</summary>
        Public ReadOnly Property PARAMTYPE() As String
            Get
                Select Case MDParam.DisplayType
                    Case WADcMDParam.ENUMTypeName.Boolean
                        Return PSParameterSet.PARAMTYPE.BOOLEAN
                    Case WADcMDParam.ENUMTypeName.Color
                        Return PSParameterSet.PARAMTYPE.COLOR
                    Case Else
                        Return MDParam.DisplayType.ToString()
                End Select
            End Get
        End Property

        Public ReadOnly Property LabelText() As String
            Get
                Dim lSettings As com.sap.bi.et.wad.wadconst.AppSettingsType = Settings()
                If lSettings IsNot Nothing AndAlso lSettings.TechNameMode Then Return ParamName
                Return Attr("label")
            End Get
        End Property

        Public ReadOnly Property LabelDescription() As String
            Get
                Return Attr("description")
            End Get
        End Property

        Public ReadOnly Property ParameterExplanation() As String
            Get
                If HasAttribute("explanation") Then Return GetAttribute("explanation")
                If HasAttribute("description") Then Return GetAttribute("description")
                Return ""
            End Get
        End Property

        Public ReadOnly Property MaxLength() As Integer
            Get
                Dim lLen As Integer
                If Integer.TryParse(GetAttribute("maxlength"), lLen) Then Return lLen
                Return 0
            End Get
        End Property

        Public ReadOnly Property isHidden() As Boolean
            Get
                Return Flag("hidden")
            End Get
        End Property

        ''' <summary>The parameter's readonly flag, or that of a parameter above it. Shadows (not
        ''' Overrides) XmlNode.IsReadOnly: the DOM refuses to change the children of a node whose
        ''' IsReadOnly is True, and the rows of a read-only collection must still be copied.</summary>
        Public Shadows ReadOnly Property IsReadOnly() As Boolean
            Get
                If Flag("readonly") Then Return True
                Dim lParent As WADcParameterInstance = ParentParam
                Return lParent IsNot Nothing AndAlso lParent.IsReadOnly
            End Get
        End Property

        Public ReadOnly Property ExpansionKey() As String
            Get
                If HasAttribute("group") Then Return GetAttribute("group")
                Return ParamName
            End Get
        End Property

        ''' <summary>The item (first element below bi:parameterset) this parameter belongs to.</summary>
        Public ReadOnly Property ContextNode() As XmlElement
            Get
                Dim lNode As XmlElement = Me
                While IsParam(lNode) AndAlso TypeOf lNode.ParentNode Is XmlElement
                    lNode = DirectCast(lNode.ParentNode, XmlElement)
                End While
                Return lNode
            End Get
        End Property

        ''' <summary>Child positions from the item down, e.g. "3.0.2".</summary>
        Public Function getUniqueTreePosition() As String
            Dim lParent As XmlNode = ParentNode
            If Not IsParam(Me) OrElse lParent Is Nothing Then Return "0"
            Dim lIndex As Integer = 0
            For Each lNode As XmlNode In lParent.ChildNodes
                If lNode Is Me Then Exit For
                If IsParam(lNode) Then lIndex += 1
            Next
            If IsParam(lParent) Then
                Return DirectCast(lParent, WADcParameterInstance).getUniqueTreePosition() & "." & lIndex.ToString()
            End If
            Return lIndex.ToString()
        End Function

        Public ReadOnly Property DEBUGSTRING() As String
            Get
                Return ParamName & "@" & getUniqueTreePosition() & " type=" & GetAttribute("type") &
                       " category=" & GetAttribute("category") & " value=" & Value &
                       If(mIndex >= 0, " row=" & mIndex.ToString(), "")
            End Get
        End Property

        ''' <summary>The category the data names; a sub-dialog line at the top level (the root of
        ''' the popup that edits it) is shown as its group, with its children.</summary>
        Public Function ClassifyAttributeDisplay(ByVal iAsField As Boolean, ByVal iTopLevel As Boolean) As WADcMDParam.EnumAttributeDisplayCategory
            Dim lCat As WADcMDParam.EnumAttributeDisplayCategory = Category()
            If iTopLevel AndAlso lCat = WADcMDParam.EnumAttributeDisplayCategory.sscCtlDisplayCompositeSubDialogLine Then
                Return WADcMDParam.EnumAttributeDisplayCategory.sscCtlCompositeVerticalBox
            End If
            Return lCat
        End Function
#End Region

#Region "Value"
        ''' <summary>The value attribute; %NV% when there is none.</summary>
        Public Overrides Property Value() As String
            Get
                If HasAttribute("value") Then Return GetAttribute("value")
                Return "%NV%"
            End Get
            Set(ByVal iValue As String)
                SetAttribute("value", iValue)
                RemoveAttribute("text")
            End Set
        End Property

        ''' <summary>Every parameter carries a value (an absent one is %NV%); the item does not.</summary>
        Public ReadOnly Property hasValue() As Boolean
            Get
                Return IsParam(Me)
            End Get
        End Property

        Public ReadOnly Property IsNotSet() As Boolean
            Get
                Dim lValue As String = Value
                Return lValue = "%NV%" OrElse lValue = "%NM%"
            End Get
        End Property

        ''' <summary>The value in force while not set: the default.</summary>
        Public ReadOnly Property PrevValue() As String
            Get
                Return GetAttribute("default")
            End Get
        End Property

        Public ReadOnly Property IsDifferent() As Boolean
            Get
                Return Not IsNotSet AndAlso Value <> PrevValue
            End Get
        End Property

        ''' <summary>What a text field shows while not set: the default.</summary>
        Public ReadOnly Property IndeterminedText() As String
            Get
                Return PrevValue
            End Get
        End Property

        ''' <summary>Display text of the value in force (the default while not set): the stored
        ''' text, else the value list's text; without any, the key when iKeyIfNoText, else "".</summary>
        Public Function ValueText(Optional ByVal iKeyIfNoText As Boolean = False) As String
            Dim lKey As String = KeyInForce()
            If Not IsNotSet AndAlso HasAttribute("text") Then Return GetAttribute("text")
            Dim lEntry As XmlElement = ValueEntry(lKey)
            If lEntry IsNot Nothing AndAlso lEntry.GetAttribute("text") <> "" Then Return lEntry.GetAttribute("text")
            If iKeyIfNoText Then Return lKey
            Return ""
        End Function

        ''' <summary>"text [key]" of the value in force (the value list's description instead of
        ''' the text when it has one); without a text, the key when iKeyIfNoText, else "".</summary>
        Public Function ValueDescription(Optional ByVal iKeyIfNoText As Boolean = False) As String
            Dim lKey As String = KeyInForce()
            Dim lText As String = ValueText(False)
            Dim lEntry As XmlElement = ValueEntry(lKey)
            If lEntry IsNot Nothing AndAlso lEntry.GetAttribute("description") <> "" Then lText = lEntry.GetAttribute("description")
            If lText <> "" Then Return lText & " [" & lKey & "]"
            If iKeyIfNoText Then Return lKey
            Return ""
        End Function

        ''' <summary>Sets the value, or the not-set marker (%NM% for mandatory parameters).</summary>
        Public Sub setValue(ByVal iValue As String, ByVal iIsNotSet As Boolean)
            If iIsNotSet Then
                Value = If(MDParam.MANDATORY, "%NM%", "%NV%")
            Else
                Value = iValue
            End If
        End Sub

        ''' <summary>Sets a key chosen from a list and its text (%NV% key = not set; a text of
        ''' %NV%, empty, or equal to the value list's text is not stored).</summary>
        Public Sub setValue(ByVal iKey As String, ByVal iText As String)
            If iKey = "%NV%" Then
                setValue(iKey, True)
                Return
            End If
            Value = iKey
            Dim lEntry As XmlElement = ValueEntry(iKey)
            If Not String.IsNullOrEmpty(iText) AndAlso iText <> "%NV%" AndAlso
               (lEntry Is Nothing OrElse lEntry.GetAttribute("text") <> iText) Then
                SetAttribute("text", iText)
            End If
        End Sub
#End Region

#Region "Children"
        ''' <summary>All bi:param children, in document order.</summary>
        Public ReadOnly Property ChildParams() As ArrayList
            Get
                Dim lList As New ArrayList()
                For Each lNode As XmlNode In ChildNodes
                    If IsParam(lNode) Then lList.Add(lNode)
                Next
                Return lList
            End Get
        End Property

        ''' <summary>Number of children; for a collection, the rows without the template.</summary>
        Public ReadOnly Property ChildParamsCount() As Integer
            Get
                Dim lCount As Integer = ChildParams.Count
                If IsCollection AndAlso lCount > 0 Then Return lCount - 1
                Return lCount
            End Get
        End Property

        ''' <summary>Children shown in the grid: not hidden (unless hidden ones are unhidden); for
        ''' a choice only those of the chosen value (the default while not set).</summary>
        Public ReadOnly Property VisibleChildParams() As ArrayList
            Get
                Dim lList As New ArrayList()
                Dim lChoice As Boolean = IsChoice
                Dim lChosen As String = If(lChoice, ChoiceKey(KeyInForce()), Nothing)
                For Each lChild As WADcParameterInstance In ChildParams
                    If Not IsShown(lChild) Then Continue For
                    If lChoice AndAlso lChild.HasAttribute("option") AndAlso ChoiceKey(lChild.GetAttribute("option")) <> lChosen Then Continue For
                    lList.Add(lChild)
                Next
                Return lList
            End Get
        End Property

        ''' <summary>Whether the parameter has anything to show: shown itself and, for a composite,
        ''' at least one visible child (a plain parameter, a choice and a collection show
        ''' themselves).</summary>
        Public ReadOnly Property HasVisibleChildren() As Boolean
            Get
                If Not IsShown(Me) Then Return False
                If ChildParams.Count = 0 OrElse IsChoice OrElse IsCollection Then Return True
                Return VisibleChildParams.Count > 0
            End Get
        End Property

        Public ReadOnly Property IsHugeCollection() As Boolean
            Get
                Return IsCollection AndAlso ChildParamsCount > cHugeCollectionRows
            End Get
        End Property
#End Region

#Region "Collection rows"
        ''' <summary>Row number shown for this row (1-based).</summary>
        Public Sub setIndex(ByVal iIndex As Integer)
            mIndex = iIndex
        End Sub

        ''' <summary>Adds a copy of the template before the given row, or at the end.</summary>
        Public Sub insertRow(ByVal iBefore As WADcParameterInstance)
            Dim lRow As WADcParameterInstance = TemplateCopy()
            If iBefore IsNot Nothing AndAlso iBefore.ParentNode Is Me AndAlso ChildParams.IndexOf(iBefore) > 0 Then
                InsertBefore(lRow, iBefore)
            Else
                AppendChild(lRow)
            End If
            RenumberRows()
        End Sub

        ''' <summary>Removes a row. Deleting the template replaces it by a clean copy (values
        ''' removed) and raises RecreateDefaultLine.</summary>
        Public Sub DeleteRow(ByVal iRow As WADcParameterInstance)
            Dim lIndex As Integer = ChildParams.IndexOf(iRow)
            If lIndex < 0 Then Return
            If lIndex = 0 Then
                Dim lTemplate As WADcParameterInstance = TemplateCopy()
                For Each lNode As XmlNode In lTemplate.SelectNodes("descendant-or-self::bi:param", PSParameterSet.cNSMGR)
                    DirectCast(lNode, XmlElement).RemoveAttribute("value")
                    DirectCast(lNode, XmlElement).RemoveAttribute("text")
                Next
                ReplaceChild(lTemplate, iRow)
                RaiseEvent RecreateDefaultLine(Me, New WADcParameterInstanceEventArgs(lTemplate))
            Else
                RemoveChild(iRow)
                RenumberRows()
            End If
        End Sub

        ''' <summary>Moves a row one place up (never above row 1).</summary>
        Public Sub moveRowUp(ByVal iRow As WADcParameterInstance)
            Dim lRows As ArrayList = ChildParams
            Dim lIndex As Integer = lRows.IndexOf(iRow)
            If lIndex > 1 Then
                InsertBefore(iRow, DirectCast(lRows(lIndex - 1), XmlNode))
                RenumberRows()
            End If
        End Sub

        ''' <summary>Moves a row one place down (never below the last row).</summary>
        Public Sub moveRowDown(ByVal iRow As WADcParameterInstance)
            Dim lRows As ArrayList = ChildParams
            Dim lIndex As Integer = lRows.IndexOf(iRow)
            If lIndex >= 1 AndAlso lIndex < lRows.Count - 1 Then
                InsertAfter(iRow, DirectCast(lRows(lIndex + 1), XmlNode))
                RenumberRows()
            End If
        End Sub

        ''' <summary>Called on the template (sample) row about to be edited: a copy of it takes
        ''' index 0 as the new template, and this one becomes the last row. On a row that is not
        ''' the template nothing happens.</summary>
        Public Sub MakeNonSampleRow()
            Dim lCollection As WADcParameterInstance = ParentParam
            If lCollection Is Nothing OrElse lCollection.ChildParams.IndexOf(Me) <> 0 Then Return
            Dim lTemplate As WADcParameterInstance = lCollection.TemplateCopy()
            lCollection.InsertBefore(lTemplate, Me)
            lCollection.AppendChild(Me)
            lCollection.RenumberRows()
        End Sub
#End Region

    End Class

    ''' <summary>The metadata of a parameter, read from the attributes of its element.</summary>
    Public Class WADcMDParam

        <Flags()>
        Public Enum EnumAttributeDisplayCategory
            sscCtlParameterLine = 1
            sscCtlCompositeLabelLine = 2
            sscCtlCompositeVerticalBox = 4
            sscCtlDisplayCompositeSubDialogLine = 8
            sscCtlOrderedCollectionBox = 16
            sscCtlCollectionBox = 32
            sscCtlRadioVertical = 64
            sscCtlTextFieldMultiLine = 128
            sscCompTemplate = 256
            sscCompTemplateCollection = 512
            sscCompTemplateOrderedCollection = 1024
            sscCompTemplateVChoice = 2048
            sscCompTemplateUnresolved = 4096
        End Enum

        Public Enum EnumTextDisplayStyle
            automatic
            keyAndText
        End Enum

        Public Enum ENUMTypeName
            [String]
            Value
            Curr
            Int2
            DECi2
            DECt
            Range
            dtl
            Number
            DECi4
            [Boolean]
            Text
            TSSDD
            Color
        End Enum

        Private ReadOnly mParam As WADcParameterInstance

        Friend Sub New(ByVal iParam As WADcParameterInstance)
            mParam = iParam
        End Sub

        Public ReadOnly Property ParamName() As String
            Get
                Return mParam.ParamName
            End Get
        End Property

        ''' <summary>The type attribute (default String; an unknown name gives -1, which the
        ''' fields report as an unknown display type).</summary>
        Public ReadOnly Property DisplayType() As ENUMTypeName
            Get
                Dim lType As String = mParam.GetAttribute("type")
                If lType = "" Then Return ENUMTypeName.String
                Dim lResult As ENUMTypeName
                If [Enum].TryParse(lType, True, lResult) Then Return lResult
                Return CType(-1, ENUMTypeName)
            End Get
        End Property

        ''' <summary>PSParameterSet.PARAMTYPE.scHIDDEN for hidden parameters, else the
        ''' parameter's PARAMTYPE.</summary>
        Public ReadOnly Property ParamType() As String
            Get
                If mParam.isHidden Then Return PSParameterSet.PARAMTYPE.scHIDDEN
                Return mParam.PARAMTYPE
            End Get
        End Property

        Public ReadOnly Property F4TYPE() As String
            Get
                Return mParam.Attr("f4type")
            End Get
        End Property

        Public ReadOnly Property MANDATORY() As Boolean
            Get
                Return mParam.Flag("mandatory")
            End Get
        End Property

        Public ReadOnly Property hasHistory() As Boolean
            Get
                Return mParam.Flag("history")
            End Get
        End Property

        Public ReadOnly Property isVolatile() As Boolean
            Get
                Return mParam.Flag("volatile")
            End Get
        End Property

        ''' <summary>The ordered flag; without it, whether the category is an ordered collection.</summary>
        Public ReadOnly Property isOrdered() As Boolean
            Get
                If mParam.HasAttribute("ordered") Then Return mParam.Flag("ordered")
                Return mParam.IsOrderedCategory
            End Get
        End Property

        ''' <summary>A collection whose template row has children of its own.</summary>
        Public ReadOnly Property isCompositeCollection() As Boolean
            Get
                If Not mParam.IsCollection Then Return False
                Dim lRows As ArrayList = mParam.ChildParams
                Return lRows.Count > 0 AndAlso DirectCast(lRows(0), WADcParameterInstance).ChildParams.Count > 0
            End Get
        End Property

        Public ReadOnly Property TextDisplayStyle() As EnumTextDisplayStyle
            Get
                Dim lStyle As String = mParam.GetAttribute("textstyle")
                Dim lResult As EnumTextDisplayStyle
                If [Enum].TryParse(lStyle, True, lResult) Then Return lResult
                Return EnumTextDisplayStyle.automatic
            End Get
        End Property

        ''' <summary>Lists show keys with their texts (textstyle other than automatic).</summary>
        Public ReadOnly Property isKeyValue() As Boolean
            Get
                Return TextDisplayStyle <> EnumTextDisplayStyle.automatic
            End Get
        End Property
    End Class

End Namespace
