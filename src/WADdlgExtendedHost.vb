' Hosts a composite parameter as one fixed-height row whose child parameters are laid out side by
' side in equal-width columns. SetNode makes two passes over the node's child parameters. A
' simulated pass counts the non-null children and collects a summary text. Then either a summary
' label with a more button is shown, when there are too many columns, or a real pass creates one
' child control per column through WADctlPropertiesTable.AddControl. Each child's update,
' explanation and size events are re-raised from this control with itself as sender, and resizing,
' refreshing and detaching are passed on to the child controls.
#Region "Imports"
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.wad.wadconst

#End Region

Public Class WADdlgExtendedHost
    Implements IWADParameterUC

    '
    '------------------------------------------------------------------------------
    '   constant area
    '------------------------------------------------------------------------------
    '

#Region "const"


    '------------------------------------------------------------------------------
    '   attributes
    '------------------------------------------------------------------------------
    ' Attribute for Value
#End Region

#Region "vars"

    ''' <summary>
    ''' Passed unchanged to every child control created by AddColumn; stays -1 unless the
    ''' constructor receives a value.
    ''' </summary>
    Private mFirstColWidthRec As Integer = -1
    ''' <summary>
    ''' Number of non-null child parameters found by SetNode, and the divisor for every column
    ''' width.
    ''' </summary>
    Private mColumns As Integer = 0

#End Region

#Region "attributes"
    Private Property mColWidth() As Integer
        Get
            ' Integer division spreads the base width evenly, e.g. width 300 with 3 columns gives
            ' 100 each; with width 301 the remaining pixel stays unused at the right. The setter
            ' ignores its value, so column width only follows the control width.
            Return MyBase.Width \ Me.mColumns
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Position and size are applied before SetNode because the column width used for the children
    ''' is derived from the base width at that moment.
    ''' </summary>
    Public Sub New(ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, Optional ByVal iFirstColWidth As Integer = -1)
        MyBase.New()
        InitializeComponent()

        Me.Top = iY ' -> wir beginnen ohne Overhead 
        Me.Left = iX

        MyBase.Width = iWidth
        MyBase.Height = iHeight
        mFirstColWidthRec = iFirstColWidth
        SetNode(iParam)
    End Sub
#End Region

#Region "explicit events"
    ''' <summary>
    ''' These interface events are raised by the echo handlers below with this control as sender, so
    ''' listeners see the host rather than the individual child.
    ''' </summary>
    Friend Event PostUpdate(ByVal o As Object, ByVal e As IPUCUpdateChangeEventArgs) Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate(ByVal o As Object, ByVal e As IPUCUpdateChangeEventArgs) Implements IWADParameterUC.PriorUpdate
    Friend Event DisplayParameterExplanation(ByVal o As Object, ByVal e As IParameterExplanationEventArgs) Implements IWADParameterUC.DisplayParameterExplanation
#End Region


#Region "Methods"

    ''' <summary>
    ''' Forwards a child's explanation request unchanged except for the sender.
    ''' </summary>
    Friend Sub EchoDisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs)
        RaiseEvent DisplayParameterExplanation(Me, args)
    End Sub

    Private Sub EchoPriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PriorUpdate(Me, args)
    End Sub
    Private Sub EchoPostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PostUpdate(Me, args)
    End Sub
    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        ' Builds fresh event args, so e must be a Control and eTag a WADcParameterInstance or the
        ' casts throw.
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, DirectCast(e, Control), DirectCast(eTag, WADcParameterInstance)))
    End Sub
    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, DirectCast(e, Control), DirectCast(eTag, WADcParameterInstance)))
    End Sub

#Region "IWADParameterUC implementation"

    Private mAttributeVal As IWADParameterUC

    Friend ReadOnly Property UC() As System.Windows.Forms.Control Implements IWADParameterUC.UC
        Get
            Return DirectCast(Me, System.Windows.Forms.Control) ' Interfaces must be mapped since more than one parent exists.  
            ' Shame on you, Microsoft !
        End Get
    End Property
    ''' <summary>
    ''' Raised whenever any child added by AddColumn reports a size change.
    ''' </summary>
    Friend Event UCSizeChanged() Implements IWADParameterUC.UCSizeChanged

#End Region

#Region "IWADParameterUC Layout Methods and Flags"

    Public Property Height() As Integer Implements IWADParameterUC.Height
        Get
            ' The reported height is fixed at 16 regardless of the base height that SetNode may
            ' set.
            Return 16
        End Get
        Set(ByVal Value As Integer)
            ' Only 16 is accepted; any other value throws, so layout code cannot resize this row
            ' vertically.
            If Value <> 16 Then
                Throw New ParameterSetResizeException("Height must be fixed" & Value.ToString)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Width maps straight onto the base control, which raises Resize and lets Control_resized
    ''' re-spread the columns.
    ''' </summary>
    Public Property Width() As Integer Implements IWADParameterUC.Width
        Get
            Return MyBase.Width
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value
        End Set
    End Property

    Public ReadOnly Property CanXShrink() As Boolean Implements IWADParameterUC.CanXShrink
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property CanYShrink() As Boolean Implements IWADParameterUC.CanYShrink
        Get

            Return True
        End Get
    End Property
    Public Sub ForceReSize(ByVal iWidth As Integer, ByVal iheight As Integer) Implements IWADParameterUC.ForceReSize
    End Sub

#End Region
    ''' <summary>
    ''' Summary shown instead of columns: the label reads LabelText followed by the count in
    ''' parentheses and the joined child texts, while the tooltip uses LabelDescription with the
    ''' same suffix. The label is made as wide as the control.
    ''' </summary>
    Private Sub SetNodeAlternative(ByVal iel As WADcParameterInstance, ByVal iCount As Integer, ByVal iTexts As String)
        mPSParameter = iel
        MyBase.Height = 16
        ctlLabel.Text = mPSParameter.LabelText & " (" & iCount.ToString & ") " & iTexts
        ctlLabel.Visible = True
        btnMore.Visible = True
        ctlLabel.Width = MyBase.Width
        MyBase.Height = 16
        PSParameterSet.ctlTooltip.SetToolTip(Me.ctlLabel, mPSParameter.LabelDescription & " (" & iCount.ToString & ") " & iTexts)
    End Sub

    Private mPSParameter As WADcParameterInstance
    Private mYP As Integer = 0
    Private mXP As Integer = 0
    Private mYPMax As Integer = 0
    Private mCount As Integer = 0
    ''' <summary>
    ''' Returns the number of columns the child takes: 0 for Nothing, otherwise 1. In simulation it
    ''' only fills eAltText as "name=value (label)"; otherwise it creates the child control at
    ''' column iCount and wires its events.
    ''' </summary>
    Private Function AddColumn(ByVal nd As WADcParameterInstance, ByVal iCount As Integer, ByVal iSimul As Boolean, ByRef eAltText As String) As Integer
        If nd Is Nothing Then
            Return 0
        ElseIf iSimul Then
            eAltText = nd.ParamName & "=" & nd.Value & " (" & nd.LabelText & ")"
            Return 1
        Else
            Dim iY As Integer = mYP
            Dim iWidth As Integer = Me.mColWidth
            ' Column x position, e.g. with column width 100 the third child (iCount 2) starts at
            ' 200.
            Dim iX = Me.mXP + Me.mColWidth * iCount
            Dim lUC As IWADParameterUC = WADctlPropertiesTable.AddControl(Me, iX, iY, iWidth, mFirstColWidthRec, nd, 0, True, True, False)
            AddHandler lUC.PriorUpdate, New IWADParameterUC.PriorUpdateEventHandler(AddressOf Me.EchoPriorUpdate)
            AddHandler lUC.PostUpdate, New IWADParameterUC.PostUpdateEventHandler(AddressOf Me.EchoPostUpdate)
            AddHandler lUC.DisplayParameterExplanation, New IWADParameterUC.DisplayParameterExplanationEventHandler(AddressOf Me.EchoDisplayParameterExplanation)
            ' Size changes from any child are re-raised as this control's own UCSizeChanged.
            AddHandler lUC.UCSizeChanged, New IWADParameterUC.UCSizeChangedEventHandler(AddressOf Handle_UCSizeChanged)
            mYPMax = Math.Max(mYPMax, iY)
            Return 1
        End If
    End Function
    Private Sub Handle_UCSizeChanged()
        RaiseEvent UCSizeChanged()
    End Sub
    Public Sub SetNode(ByVal iNode As WADcParameterInstance)
        If Not iNode Is Nothing Then
            Dim lChild As WADcParameterInstance
            Me.mXP = 0
            Me.mYP = 0
            ' Children's texts joined with semicolons, e.g. two children give "A=1 (a);B=2 (b)".
            Dim sAllTexts As String = ""

            Me.mCount = 0
            Dim coll As ArrayList = iNode.ChildParams
            If Not coll Is Nothing Then
                For Each lChild In coll
                    Dim sAddedText As String = Nothing
                    ' The first pass only simulates, so no controls exist yet when the column
                    ' count decides between summary and columns.
                    Dim iAdd As Integer = Me.AddColumn(lChild, Me.mCount, True, sAddedText)
                    If iAdd > 0 Then
                        If sAllTexts <> String.Empty Then
                            sAllTexts &= ";"
                        End If
                        sAllTexts &= sAddedText
                    End If
                    Me.mCount += iAdd
                Next
                ' Set here so mColWidth divides by the full count during the second pass.
                Me.mColumns = Me.mCount
                If mColumns = 0 Then
                    ' After the loop, lChild still holds the last item iterated, or Nothing when
                    ' the collection is empty.
                    Log.Push("$Composite collection, no columns ! " & If(lChild Is Nothing, String.Empty, lChild.DEBUGSTRING))
                    Return
                End If
                ' Above the compact limit, the summary label replaces the columns and no child
                ' controls are created.
                If mColumns > PSParameterSet.cCompositeMaxColsCompact Then
                    SetNodeAlternative(iNode, Me.mCount, sAllTexts)
                    Return
                End If
                ' Reset so the second pass hands out column indices 0, 1, 2 in the same order,
                ' skipping Nothing children as the first pass did, so the indices match mColumns.
                Me.mCount = 0
                If Not coll Is Nothing Then
                    For Each lChild In coll
                        Dim sAddedText As String = Nothing
                        Me.mCount += AddColumn(lChild, Me.mCount, False, sAddedText)
                    Next
                    ' mYPMax is the largest top coordinate recorded by AddColumn.
                    MyBase.Height = Me.mYPMax
                End If
            End If
        End If

    End Sub

    Private Sub Control_resized(ByVal e As Object, ByVal u As EventArgs) Handles MyBase.Resize
        'Sizing not really supported, but controls might already exist (effects !)
        'just arrange them
        Dim lCtl As Control
        ' Only IWADParameterUC children are counted, so btnMore and ctlLabel do not shift the
        ' column positions. Each column is added at index 0, so the index counts down from the
        ' last column to keep the children in their order. Only Left and Width are changed.
        Dim i As Integer = Me.mColumns - 1
        For Each lCtl In Me.Controls
            If TypeOf lCtl Is IWADParameterUC Then
                Dim lUC As IWADParameterUC = DirectCast(lCtl, IWADParameterUC)
                Dim iWidth As Integer = Me.mColWidth
                ' With three columns and width 300, the children get Left 200, 100 and 0 in
                ' enumeration order, each with width 100.
                Dim iX = Me.mXP + Me.mColWidth * i

                lUC.UC.Left = iX
                lUC.UC.Width = iWidth
                i -= 1
            End If


        Next

    End Sub

#Region "Save and Restore"


    Friend Sub RefreshControl() Implements IWADParameterUC.RefreshControl
        Dim iCtrl As Control
        ' Only child parameter controls are refreshed; the label and button are left as they are.
        For Each iCtrl In MyBase.Controls
            If TypeOf iCtrl Is IWADParameterUC Then
                DirectCast(iCtrl, IWADParameterUC).RefreshControl()
            End If
        Next
    End Sub

    Friend Sub DetachNode() Implements IWADParameterUC.DetachNode
        ' Children are detached before this control's parameter is cleared and its controls
        ' removed; any exception is logged at debug level and not passed to the caller.
        Try

            Dim iCtrl As Control
            For Each iCtrl In MyBase.Controls
                If TypeOf iCtrl Is IWADParameterUC Then
                    DirectCast(iCtrl, IWADParameterUC).DetachNode()
                End If
            Next
            mPSParameter = Nothing
            WADctlPropertiesPanel.ClearControlsRecursive(Me)
        Catch ex As Exception
            Log.Debug.Exception(ex, Nothing)
        End Try
    End Sub

#End Region

#Region "Undefined"
    '*****************************************************
    '*** ROUTINES THAT MUST NOT BE CALLED DIRECTLY     ***
    '*** Covers for error control.                     ***
    '*****************************************************
    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As WADServices.WADcParameterInstance) Implements IWADParameterUC.setNodeAgain
        Log.Debug.Fail("NIY: setNodeAgain" & Me.GetType.Name, "")
    End Sub
#End Region

#End Region

End Class
