' Shows a composite parameter as one line in which each child parameter of the node gets its own
' editor control, laid side by side in equal-width columns. When the children exceed
' PSParameterSet.cCompositeMaxColsCompact, only a summary label with a button is shown and
' fIsSubDialog is set. SetNode runs AddColumn twice: first a counting pass that also builds the
' summary text, then a pass that creates the column controls through
' WADctlPropertiesTable.AddControl. Position and width must be set before SetNode, because column
' width is derived from the control's width and the column count. Events from the columns are
' re-raised with this control as sender, and Control_resized, setNodeAgain, RefreshControl and
' DetachNode walk the same child controls afterwards.
Option Explicit On 
Option Strict On
Option Infer Off

Imports System.Windows.Forms
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.wad.wadconst


Partial Friend Class ctlParameterCompositeLabelLine

    Implements IWADParameterUC

    ''' <summary>
    ''' Only runs designer initialisation, so no node is bound and no columns exist until SetNode is
    ''' called.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Width of one column, one pixel wider than an even share so that neighbours overlap by one
    ''' pixel. A 300-pixel control with 3 columns gives 300 \ 3 + 1 = 101, and AddColumn places the
    ''' columns at steps of 100 (0, 100, 200). The setter ignores its value.
    ''' </summary>
    Private Property mColWidth As Int32
        Get
            ' needed for column layouts
            Return (MyBase.Width \ mColumns) + 1
        End Get
        Set(ByVal value As Int32)

        End Set
    End Property

    Public Sub New(ByVal iParam As WADcParameterInstance, _
                       ByVal iX As Int32, _
                       ByVal iY As Int32, _
                       ByVal iWidth As Int32, _
                       ByVal iHeight As Int32, _
                       Optional ByVal iFirstColWidth As Integer = -1)
        MyBase.New()

        InitializeComponent()

        ' Position and size are applied before SetNode because mColWidth, used to lay out the
        ' columns, is computed from MyBase.Width.
        Me.Top = iY
        Me.Left = iX

        MyBase.Width = iWidth

        MyBase.Height = iHeight

        mFirstColWidthRec = iFirstColWidth

        SetNode(iParam)

    End Sub

    ' Alarms
    Friend Event PostUpdate As IWADParameterUC.PostUpdateEventHandler Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate As IWADParameterUC.PriorUpdateEventHandler Implements IWADParameterUC.PriorUpdate
    Friend Event DisplayParameterExplanation As IWADParameterUC.DisplayParameterExplanationEventHandler Implements IWADParameterUC.DisplayParameterExplanation

    '' Adapter Control 
    Private mAttributeVal As IWADParameterUC
    Friend Event UCSizeChanged As IWADParameterUC.UCSizeChangedEventHandler Implements IWADParameterUC.UCSizeChanged

    '' Render Reference Parameter 
    Private mPSParameter As WADcParameterInstance
    ''' <summary>
    ''' Origin of the first column; SetNode resets both offsets to 0 before building.
    ''' </summary>
    Private mYP As Int32 = 0
    Private mXP As Int32 = 0
    Private mYPMax As Int32 = 0
    ''' <summary>
    ''' Set to True by SetNode when there are too many children to show inline; SetNode does not set
    ''' it back to False.
    ''' </summary>
    Friend fIsSubDialog As Boolean = False
    ''' <summary>
    ''' Passed unchanged to every column created by WADctlPropertiesTable.AddControl; it is -1 when
    ''' the caller gives no value.
    ''' </summary>
    Private mFirstColWidthRec As Int32 = -1

    ''' <summary>
    ''' Re-raises a column's explanation request with this control as sender, passing args, which
    ''' identify the originating control, through unchanged.
    ''' </summary>
    Friend Sub EchoDisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs)
        'forward this to the actual control parent Info is in args.Control/ e is eIenmentexplicit 
        RaiseEvent DisplayParameterExplanation(Me, args)
    End Sub

    ''' <summary>
    ''' Attached to each column's PriorUpdate so that listeners of this composite see updates from
    ''' any column, with this control as sender.
    ''' </summary>
    Private Sub EchoPriorUpdate( _
                ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        '
        RaiseEvent PriorUpdate(Me, args)

    End Sub

    Private Sub EchoPostUpdate( _
                ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        '

        RaiseEvent PostUpdate(Me, args)

    End Sub

    ''' <summary>
    ''' Builds fresh event args from a sender that must be a Control and a tag that must be a
    ''' WADcParameterInstance; other types make the CType casts throw.
    ''' </summary>
    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        '
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADcParameterInstance)))

    End Sub

    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)
        '
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADcParameterInstance)))

    End Sub

#Region "Public Properties and Methods - Interface IWADParameterUC "

    Friend ReadOnly Property UC() As Control Implements IWADParameterUC.UC
        Get
            Return Me
        End Get

    End Property

    ''' <summary>
    ''' The interface height is fixed at 16 and any other value is refused with an exception,
    ''' independently of the base control's real height, which SetNode may change.
    ''' </summary>
    Public Property Height() As Integer Implements IWADParameterUC.Height
        Get
            Return 16
        End Get
        Set(ByVal value As Integer)
            If value <> 16 Then
                Throw New WADServices.ParameterSetResizeException("Height must be fixed" & value.ToString())
            End If
        End Set
    End Property

    Public Overloads Property Width() As Integer Implements IWADParameterUC.Width
        Get
            '
            Return MyBase.Width
        End Get
        Set(ByVal value As Integer)
            MyBase.Width = value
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

    Private Sub SetNodeAlternative( _
            ByVal iel As WADcParameterInstance, _
            ByVal iCount As Int32, _
            ByVal iTexts As String)
        '
        mPSParameter = iel
        ' In summary mode the label spans the full width and shows the label text, the child count
        ' and the joined child texts. For example, a node labelled Size with children W=10 (Width)
        ' and H=5 (Height) shows "Size (2) W=10 (Width);H=5 (Height)". The tooltip uses
        ' LabelDescription with the same count and texts.
        MyBase.Height = 16
        ctlLabel.Text = mPSParameter.LabelText & " (" & iCount.ToString() & ") " & iTexts
        ctlLabel.Visible = True
        btnMore.Visible = True
        ctlLabel.Width = MyBase.Width
        MyBase.Height = 16
        '
        ' Tooltext 
        '
        PSParameterSet.ctlTooltip.SetToolTip( _
                ctlLabel, _
                mPSParameter.LabelDescription & " (" & iCount.ToString() & ") " & iTexts)
        '
    End Sub

    ''' <summary>
    ''' Number of columns counted by SetNode's first pass; mColWidth divides by it, so it must be
    ''' set before any column is laid out.
    ''' </summary>
    Private mColumns As Int32 = 0
    ''' <summary>
    ''' Returns how many columns a child contributes: 0 for Nothing, otherwise 1. In the counting
    ''' pass (iSimul) it only writes the child's summary text "ParamName=Value (LabelText)" to
    ''' eAltText. Otherwise it creates the column control at position iCount and wires the column's
    ''' events to this control.
    ''' </summary>
    Private Function AddColumn( _
            ByVal nd As WADcParameterInstance, _
            ByVal iCount As Int32, _
            ByVal iSimul As Boolean, _
            ByRef eAltText As String) As Int32


        '
        ' Add column elements based on iCount 
        '
        If nd Is Nothing Then Return 0

        If iSimul Then
            '
            eAltText = nd.ParamName & "=" & nd.Value & " (" & nd.LabelText & ")"
            '
            Return 1
            '
        Else
            '
            '
            Dim mColumnUC As IWADParameterUC
            Dim yp As Int32 = mYP
            Dim colWidth As Int32 = mColWidth
            ' Columns start every mColWidth - 1 pixels, so with mColWidth 101, column 2 starts at
            ' x = 200.
            Dim xp As Int32 = mXP + (mColWidth - 1) * iCount
            '
            ' get PS 
            '
            mColumnUC = WADctlPropertiesTable.AddControl( _
                Me, _
                xp, _
                yp, _
                colWidth, _
                mFirstColWidthRec, _
                nd, 1, True, True, True)
            ' The column's update and explanation events are re-raised by the Echo handlers, and
            ' its size change becomes this control's UCSizeChanged.
            AddHandler mColumnUC.PriorUpdate, AddressOf EchoPriorUpdate
            AddHandler mColumnUC.PostUpdate, AddressOf EchoPostUpdate
            AddHandler mColumnUC.DisplayParameterExplanation, AddressOf EchoDisplayParameterExplanation
            '
            AddHandler mColumnUC.UCSizeChanged, AddressOf Handle_UCSizeChanged
            '
            ' no further adjustments 
            '
            mYPMax = System.Math.Max(mYPMax, yp)
            '
        End If
        '
        Return 1
        '
    End Function

    Private Sub Handle_UCSizeChanged()
        RaiseEvent UCSizeChanged()
    End Sub

    Private mCount As Int32 = 0

    Public Sub SetNode( _
        ByVal iNode As WADcParameterInstance)

        If iNode Is Nothing Then Exit Sub
        '
        mXP = 0
        mYP = 0
        '
        ' determine, if the property is an sub-layout representation
        ' check, if it is inserted into a property table, otherwise, create 
        '
        Dim mel As WADcParameterInstance
        Dim mText As String = ""
        mCount = 0
        '
        ' O.K. assume it is a set of columns to be processed one by one
        '
        Dim mChildParams As ArrayList = iNode.ChildParams
        ' A node without ChildParams leaves the control as it is, apart from the reset offsets and
        ' count.
        If mChildParams Is Nothing Then Exit Sub

        '
        '  Determine # of columns
        '
        For Each mel In mChildParams
            Dim mTexts As String
            ' First pass: counts the children that are not Nothing and joins their summary texts
            ' with ";".
            Dim msim As Int32 = AddColumn(mel, mCount, True, mTexts)
            If msim > 0 Then
                If mText <> String.Empty Then
                    mText = mText & ";"
                End If
                mText = mText & mTexts
            End If
            '
            mCount += msim
        Next
        '
        '
        mColumns = mCount
        ' With no usable children, nothing is built; the case is logged and mColumns stays 0.
        If mColumns = 0 Then
            Log.Push("$Composite collection, no columns ! " & iNode.DEBUGSTRING)
            Exit Sub
        End If
        '
        If mColumns > PSParameterSet.cCompositeMaxColsCompact Then
            '
            fIsSubDialog = True
            ' Too many columns for one line. No column controls are created, only the summary
            ' line, and fIsSubDialog tells the caller to use a separate dialog.
            SetNodeAlternative(iNode, mCount, mText)
            Exit Sub
            '
        End If
        '
        '  Do the Display ( Right now no Label , just the boxes )
        '
        mCount = 0
        ' Second pass: mCount restarted at 0, so it gives each created column its position index.
        ' Nothing children add neither a column nor an index.
        For Each mel In mChildParams
            Dim mAltText As String
            mCount += AddColumn(mel, mCount, False, mAltText)
        Next
        '
        btnMore.AccessibleName = WADR3Text.WADText("938", "Open custom dialog")

        ' Set my Height 
        MyBase.Height = mYPMax
    End Sub

    Private Sub Control_resized( _
            ByVal e As Object, _
            ByVal u As System.EventArgs) _
            Handles MyBase.Resize
        '
        ' Called by System, when control is resized ( e.g. form is changed in size ) 
        '
        Dim icCount As Int32
        Dim cX As Control
        Dim CC As IWADParameterUC
        Dim icXP As Int32
        '
        icCount = Me.Controls.Count - 3
        '
        For Each cX In Me.Controls
            ' Columns appear in Controls in reverse order of creation, and Controls.Count - 3 is
            ' the index of the last column when only ctlLabel and btnMore sit beside them. So the
            ' first column met is placed rightmost, and icCount counts down from there.
            If TypeOf cX Is IWADParameterUC Then
                CC = CType(cX, IWADParameterUC)
                icXP = mXP + ((mColWidth - 1) * icCount)
                CC.UC.Left = icXP
                ' The rightmost column absorbs the remainder so that the row ends at the control's
                ' right edge. A width of 301 with 3 columns gives mColWidth 101 and z = 301 - 300
                ' = 1, so the last column is 101 wide at x = 200 and reaches 301.
                If icCount = Me.Controls.Count - 3 Then
                    Dim z As Int32 = MyBase.Width - ((mColWidth - 1) * Me.mColumns)
                    CC.UC.Width = mColWidth + z - 1
                Else
                    CC.UC.Width = mColWidth
                End If

                icCount -= 1
                '
            End If
        Next

    End Sub

    ''' <summary>
    ''' Forwards the refresh to each child control that implements IWADParameterUC.
    ''' </summary>
    Friend Sub RefreshControl() Implements IWADParameterUC.RefreshControl
        '
        For Each mControl As Control In Me.Controls
            If TypeOf mControl Is IWADParameterUC Then
                CType(mControl, IWADParameterUC).RefreshControl()
            End If
        Next
    End Sub

    Friend Sub setNodeAgain( _
            ByVal iNewWPC As WADServices.WADcParameterInstance) Implements com.sap.bi.et.wad.prop3.IWADParameterUC.setNodeAgain
        '
        ' set new node ( master upcase stuff 
        '
        mPSParameter = iNewWPC
        '
        Dim mel As WADcParameterInstance
        ' Pairing is by position, so the new node's ChildParams are expected in the same order as
        ' those given to SetNode.
        Dim mChildIndex As Int32 = 0
        For Each mel In iNewWPC.ChildParams
            ' Each column was added at index 0 ahead of ctlLabel and btnMore, so the n-th child is
            ' paired with the n-th column counted back from Controls.Count - 3, as in
            ' Control_resized. Entries that are not IWADParameterUC are skipped.
            If TypeOf Me.Controls(Me.Controls.Count - 3 - mChildIndex) Is IWADParameterUC Then
                CType(Me.Controls(Me.Controls.Count - 3 - mChildIndex), IWADParameterUC).setNodeAgain(mel)
            End If
            '
            mChildIndex += 1
        Next
        '
    End Sub

    Friend Sub DetachNode() Implements com.sap.bi.et.wad.prop3.IWADParameterUC.DetachNode
        ' 
        Try
            '
            For Each mControl As Control In Me.Controls
                '
                If TypeOf mControl Is IWADParameterUC Then
                    ' Children are detached first, and then this control's own node reference is
                    ' cleared.
                    CType(mControl, IWADParameterUC).DetachNode()
                End If
                '
            Next
            '
            ' detach Node in Me 
            '
            mPSParameter = Nothing
        Catch ex As Exception
            ' Exceptions are only logged; if a child throws, the loop stops and mPSParameter keeps
            ' its value.
            Log.Debug.Exception(ex, Nothing)
        End Try
        '
    End Sub
End Class
