' Lays out the child parameters of one composite parameter as a single row of editors, one
' equal-width column per visible child. When there are more children than
' PSParameterSet.cCompositeMaxColsCompact, it shows instead one summary label plus a button that
' opens a popup dialog. SetNode makes two passes over ChildParams: a simulated pass through
' AddColumn counts the columns and builds the summary text, then a real pass creates editors
' through WADctlPropertiesTable.AddControl. Events from child editors are raised again with this
' control as sender, and the Resize handler repeats the column arithmetic so widths follow the
' control's width.
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.common.appl

Partial Class WADctlParameterCompositeLine
    Implements IWADParameterUC

    Dim mFirstColWidthRec As Integer = -1 '//ALM 217369 Vendor attribute: Width (of the first column) recommendation when creating lines
    ''' <summary>
    ''' Number of visible children found by SetNode; mColWidth divides by it, so it must be nonzero
    ''' before any column position is computed.
    ''' </summary>
    Dim mColumns As Integer = 0

    Friend Event PostUpdate As IWADParameterUC.PostUpdateEventHandler Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate As IWADParameterUC.PriorUpdateEventHandler Implements IWADParameterUC.PriorUpdate
    Friend Event DisplayParameterExplanation As IWADParameterUC.DisplayParameterExplanationEventHandler Implements IWADParameterUC.DisplayParameterExplanation
    Dim mAttributeVal As IWADParameterUC

    Friend Event UCSizeChanged As IWADParameterUC.UCSizeChangedEventHandler Implements IWADParameterUC.UCSizeChanged
    ''' <summary>
    ''' Set only by SetNodeAlternative and cleared by DetachNode.
    ''' </summary>
    Dim mPSParameter As WADcParameterInstance
    ''' <summary>
    ''' Origin of the row (mXP, mYP) and running column index mCount; SetNode resets all three
    ''' before each layout.
    ''' </summary>
    Dim mYP As Integer = 0
    Dim mXP As Integer = 0
    ''' <summary>
    ''' Largest row top seen by AddColumn; SetNode copies it into MyBase.Height after the real pass.
    ''' </summary>
    Dim mYPMax As Integer = 0
    Dim mCount As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Property mColWidth As Integer
        Get
            ' Integer division plus one makes columns overlap by a pixel when they are placed at
            ' steps of mColWidth - 1; for example Width 300 with 3 columns gives 101, so columns
            ' start at 0, 100 and 200.
            Return MyBase.Width \ mColumns + 1
        End Get
        Set(value As Integer)

        End Set
    End Property


    ''' <summary>
    ''' Bounds are set before SetNode because column widths are derived from MyBase.Width; the
    ''' optional first-column width is stored for AddControl.
    ''' </summary>
    Sub New(ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, Optional ByVal iFirstColWidth As Integer = -1)
        InitializeComponent()
        Me.Top = iY
        Me.Left = iX
        MyBase.Width = iWidth
        MyBase.Height = iHeight
        mFirstColWidthRec = iFirstColWidth
        Me.SetNode(iParam)
    End Sub

    ''' <summary>
    ''' The Echo handlers raise the events of a child editor or dialog again with this control as
    ''' sender, so listeners see the composite line rather than the inner editor.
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

    ''' <summary>
    ''' Builds new event args from the sender control and its parameter tag instead of passing on
    ''' received args.
    ''' </summary>
    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADcParameterInstance)))
    End Sub
    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADcParameterInstance)))
    End Sub
    Friend ReadOnly Property UC() As Control Implements IWADParameterUC.UC
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' The height reported to callers is fixed at 16, and setting any other value throws; internal
    ''' layout writes MyBase.Height directly instead.
    ''' </summary>
    Public Shadows Property Height() As Integer Implements IWADParameterUC.Height
        Get
            Return 16
        End Get
        Set(ByVal Value As Integer)
            'cannot resize a parameter set - only their width
            If Value <> 16 Then
                Throw New ParameterSetResizeException("Height must be fixed" + Value.ToString())
            End If
        End Set
    End Property
    Public Shadows Property Width() As Integer Implements IWADParameterUC.Width
        Get
            Return MyBase.Width
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value
        End Set
    End Property

    ReadOnly Property CanXShrink() As Boolean Implements IWADParameterUC.CanXShrink
        Get
            Return True
        End Get
    End Property

    ReadOnly Property CanYShrink() As Boolean Implements IWADParameterUC.CanYShrink
        Get
            Return True
        End Get
    End Property

    Sub ForceReSize(ByVal iWidth As Integer, ByVal iheight As Integer) Implements IWADParameterUC.ForceReSize
        'currently nothing
    End Sub

    ''' <summary>
    ''' Summary mode for too many columns: the label reads LabelText, the column count in
    ''' parentheses and the semicolon-joined texts, e.g. "Label (4) a=1 (A);b=2 (B)", and the
    ''' tooltip repeats this with LabelDescription.
    ''' </summary>
    Private Sub SetNodeAlternative(ByVal iel As WADcParameterInstance, ByVal iCount As Integer, ByVal iTexts As String)

        mPSParameter = iel
        MyBase.Height = 16

        ctlLabel.Text = mPSParameter.LabelText + " (" + iCount.ToString + ") " + iTexts
        ctlLabel.Visible = True
        btnMore.Visible = True
        ctlLabel.Width = MyBase.Width
        MyBase.Height = 16
        PSParameterSet.ctlTooltip.SetToolTip(ctlLabel, mPSParameter.LabelDescription + " (" + iCount.ToString + ") " + iTexts)

    End Sub

    Private Function AddColumn(ByVal nd As WADcParameterInstance, ByVal iCount As Integer, ByVal iSimul As Boolean, ByRef eAltText As String, ByVal iLevel As Integer) As Integer
        If nd Is Nothing Then Return 0
        ' Hidden children count as no column unless the UnhideHidden application setting is on, so
        ' they are left out of both the summary and the layout.
        If nd.isHidden AndAlso PubSettings.AppSettings.UnhideHidden = False Then
            '//hide hidden nodes by design.
            Return 0
        End If
        ' The simulated pass only reports one column and its summary text name=value (label); no
        ' control is created, so mColWidth, which divides by mColumns, is not evaluated before
        ' mColumns is known.
        If iSimul Then
            eAltText = nd.ParamName + "=" + nd.Value + " (" + nd.LabelText + ")"
            Return 1 'returns a value if can fit something
        End If
        Dim yp As Integer = mYP
        Dim xc As Integer = mColWidth
        ' Column iCount starts at (mColWidth - 1) * iCount, the same formula Control_resized uses.
        Dim xp As Integer = mXP + (mColWidth - 1) * iCount
        Dim newctl As IWADParameterUC
        newctl = WADctlPropertiesTable.AddControl(Me, xp, yp, xc, mFirstColWidthRec, nd, iLevel, True, True, False)
        AddHandler newctl.PriorUpdate, AddressOf EchoPriorUpdate
        AddHandler newctl.PostUpdate, AddressOf EchoPostUpdate
        AddHandler newctl.DisplayParameterExplanation, AddressOf EchoDisplayParameterExplanation
        AddHandler newctl.UCSizeChanged, AddressOf Handle_UCSizeChanged
        mYPMax = Math.Max(mYPMax, yp)
        Return 1

    End Function

    Private Sub Handle_UCSizeChanged() 'Vendors can define the width of the attributes
        RaiseEvent UCSizeChanged()
    End Sub

    Public Sub SetNode(ByVal iNode As WADcParameterInstance)
        If iNode Is Nothing Then Exit Sub
        Dim iel As WADcParameterInstance

        Dim txt As String
        Dim xcols As ArrayList
        mXP = 0
        mYP = 0
        Dim texts As String = ""
        mCount = 0


        xcols = iNode.ChildParams

        If xcols Is Nothing Then Return

        ' First pass: simulate every child to count visible columns and join their summary texts
        ' with ";", skipping children that yield no column.
        For Each iel In xcols
            Dim colinc As Integer = AddColumn(iel, mCount, True, txt, 1)
            If colinc > 0 Then
                If texts <> String.Empty Then
                    texts += ";"
                End If
                texts += txt
            End If
            mCount += colinc
        Next iel

        mColumns = mCount
        If mColumns = 0 Then
            ' After the loop iel holds the last child iterated, or Nothing when ChildParams is
            ' empty, and that decides whose debug string is logged.
            Log.Push("$Composite collection, no columns ! " + If(iel IsNot Nothing, iel.DEBUGSTRING, iNode.DEBUGSTRING))
            Exit Sub
        End If

        ' Too many columns to fit: fall back to the label and button summary, with no editors
        ' created.
        If mColumns > PSParameterSet.cCompositeMaxColsCompact Then
            SetNodeAlternative(iNode, mCount, texts)
            Exit Sub
        End If


        ' Second pass, with the final mColumns in place, creates one editor per visible child at
        ' column index mCount.
        mCount = 0
        For Each iel In xcols
            Dim colinc As Integer = AddColumn(iel, mCount, False, txt, 1)
            mCount = mCount + colinc
        Next iel
        btnMore.AccessibleName = WADR3Text.WADText("938", "Open custom dialog")

        MyBase.Height = mYPMax

    End Sub

    Private Sub Control_resized(ByVal e As Object, ByVal u As EventArgs) Handles Me.Resize
        ' lColIndex starts at the highest column index, assuming btnMore and ctlLabel are the only
        ' other children. It counts down, so the first editor met in Controls goes to the
        ' rightmost column and takes the width remainder.
        Dim lColIndex As Integer = Me.Controls.Count - 3
        ' Applies the AddColumn layout again. For example Width 301 and 3 columns: mColWidth 101,
        ' lefts at 200, 100 and 0, and the highest column gets gap 301 - 300 = 1 and width 101, so
        ' it ends at the right edge.
        For Each ix As Control In Me.Controls
            If TypeOf ix Is IWADParameterUC Then
                Dim lUC As IWADParameterUC = DirectCast(ix, IWADParameterUC)
                Dim cpx As Integer = mXP + (mColWidth - 1) * lColIndex
                lUC.UC.Left = cpx
                If lColIndex = Me.Controls.Count - 3 Then 'only last is expanded
                    Dim gap As Integer = MyBase.Width - (mColWidth - 1) * mColumns
                    lUC.UC.Width = mColWidth + gap - 1
                Else
                    lUC.UC.Width = mColWidth
                End If
                lColIndex -= 1
            End If
        Next ix

    End Sub

    Friend Sub RefreshControl() Implements IWADParameterUC.RefreshControl
        ' Passes the refresh on to each child editor; the label and button are skipped by the type
        ' test.
        For Each ix As Control In Me.Controls
            If TypeOf ix Is IWADParameterUC Then
                Dim lUC As IWADParameterUC = DirectCast(ix, IWADParameterUC)
                lUC.RefreshControl()
            End If
        Next ix
    End Sub

    Friend Sub DetachNode() Implements IWADParameterUC.DetachNode
        Try
            mPSParameter = Nothing
        Catch ex As Exception
            Log.Debug.Exception(ex, Nothing)
        End Try
    End Sub

    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As WADcParameterInstance) Implements IWADParameterUC.setNodeAgain
        Log.Debug.Fail("NIY: setNodeAgain" + Me.GetType().Name, "")
    End Sub

    ''' <summary>
    ''' Only PriorUpdate is forwarded from the dialog. The handler is removed and the dialog is
    ''' detached and disposed after the modal call returns. The dialog shows the composite kept by
    ''' SetNodeAlternative.
    ''' </summary>
    Private Sub btnMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMore.Click
        Dim dlgParam As New WADdlgParameterPopup()
        dlgParam.SetNode(mPSParameter, False)
        AddHandler dlgParam.PriorUpdate, AddressOf EchoPriorUpdate
        WADDialogStarter.ShowDialog(dlgParam, Nothing, Nothing, Nothing)
        RemoveHandler dlgParam.PriorUpdate, AddressOf EchoPriorUpdate
        dlgParam.DetachNode()
        dlgParam.Dispose()
    End Sub
End Class
