' A user control that shows the parameters of a parameter set as a vertical stack of editor
' controls inside pnlChildren, with a description box below them. The two fill routines take
' either a parameter instance tree or an XML node. Each one suspends layout, clears the old
' editors, and passes every parameter to AddControl, which picks an editor by display category and
' advances a shared vertical offset. The fill routine then hooks the editor's size and explanation
' events. SetSizeOfTheChildren sizes the panel from that offset and resumes layout, and tab
' indices are handed out from a shared counter that each fill resets.
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.common.BExControls
Imports com.sap.bi.et.common.appl

Public Class WADctlPropertiesTable
    Inherits System.Windows.Forms.UserControl

    Private Const sSrcollbarWidth As Integer = 32

    ''' <summary>
    ''' Running layout position used by the fill routines; mYP holds the summed height of the
    ''' editors added so far and becomes the panel height.
    ''' </summary>
    Private mXP As Integer = 0
    Private mYP As Integer = 0
    Private mWidth As Integer = 200  ' Spaltenbreite
    ''' <summary>
    ''' A value of -1 means no first-column width is set, so AddControl uses half the column width,
    ''' for example 100 for the default width of 200.
    ''' </summary>
    Private mFirstColWidthRec As Integer = -1

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region "TabIndex"
    ''' <summary>
    ''' Tab indices start above this value, so the first index handed out is 50001.
    ''' </summary>
    Const cInitialTabIndex As Integer = 50000
    Private Shared mTabIndex As Integer = cInitialTabIndex
    ''' <summary>
    ''' Increments before returning. The counter is Shared, so every table in the process draws from
    ''' one sequence.
    ''' </summary>
    Private Shared ReadOnly Property NextFreeTabIndex() As Integer
        Get
            mTabIndex = mTabIndex + 1
            Return mTabIndex
        End Get
    End Property
    ''' <summary>
    ''' Called at the start of each fill so numbering restarts at 50001.
    ''' </summary>
    Private Shared Sub ResetTabIndex()
        mTabIndex = cInitialTabIndex
    End Sub
    Private Shared Sub SetTabIndices(ByRef luc As IWADParameterUC)
    End Sub
#End Region
    ''' <summary>
    ''' Builds the editor for one parameter and adds it to ctlme. It advances mYP by the editor's
    ''' height, or by a fixed 16 for line and field editors. It returns Nothing for hidden
    ''' parameters, unresolved templates, subdialog label lines and unknown categories. Being
    ''' Shared, its mXP, mYP and mWidth arguments shadow the instance fields.
    ''' </summary>
    Friend Shared Function AddControl(ByRef ctlme As Control, ByRef mXP As Integer, ByRef mYP As Integer, ByRef mWidth As Integer, ByVal iFirstColWidthRec As Integer, _
                        ByVal nd As WADcParameterInstance, ByVal iLevel As Integer, Optional ByVal iAsField As Boolean = False, _
                        Optional ByVal NoDock As Boolean = False, Optional ByVal AsLabel As Boolean = False) As IWADParameterUC

        Dim newControl As IWADParameterUC

        ' The category depends on whether the parameter is shown as a field and whether it is at
        ' the top level (level 0).
        Dim lDisplayLevel As WADcMDParam.EnumAttributeDisplayCategory = nd.ClassifyAttributeDisplay(iAsField, iLevel = 0)
        If iFirstColWidthRec < 0 Then iFirstColWidthRec = mWidth \ 2

        If Not PubSettings.AppSettings.UnhideHidden Then
            ' The category is tested here as a bit flag, but the Select Case below compares exact
            ' values, so a combined value would fall to Case Else.
            If (lDisplayLevel And WADcMDParam.EnumAttributeDisplayCategory.sscCompTemplateUnresolved) <> 0 Then ' Nicht aufgelöste Templates (nur als Präfix beim Bauen benötigt; nicht bei dynamischen Templates)
                Return Nothing
            End If
            ' If reading MDParam throws, the error is logged and the parameter is treated as not
            ' hidden.
            Try
                If nd.MDParam.ParamType Is PSParameterSet.PARAMTYPE.scHIDDEN Then
                    Return Nothing
                End If
            Catch ex As Exception
                Log.Trace.Exception(ex, "All Parameters should have MDParam")
            End Try
        End If

        ' In label mode a composite label line gets a label-line editor; every other category
        ' becomes a plain field or line built with its last argument True.
        If AsLabel Then
            If lDisplayLevel = WADcMDParam.EnumAttributeDisplayCategory.sscCtlCompositeLabelLine Then

                newControl = New ctlParameterCompositeLabelLine(nd, mXP, mYP, mWidth, 16, iFirstColWidthRec)
                ' The control has already been built, but it is not added to ctlme.
                If DirectCast(newControl, ctlParameterCompositeLabelLine).fIsSubDialog Then
                    '  Skip this kind of representation
                    Return Nothing
                End If
                ' Docked controls are laid out from the highest child index down, so inserting
                ' each new editor at index 0 places it below the ones added before it, keeping the
                ' order in which they were added.
                If Not NoDock Then newControl.UC.Dock = DockStyle.Top
                ctlme.Controls.Add(newControl.UC) ' damit der Handle gleich gesetzt wird
                ctlme.Controls.SetChildIndex(newControl.UC, 0)
                mYP = mYP + newControl.Height
                SetTabIndices(newControl)
                Return newControl

            Else
                If iAsField Then
                    newControl = WADctlParameterField.GetField(nd, mXP, mYP, mWidth, 16, False, iFirstColWidthRec, True)
                Else
                    newControl = WADctlParameterLine.GetLine(nd, mXP, mYP, mWidth, 16, False, iFirstColWidthRec, iLevel, True)
                End If

                If Not NoDock Then newControl.UC.Dock = DockStyle.Top
                ctlme.Controls.Add(newControl.UC) ' damit der Handle gleich gesetzt wird
                ctlme.Controls.SetChildIndex(newControl.UC, 0)
                ' A fixed 16 is added whatever the editor's real height; Handle_UCSizeChanged
                ' later recomputes the total from actual heights.
                mYP = mYP + 16
                SetTabIndices(newControl)
                Return newControl
            End If

        Else

            Select Case lDisplayLevel
                Case WADcMDParam.EnumAttributeDisplayCategory.sscCtlParameterLine
                    If iAsField Then
                        newControl = WADctlParameterField.GetField(nd, mXP, mYP, mWidth, 16, False, iFirstColWidthRec, False)
                    Else
                        newControl = WADctlParameterLine.GetLine(nd, mXP, mYP, mWidth, 16, False, iFirstColWidthRec, iLevel, False)
                    End If
                    If Not NoDock Then newControl.UC.Dock = DockStyle.Top
                    ctlme.Controls.Add(newControl.UC) ' damit der Handle gleich gesetzt wird
                    ctlme.Controls.SetChildIndex(newControl.UC, 0)
                    mYP = mYP + 16
                    SetTabIndices(newControl)
                    Return newControl
                Case WADcMDParam.EnumAttributeDisplayCategory.sscCtlCompositeLabelLine
                    newControl = New WADctlParameterCompositeLine(nd, mXP, mYP, mWidth, 16, iFirstColWidthRec)
                    If Not NoDock Then newControl.UC.Dock = DockStyle.Top
                    ctlme.Controls.Add(newControl.UC) ' damit der Handle gleich gesetzt wird
                    ctlme.Controls.SetChildIndex(newControl.UC, 0)
                    mYP = mYP + newControl.Height
                    SetTabIndices(newControl)
                    Return newControl
                Case WADcMDParam.EnumAttributeDisplayCategory.sscCtlCompositeVerticalBox
                    Dim h As Integer = 16
                    newControl = New WADctlParameterCompositeVerticalBox(nd, mXP, mYP, mWidth, h, iFirstColWidthRec)
                    If Not NoDock Then newControl.UC.Dock = DockStyle.Top
                    ' A failure while adding is only reported to the debug log, and the steps
                    ' after it still run.
                    Try
                        ctlme.Controls.Add(newControl.UC) ' damit der Handle gleich gesetzt wird
                    Catch ex As Exception
                        Log.Debug.Fail("So what", "")
                    End Try
                    ctlme.Controls.SetChildIndex(newControl.UC, 0)
                    mYP = mYP + newControl.Height
                    SetTabIndices(newControl)
                    Return newControl
                Case WADcMDParam.EnumAttributeDisplayCategory.sscCtlDisplayCompositeSubDialogLine
                    newControl = New CtlCompCollSubDialogLine(nd, mXP, mYP, mWidth, 16, iFirstColWidthRec)
                    If Not NoDock Then newControl.UC.Dock = DockStyle.Top
                    ctlme.Controls.Add(newControl.UC) ' damit der Handle gleich gesetzt wird
                    ctlme.Controls.SetChildIndex(newControl.UC, 0)
                    mYP = mYP + newControl.Height
                    SetTabIndices(newControl)
                    Return newControl
                ' Ordered and unordered collections share the same editor.
                Case WADcMDParam.EnumAttributeDisplayCategory.sscCtlOrderedCollectionBox, WADcMDParam.EnumAttributeDisplayCategory.sscCtlCollectionBox
                    newControl = New ctlOrderedCollectionBox(nd, mXP, mYP, mWidth, 16, iFirstColWidthRec)
                    If Not NoDock Then newControl.UC.Dock = DockStyle.Top
                    ctlme.Controls.Add(newControl.UC) ' damit der Handle gleich gesetzt wird
                    ctlme.Controls.SetChildIndex(newControl.UC, 0)
                    mYP = mYP + newControl.Height
                    SetTabIndices(newControl)
                    Return newControl

                ' A resolved template is shown with the same subdialog line editor as
                ' sscCtlDisplayCompositeSubDialogLine.
                Case WADcMDParam.EnumAttributeDisplayCategory.sscCompTemplate
                    newControl = New CtlCompCollSubDialogLine(nd, mXP, mYP, mWidth, 16, iFirstColWidthRec)
                    If Not NoDock Then newControl.UC.Dock = DockStyle.Top
                    ctlme.Controls.Add(newControl.UC) ' damit der Handle gleich gesetzt wird
                    ctlme.Controls.SetChildIndex(newControl.UC, 0)
                    mYP = mYP + newControl.Height
                    SetTabIndices(newControl)
                    Return newControl

                Case WADcMDParam.EnumAttributeDisplayCategory.sscCompTemplateOrderedCollection, WADcMDParam.EnumAttributeDisplayCategory.sscCompTemplateCollection
                    newControl = New ctlOrderedCollectionBox(nd, mXP, mYP, mWidth, 16, iFirstColWidthRec)
                    If Not NoDock Then newControl.UC.Dock = DockStyle.Top
                    ctlme.Controls.Add(newControl.UC) ' damit der Handle gleich gesetzt wird
                    ctlme.Controls.SetChildIndex(newControl.UC, 0)
                    mYP = mYP + newControl.Height
                    SetTabIndices(newControl)
                    Return newControl

                Case WADcMDParam.EnumAttributeDisplayCategory.sscCtlRadioVertical, WADcMDParam.EnumAttributeDisplayCategory.sscCompTemplateVChoice
                    newControl = New ctlChoiceVertical(nd, mXP, mYP, mWidth, 16, iFirstColWidthRec)
                    If Not NoDock Then newControl.UC.Dock = DockStyle.Top
                    ctlme.Controls.Add(newControl.UC) ' damit der Handle gleich gesetzt wird
                    ctlme.Controls.SetChildIndex(newControl.UC, 0)
                    mYP = mYP + newControl.Height
                    SetTabIndices(newControl)
                    Return newControl
                ' Same as a parameter line except that the multi-line flag passed to the factory
                ' is True.
                Case WADcMDParam.EnumAttributeDisplayCategory.sscCtlTextFieldMultiLine
                    If iAsField Then
                        newControl = WADctlParameterField.GetField(nd, mXP, mYP, mWidth, 16, True, iFirstColWidthRec, False)
                    Else
                        newControl = WADctlParameterLine.GetLine(nd, mXP, mYP, mWidth, 16, True, iFirstColWidthRec, iLevel, False)
                    End If
                    If Not NoDock Then newControl.UC.Dock = DockStyle.Top
                    ctlme.Controls.Add(newControl.UC) ' damit der Handle gleich gesetzt wird
                    ctlme.Controls.SetChildIndex(newControl.UC, 0)
                    mYP = mYP + 16
                    SetTabIndices(newControl)
                    Return newControl

                Case Else

                    ' An unhandled category shows a message box, and the parameter gets no editor.
                    Message.MsgBox("Unknown category" & lDisplayLevel.ToString, MsgBoxStyle.OkOnly, Nothing)
            End Select
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Gives the container the next index and then walks its children depth-first from the last
    ''' index to the first. Editors added first sit at the highest index and at the top, so this
    ''' order tabs from top to bottom. Example: the panel gets 50001, the top editor 50002, its own
    ''' children next, then the editor below it.
    ''' </summary>
    Public Shared Sub SetTabIndicesForWholeGrid(ByRef iControl As System.Windows.Forms.Control)
        ' Iteration über alle Deskriptoren
        iControl.TabIndex = WADctlPropertiesTable.NextFreeTabIndex
        For i As Integer = iControl.Controls.Count - 1 To 0 Step -1  ' StepDown and through to Zero due to deletion by Button
            Dim lcuChild As System.Windows.Forms.Control = iControl.Controls.Item(i)
            lcuChild.TabIndex = WADctlPropertiesTable.NextFreeTabIndex
            WADctlPropertiesTable.SetTabIndicesForControl(lcuChild)
        Next
    End Sub

    ''' <summary>
    ''' Recursive step of the same walk, without numbering the container itself.
    ''' </summary>
    Private Shared Sub SetTabIndicesForControl(ByRef iControl As System.Windows.Forms.Control)
        For i As Integer = iControl.Controls.Count - 1 To 0 Step -1  ' StepDown and through to Zero due to deletion by Button
            Dim lcuChild As System.Windows.Forms.Control = iControl.Controls.Item(i)
            lcuChild.TabIndex = WADctlPropertiesTable.NextFreeTabIndex
            WADctlPropertiesTable.SetTabIndicesForControl(lcuChild)
        Next
    End Sub

    ''' <summary>
    ''' DetachNode is called on every editor before the panel is emptied. Any exception is logged
    ''' and swallowed, which can leave the screen partly cleared.
    ''' </summary>
    Public Sub ClearScreen()
        Try

            Dim ctl As System.Windows.Forms.Control
            For Each ctl In pnlChildren.Controls
                If TypeOf ctl Is IWADParameterUC Then
                    DirectCast(ctl, IWADParameterUC).DetachNode()
                End If
            Next
            ' clear mess

            WADctlPropertiesPanel.ClearControlsRecursive(pnlChildren)
            ' Clear the Description
            txtParamExplanation.Text = ""

        Catch ex As Exception
            Log.Debug.Exception(ex, Nothing)
        End Try
    End Sub

    Public Sub SetParameterset(ByVal iParameterSet As WADcParameterSet, ByVal iWidth As Integer, ByVal iLevel As Integer)
        SetRootParameter(iParameterSet.ParameterRoot, iWidth, iLevel)
    End Sub

    ''' <summary>
    ''' Creates editors only for direct children of the root that pass the group filter and have
    ''' visible children; deeper levels are left to the editors themselves.
    ''' </summary>
    Public Sub SetRootParameter(ByVal iParameterRoot As WADcParameterInstance, ByVal iWidth As Integer, ByVal iLevel As Integer)
        Dim ndchild As WADcParameterInstance
        ' Iteratio über alle Ebenen
        If Not Me.mRenderGrid Then Exit Sub
        ' Alle Kinder unter den Vater hängen
        Try
            ' The layout suspended here is resumed inside SetSizeOfTheChildren, or directly on an
            ' early exit or an error, so the two must stay paired.
            WADctlPropertiesTable.ResetTabIndex()
            Me.SuspendLayout()
            pnlChildren.SuspendLayout()
            Me.ClearScreen()
            Dim newControl As IWADParameterUC
            ' With no root the screen stays cleared and layout is resumed before returning.
            If iParameterRoot Is Nothing Then pnlChildren.ResumeLayout() : Me.ResumeLayout() : Exit Sub
            Dim lParent As WADcParameterInstance
            ' Each fill starts at the top, with the column width reset to 200.
            mXP = 0 : mYP = 0 : mWidth = 200
            lParent = iParameterRoot
            For Each ndchild In lParent.ChildParams
                If Me.isNotHidden(ndchild) Then
                    If ndchild.HasVisibleChildren Then
                        newControl = WADctlPropertiesTable.AddControl(pnlChildren, mXP, mYP, mWidth, mFirstColWidthRec, ndchild, iLevel, False, False, False)
                        If Not newControl Is Nothing Then
                            AddHandler newControl.UCSizeChanged, AddressOf Handle_UCSizeChanged
                            AddHandler newControl.DisplayParameterExplanation, AddressOf Handle_DisplayParamExplanation
                        End If
                    End If
                End If
            Next
            ' Tab indices are assigned after all editors exist, so the walk covers the whole grid.
            WADctlPropertiesTable.SetTabIndicesForWholeGrid(pnlChildren)
            ' aufziehen
            SetSizeOfTheChildren()
        Catch ex As Exception
            ' After an error the editors built so far stay on screen, and layout is resumed here
            ' because SetSizeOfTheChildren was not reached.
            Log.Trace.Fail("Exception in Property Fill " & ex.Message, "")
            pnlChildren.ResumeLayout() : Me.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' shows or hides the reloading info panel
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub SetRefresh(ByVal iOnOff As Boolean)
        ' Acts only on a change of state, so repeated calls with the same value do nothing.
        If mActualState <> iOnOff Then
            ' The info panel is sized to cover the content area.
            pnlInfo.Size = pnlContent.Size
            pnlInfo.Visible = iOnOff
            pnlInfo.Refresh()
            Me.Refresh()
            mActualState = iOnOff
            ' Blocks the calling thread for 50 ms on each show or hide.
            System.Threading.Thread.Sleep(50) ' to be sure that the control is repainted
        End If
    End Sub

    Private mRenderGrid As Boolean = True
    Private mActualState As Boolean = False

    ''' <summary>
    ''' returns the default size   
    ''' </summary>
    ''' <remarks></remarks>
    Private propDefaultHeightForAllChildren As Integer
    ''' <summary>
    ''' Set by SetSizeOfTheChildren as the editor panel height plus the description box and splitter
    ''' heights.
    ''' </summary>
    Public ReadOnly Property DefaultHeightForAllChildren() As Integer
        Get
            Return Me.propDefaultHeightForAllChildren
        End Get
    End Property

    Dim mPosGroupFilter As String()
    Dim mNegGroupFilter As String()
    ''' <summary>
    ''' The arrays are kept by reference; Nothing in both turns filtering off.
    ''' </summary>
    Public Sub SetGroupFilter(ByVal iPositiveGroups As String(), ByVal iNegativeGroups As String())
        mPosGroupFilter = iPositiveGroups
        mNegGroupFilter = iNegativeGroups
    End Sub
    ''' <summary>
    ''' A match in the negative list hides a parameter even if it is also in the positive list. With
    ''' no positive list, everything else is shown; with one, only listed keys are shown. Example:
    ''' positive {"A"}, negative {"B"} shows "A" and hides "B" and "C". Matching is by
    ''' Array.IndexOf, so it is exact and case-sensitive.
    ''' </summary>
    Private Function isNotHidden(ByVal iPI As WADcParameterInstance) As Boolean
        If mPosGroupFilter Is Nothing AndAlso mNegGroupFilter Is Nothing Then Return True
        If Not mNegGroupFilter Is Nothing AndAlso -1 <> Array.IndexOf(mNegGroupFilter, iPI.ExpansionKey) Then Return False
        If mPosGroupFilter Is Nothing Then Return True
        If Not mPosGroupFilter Is Nothing AndAlso -1 <> Array.IndexOf(mPosGroupFilter, iPI.ExpansionKey) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Takes the parameter element from the first child of any bi:parameterset in the document. If
    ''' there is none, it uses the node itself when that is an item, command, data_provider or
    ''' pattern element in the bisp namespace. Each bi:param node is cast to WADcParameterInstance,
    ''' and group filters are not applied here.
    ''' </summary>
    Public Sub SetParameterset(ByVal iXMLNode As System.Xml.XmlNode, ByVal iWidth As Integer, ByVal iLevel As Integer)
        Dim lcuparNode As System.Xml.XmlNode
        Dim attrinst As WADcParameterInstance
        Try
            ' initalize the Parameters panel
            WADctlPropertiesTable.ResetTabIndex()
            ' The reloading panel stays visible until the fill ends, and it is hidden again on
            ' every exit path.
            Me.SetRefresh(True)
            Me.SuspendLayout()
            pnlChildren.SuspendLayout()
            Me.ClearScreen()
            mXP = 0 : mYP = 0
            Dim newControl As IWADParameterUC
            Dim wadspaceNode As System.Xml.XmlNode
            Dim paramnodes As System.Xml.XmlNodeList
            wadspaceNode = iXMLNode
            ' The leading "//" searches the whole document, not only the subtree below iXMLNode.
            lcuparNode = wadspaceNode.SelectSingleNode("//bi:parameterset/bi:*[1]", PSParameterSet.cNSMGR)
            If lcuparNode Is Nothing Then
                If wadspaceNode.LocalName = "item" OrElse wadspaceNode.LocalName = "command" OrElse _
                wadspaceNode.LocalName = "data_provider" OrElse wadspaceNode.LocalName = "pattern" Then
                    If wadspaceNode.NamespaceURI = "http://xml.sap.com/2005/01/bi/wad/bisp" Then
                        lcuparNode = wadspaceNode
                    End If
                End If

            End If
            If lcuparNode Is Nothing Then
                pnlChildren.ResumeLayout() : Me.ResumeLayout()
                Me.SetRefresh(False)
                Exit Sub
            End If
            paramnodes = lcuparNode.SelectNodes("bi:param", PSParameterSet.cNSMGR)
            If paramnodes Is Nothing Then
                pnlChildren.ResumeLayout() : Me.ResumeLayout()
                Me.SetRefresh(False)
                Exit Sub
            End If

            Dim paramNode As System.Xml.XmlNode
            For Each paramNode In paramnodes
                ' DirectCast throws InvalidCastException for a node of another type, which ends
                ' the fill through the handler below.
                attrinst = DirectCast(paramNode, WADcParameterInstance)
                newControl = WADctlPropertiesTable.AddControl(pnlChildren, mXP, mYP, mWidth, mFirstColWidthRec, attrinst, iLevel, False, False, False)
                If Not newControl Is Nothing Then
                    AddHandler newControl.UCSizeChanged, AddressOf Handle_UCSizeChanged
                    AddHandler newControl.DisplayParameterExplanation, AddressOf Handle_DisplayParamExplanation
                End If
            Next

            ' This also resumes the layout suspended above.
            SetSizeOfTheChildren()

            WADctlPropertiesTable.SetTabIndicesForWholeGrid(pnlChildren)
            Me.SetRefresh(False)

        Catch ex As Exception
            Log.Trace.Fail("Exception in Property Fill " & ex.Message, "")
            pnlChildren.ResumeLayout() : Me.ResumeLayout()
            Me.SetRefresh(False)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the description carried by the event from whichever editor raised it.
    ''' </summary>
    Friend Sub Handle_DisplayParamExplanation(ByVal eSender As Object, ByVal iArgs As IParameterExplanationEventArgs)
        txtParamExplanation.Text = iArgs.mDescription
    End Sub

    ''' <summary>
    ''' if the size of a child is changed - recalculate the height
    ''' </summary>
    ''' <remarks></remarks>

    Public Sub Handle_UCSizeChanged()
        Me.SuspendLayout() : pnlChildren.SuspendLayout()
        Dim c As Control
        ' The total is rebuilt from the actual heights of all panel children. Example: editors of
        ' 16, 48 and 16 give 80, and SetSizeOfTheChildren makes the panel 82.
        mYP = 0
        For Each c In pnlChildren.Controls
            mYP += c.Height
        Next
        SetSizeOfTheChildren()
        pnlChildren.ResumeLayout()
        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Adds a 2-pixel margin to mYP and uses that as the panel height. It also resumes layout on
    ''' both this control and the panel, so it has to follow a SuspendLayout.
    ''' </summary>
    Private Sub SetSizeOfTheChildren()
        mYP = mYP + 2
        pnlChildren.Height = mYP
        ' Example: a panel of 82, a description box of 60 and a splitter of 3 give 145.
        propDefaultHeightForAllChildren = mYP + Me.txtParamExplanation.Height + Me.splSplitter.Height
        pnlChildren.ResumeLayout()
        Me.ResumeLayout()
    End Sub
    Private Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The tooltip is stored in a shared field, so the table loaded last supplies the tooltip
        ' for everyone who reads it.
        WADServices.PSParameterSet.ctlTooltip = Me.tltInfoToolTip
        lblReloading.Text = WADR3Text.WADText("925", "Reloading...")
        ' 59999 puts the description box after the editors in tab order as long as fewer than 9999
        ' indices are handed out in one fill.
        Me.txtParamExplanation.TabIndex = 59999
    End Sub
End Class
