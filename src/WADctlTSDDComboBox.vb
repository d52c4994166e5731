' A combo box that edits the value of one WADcParameterInstance. It starts with a one-row list
' built from the parameter's current value, and fetches the full value list from WADF4HelpProvider
' only when the user first enters the control by focus or mouse, or again for volatile parameters
' and on RefreshDTS. User selections flow from the SelectedKeyChanged handler through RecordChange
' into PerformRecordChange, which writes the key back to the parameter and raises PriorUpdate and
' PostUpdate around the write. Every programmatic change of key, text or data source raises
' mInitializing and then restores its saved value, so the handler ignores those changes and nested
' blocks still work. OrgKey holds the last committed key, which drives the "different" coloring
' and the skipping of unchanged writes. In ExplicitCommit mode, user changes wait until
' CommitValue is called.
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.common.BExControls.BExBCTwoColumnDD
Imports WADPageobjects
Imports com.sap.bi.et.wad.wadconst

Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.common
Public Class WADctlTSDDComboBox
   Inherits BExBCTwoColumnDetachedDropDown
   ''' <summary>
   ''' When False, the color and font updates are skipped, but the warning fore color for a key
   ''' missing from the loaded list is still applied.
   ''' </summary>
   Friend ChangeBCFont As Boolean = True
   ''' <summary>
   ''' Text restored when a double click leaves the indeterminate state; OnDoubleClick is its only
   ''' reader here.
   ''' </summary>
   Friend OrgText As String = WADR3Text.cDEFAULT
   ''' <summary>
   ''' Key last written to the parameter. The constructor and PerformRecordChange set it, and
   ''' RecordChange and the SelectedKeyChanged handler compare against it so that unchanged keys are
   ''' not written again.
   ''' </summary>
   Friend OrgKey As String = "%NV%"
   Private oOrgChecked As Boolean
   ''' <summary>
   ''' True once the full value list has replaced the one-row seed list. Until then IsKey accepts
   ''' every key. The Node setter and RefreshDTS reset it to force a reload.
   ''' </summary>
   Private mDTVInitialized As Boolean = False
   ''' <summary>
   ''' Result code copied from the last WADKeyValueSet data source; isUnavailableResultSet tests
   ''' bits 128 and 64 of it.
   ''' </summary>
   Private mResultSubrc As Integer
   Private mResultMessages As String
   ''' <summary>
   ''' Reentrancy guards for OnEnter and OnMouseEnter, so an enter event raised while a load is
   ''' running does not start a second load.
   ''' </summary>
   Private mInDropdown As Boolean = False
   Private mLoading As Boolean = False
   ''' <summary>
   ''' Raised after each list load triggered by entering the control.
   ''' </summary>
   Friend Event TSDDGotFocus(ByVal Sender As Object, ByVal e As EventArgs)
   ''' <summary>
   ''' The parameter being edited. PerformRecordChange writes to it, and non-initial SetDataSource
   ''' calls read its metadata.
   ''' </summary>
   Private mPSParameter As WADcParameterInstance

   Public Shared si As Integer = 0
   ''' <summary>
   ''' Starts True, and the constructor clears it only at its end, so building and seeding the
   ''' control records no change.
   ''' </summary>
   Friend mInitializing As Boolean = True
   ''' <summary>
   ''' True when the current key is the %NV% or %NM% marker; while it is set, the Text getter
   ''' returns %NV% instead of the displayed text.
   ''' </summary>
   Private oIndetermined As Boolean
   Public Enum EnumCommitMode
      Automatic
      ExplicitCommit
   End Enum
   Public CommitMode As EnumCommitMode = EnumCommitMode.Automatic
   ''' <summary>
   ''' Blocks reentry into PerformRecordChange, for example from a PriorUpdate or PostUpdate handler
   ''' that changes the selection.
   ''' </summary>
   Private mPerformingChange As Boolean = False
    ''' <summary>
    ''' Shared counter passed as the first argument of each row built by GetDefaultTrivialDTV.
    ''' </summary>
    Private Shared smCnt As Int64
    ''' <summary>
    ''' Forces one write even in ExplicitCommit mode by switching to Automatic for the call and then
    ''' restoring the mode. Unlike RecordChange, it does not skip a key equal to OrgKey.
    ''' </summary>
    Public Sub CommitValue()
        Dim lOldMode As EnumCommitMode = CommitMode
        CommitMode = EnumCommitMode.Automatic
        PerformRecordChange()
        CommitMode = lOldMode
    End Sub
    ''' <summary>
    ''' Rebinds the control to a parameter: stores it in Tag, drops any loaded list, and shows a
    ''' one-row list with just the current value, so nothing is fetched until the user enters the
    ''' control.
    ''' </summary>
    Public WriteOnly Property Node() As WADcParameterInstance
        Set(ByVal value As WADcParameterInstance)
            Me.Tag = value
      mDTVInitialized = False
      BeginUpdate()
      Dim lOldInit As Boolean = mInitializing
      mInitializing = True
      ' With iInit True the list is assigned directly, bypassing the history path and the
      ' empty-list message in SetDataSource.
      Me.SetDataSource(GetDefaultTrivialDTV(value), True)
            ' Expert mode allows typing for any parameter whose F4TYPE is not LI. Otherwise typing
            ' is allowed only when the result code just copied from the seed list marks the result
            ' as unavailable.
            If (value.MDParam.F4TYPE <> "LI") AndAlso (PubSettings.AppSettings.ExpertMode) Then
         Me.DropDownStyle = ComboBoxStyle.DropDown

      Else
         If Me.isUnavailableResultSet Then
            Me.DropDownStyle = ComboBoxStyle.DropDown
         Else
            Me.DropDownStyle = ComboBoxStyle.DropDownList
         End If
      End If
      mInitializing = lOldInit
      EndUpdate()
    End Set
  End Property
  ''' <summary>
  ''' Either bit counts. For example, 192 or 64 gives True, while 32 or 0 gives False.
  ''' </summary>
  Private Function isUnavailableResultSet() As Boolean
      Return (mResultSubrc And 128) <> 0 OrElse (mResultSubrc And 64) <> 0
  End Function
    ''' <summary>
    ''' Records the result code and messages of a WADKeyValueSet before assigning it, so
    ''' isUnavailableResultSet reflects this list. Non-initial loads use the history-enabled path
    ''' when the parameter has history or the result is unavailable. Both non-initial paths show the
    ''' information message when the resulting list is empty.
    ''' </summary>
    Private Sub SetDataSource(ByVal iDatasource As System.Collections.IList, ByVal iInit As Boolean)
        If (TypeOf iDatasource Is WADKeyValueSet) Then
            mResultSubrc = CType(iDatasource, WADKeyValueSet).ResultSubrc
            mResultMessages = CType(iDatasource, WADKeyValueSet).ResultMessages
        End If
        If (iInit) Then
            Me.DataSource = iDatasource
        Else
            If (mPSParameter.MDParam.hasHistory Or Me.isUnavailableResultSet) Then
                Me.SetDataSourceWithHistoryOn("WAD", mPSParameter.ParamName, iDatasource, True)
                If (Me.DataSource.Count <= 0) Then
                    Message.MsgBox(WADR3Text.WADText("838", "Value Help is not available for this parameter"), MsgBoxStyle.Information, Nothing)
                End If
            Else
                Me.DataSource = iDatasource
                If (Me.DataSource.Count <= 0) Then
                    Message.MsgBox(WADR3Text.WADText("838", "Value Help is not available for this parameter"), MsgBoxStyle.Information, Nothing)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the full list on entry. mLoading blocks reentry while the base handler and the load
    ''' run.
    ''' </summary>
    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        If Not mLoading Then
            mLoading = True
            MyBase.OnEnter(e)
            If Not mInDropdown Then
                mInDropdown = True
                InitializeDTV()
                mInDropdown = False
                RaiseEvent TSDDGotFocus(Me, New EventArgs())
                mLoading = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same sequence as OnEnter, so hovering already loads the list before any click.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        If Not mLoading Then
            mLoading = True
            MyBase.OnMouseEnter(e)
            If Not mInDropdown Then
                mInDropdown = True
                InitializeDTV()
                mInDropdown = False
                RaiseEvent TSDDGotFocus(Me, New EventArgs())
                mLoading = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Errors are logged and swallowed so a failed load never breaks the grid. If the failure
    ''' happens before the data source is set, mDTVInitialized stays False and the next enter
    ''' retries. mInitializing is put back, so later selections are still written.
    ''' </summary>
    Sub InitializeDTV()
        Dim lInit As Boolean = mInitializing
        Try
            ' The label fills the whole control while the load runs.
            lblLoading.Visible = True
            InitializeDTV(CType(Me.Tag, WADcParameterInstance))
            mDTVInitialized = True
            lblLoading.Visible = False
        Catch ex As Exception
            Log.Trace.Exception(ex, Nothing)
            mInitializing = lInit
            lblLoading.Visible = False
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the seed list with the list from WADF4HelpProvider.getDtv, reselects the
    ''' parameter's value, and commits it through PerformRecordChange. Volatile parameters reload on
    ''' every call; others reload only while mDTVInitialized is False.
    ''' </summary>
    Sub InitializeDTV(ByVal iValue As WADcParameterInstance)
        If Not (mPSParameter Is Nothing) Then
            If mPSParameter.MDParam.isVolatile Then
                mDTVInitialized = False
            End If
        End If
        If Not mDTVInitialized Then

            Dim lOldInit As Boolean = mInitializing
            mInitializing = True
            Dim msDtv As WADKeyValueSet = WADF4HelpProvider.getDtv(iValue)
            mInitializing = lOldInit
            Dim lOldInitFill As Boolean = mInitializing

            mInitializing = True
            SetDataSource(msDtv, False)
            mDTVInitialized = True
            ' Same style rule as the Node setter, but an empty loaded list also allows typing, so
            ' a value can still be entered.
            If (mPSParameter.MDParam.F4TYPE <> "LI") AndAlso (PubSettings.AppSettings.ExpertMode) Then
                Me.DropDownStyle = ComboBoxStyle.DropDown
            Else
                If Me.isUnavailableResultSet Or msDtv.Count = 0 Then
                    Me.DropDownStyle = ComboBoxStyle.DropDown
                Else
                    Me.DropDownStyle = ComboBoxStyle.DropDownList
                End If
            End If
            EndUpdate()
            ' SetValueFromNode raises mInitializing itself, so restoring the key records nothing;
            ' the explicit PerformRecordChange below does the write instead, still subject to
            ' CommitMode.
            SetValueFromNode(iValue)
            mInitializing = lOldInitFill
            Me.Text = iValue.Value
            PerformRecordChange()
        End If
    End Sub
    Public ReadOnly Property KeyText() As String
        Get
            Return Me.Key
        End Get
    End Property
    ''' <summary>
    ''' Shadows the base Text so that %NV% passes through. Setting %NV% only flags the control as
    ''' indeterminate without touching the display, and reading returns %NV% while flagged. Other
    ''' values are set with mInitializing raised, so they are not recorded. Calls through a
    ''' base-class reference bypass this property.
    ''' </summary>
    Public Shadows Property Text() As String
        Get
            If (oIndetermined) Then
                Return "%NV%"
            Else
                Return MyBase.Text
            End If
        End Get
        Set(ByVal value As String)
            If (value = "%NV%") Then
                oIndetermined = True
            Else
                Dim lOldInit As Boolean = mInitializing
                mInitializing = True
                MyBase.Text = value
                mInitializing = lOldInit
            End If
        End Set
    End Property
    ''' <summary>
    ''' Builds the control for parameter ips and adds it to ictl when one is given.
    ''' </summary>
    Sub New(ByVal ips As WADcParameterInstance, ByVal ictl As Control)
        MyBase.New()
        InitializeLoadingLabel()
        mInitializing = True
        [Anchor] = AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Left
        Me.DropDownStyle = ComboBoxStyle.DropDownList
        [Font] = New System.Drawing.Font(GlobalConst.Fonts.EnhancedFontFamily, 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(177, Byte))
        BackColor = Color.Turquoise
        Location = New System.Drawing.Point(-2, -3)
        ' Adding the tree position keeps names distinct when the same parameter appears at several
        ' positions.
        Name = "ctlTSDDComboBox" + ips.ParamName + "_" + ips.getUniqueTreePosition
        Size = New System.Drawing.Size(109, 20)
        TabIndex = 9
        If Not ictl Is Nothing Then
            ictl.Controls.Add(Me)
        End If
        OrgKey = ips.Value
            mPSParameter = ips
            ' In ValuesOnly mode, PerformRecordChange writes %NV% as the text instead of the shown
            ' value.
            If (ips.MDParam.TextDisplayStyle = WADcMDParam.EnumTextDisplayStyle.automatic) Then
                Me.DDKeyValueMode = BExBCTwoColumnDropDown.EnumDDKeyValueMode.ValuesOnly
            Else
                Me.DDKeyValueMode = BExBCTwoColumnDropDown.EnumDDKeyValueMode.KeysAndValues
            End If
      Me.Node = ips
      ' OrgKey is taken again afterwards because the Node setter may rewrite ips.Value. For
      ' example, %NV% on a mandatory parameter becomes %NM% and gets the mandatory colors here. No
      ' warning color appears yet, because IsKey accepts every key before the full list loads.
      SetColorByValueInitial(ips.Value)
      mInitializing = False
      mPSParameter = ips
      OrgKey = ips.Value
  End Sub
  ''' <summary>
  ''' Accepts any key before the full list is loaded or when the list is empty, so the warning color
  ''' marks only a key missing from a non-empty loaded list.
  ''' </summary>
  Private Function IsKey(ByVal iKey As String) As Boolean
      If Not mDTVInitialized Then
            Return True
      End If
      If DataSource.Count = 0 Then Return True
      For Each lDTOEntry As IBExCBItemKeyText In DataSource
         If lDTOEntry.getKey() = iKey Then
            Return True
         End If
      Next
      Return False
  End Function
  ''' <summary>
  ''' SetValue then applies the colors for the new key and focuses the control.
  ''' </summary>
  Private Sub SetInitialValue(ByVal iKey As String, ByVal iText As String)
    SetKeyValue(iKey, iText)
    SetValue()
  End Sub

  ''' <summary>
  ''' Setting True outside initialization also selects the %NV% item; setting False only clears the
  ''' flag.
  ''' </summary>
  Public Property Indetermined() As Boolean
    Get
      Return oIndetermined
    End Get
    Set(ByVal value As Boolean)
      oIndetermined = value
      If Not mInitializing Then
        If oIndetermined Then
          SetDefaultItem()
        End If
      End If
    End Set
  End Property
  Private ReadOnly Property IsArtificial As Boolean
    Get
      Dim lItm As Object = GetCurrentDataRow()
      If (TypeOf (lItm) Is WADKeyValue) AndAlso CType(lItm, WADKeyValue).mArtificial Then
        Return True
      End If
      Return False
    End Get
  End Property

  Private Function GetCurrentDataRow() As IBExCBItemKeyText
    Dim k As String = Me.Key
    If DataSource Is Nothing Then
        Return Nothing
    End If
    Return BExHistoryEnabledSet.IListGetKeyEntry(DataSource, k)
  End Function

  Private Sub SetColorByValue()
    oIndetermined = (KeyText = "%NV%" OrElse KeyText = "%NM%")
    If oIndetermined Then
      If ChangeBCFont Then
        If KeyText = "%NM%" Then
          BackColor = WADPropertyGridColors.cBGColorMandatory
          [Font] = WADPropertyGridColors.cFontMandatory
          ForeColor = WADPropertyGridColors.cFGColorMandatory
        Else
          BackColor = WADPropertyGridColors.cBGColorNotSet
          [Font] = WADPropertyGridColors.cFontNotSet
          ForeColor = WADPropertyGridColors.cFGColorNotSet
        End If
      End If
    Else
      If ChangeBCFont Then
        If OrgKey <> KeyText Then
          BackColor = WADPropertyGridColors.cBGColorDifferent
          ForeColor = WADPropertyGridColors.cFGColorDifferent
          [Font] = WADPropertyGridColors.cFontDifferent
        Else
          BackColor = WADPropertyGridColors.cBGColorSame
          ForeColor = WADPropertyGridColors.cFGColorSame
          [Font] = WADPropertyGridColors.cFontSame
        End If
      End If
      If Not IsKey(KeyText) Then
        ForeColor = WADPropertyGridColors.cFGColorWarning
      End If
    End If
  End Sub
  ''' <summary>
  ''' Coloring at construction time. It never uses the "different" colors, because OrgKey equals the
  ''' passed value at this point.
  ''' </summary>
  Private Sub SetColorByValueInitial(ByVal iValue As String)
    oIndetermined = (iValue = "%NV%" OrElse iValue = "%NM%")
    If oIndetermined Then
      If ChangeBCFont Then
        If iValue = "%NM%" Then
          BackColor = WADPropertyGridColors.cBGColorMandatory
          [Font] = WADPropertyGridColors.cFontMandatory
          ForeColor = WADPropertyGridColors.cFGColorMandatory
        Else
          BackColor = WADPropertyGridColors.cBGColorNotSet
          [Font] = WADPropertyGridColors.cFontNotSet
          ForeColor = WADPropertyGridColors.cFGColorNotSet
        End If
      End If
    Else
      If ChangeBCFont Then
        BackColor = WADPropertyGridColors.cBGColorSame
        ForeColor = WADPropertyGridColors.cFGColorSame
        [Font] = WADPropertyGridColors.cFontSame
      End If
      If Not IsKey(iValue) Then
        ForeColor = WADPropertyGridColors.cFGColorWarning
      End If
    End If
  End Sub

  ''' <summary>
  ''' Recomputes the indeterminate flag from the current key and applies the colors. When
  ''' ChangeBCFont is set, a marker key is reselected through the base SetKey with mInitializing
  ''' raised, so nothing is recorded. It ends by giving the control focus.
  ''' </summary>
  Private Sub SetValue()

    oIndetermined = (KeyText = "%NV%" OrElse KeyText = "%NM%")
    If oIndetermined Then
      If ChangeBCFont Then
        If KeyText = "%NM%" Then
          BackColor = WADPropertyGridColors.cBGColorMandatory
          [Font] = WADPropertyGridColors.cFontMandatory
          ForeColor = WADPropertyGridColors.cFGColorMandatory
          Dim lOldInit As Boolean = mInitializing
          mInitializing = True
          MyBase.SetKey("%NM%")
          mInitializing = lOldInit
        Else
          BackColor = WADPropertyGridColors.cBGColorNotSet
          [Font] = WADPropertyGridColors.cFontNotSet
          ForeColor = WADPropertyGridColors.cFGColorNotSet
          Dim lOldInit As Boolean = mInitializing
          mInitializing = True
          MyBase.SetKey("%NV%")
          mInitializing = lOldInit
        End If
      End If
    Else
      If ChangeBCFont Then
        ' For example, OrgKey A with current key B gets the "different" colors; key A gets the
        ' "same" colors.
        If OrgKey <> KeyText Then
          BackColor = WADPropertyGridColors.cBGColorDifferent
          ForeColor = WADPropertyGridColors.cFGColorDifferent
          [Font] = WADPropertyGridColors.cFontDifferent
        Else
          BackColor = WADPropertyGridColors.cBGColorSame
          ForeColor = WADPropertyGridColors.cFGColorSame
          [Font] = WADPropertyGridColors.cFontSame
        End If
      End If
      If Not IsKey(KeyText) Then
        ForeColor = WADPropertyGridColors.cFGColorWarning
      End If
    End If
    Focus()
  End Sub
  ''' <summary>
  ''' Toggles between the %NV% state and OrgText, then passes the resulting text and flag to
  ''' PSParameterSet.SetTagNode. It does not call PerformRecordChange itself.
  ''' </summary>
  Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
    If oIndetermined Then
      oIndetermined = False
      Text = OrgText
      Log.Push("439 Setting Text to " + OrgText)
    Else
      oIndetermined = True
      SetDefaultItem()
    End If
    SetValue()
    PSParameterSet.SetTagNode(Me, Text, oIndetermined)
  End Sub

  ''' <summary>
  ''' Selects the %NV% entry and clears the text selection with mInitializing raised, so the handler
  ''' records nothing. It does nothing without a data source, and exceptions from the base calls go
  ''' to the debug log and are swallowed.
  ''' </summary>
  Private Sub SetDefaultItem()
    If Not me.DataSource is Nothing Then
      Dim lOldInit As Boolean = mInitializing
      mInitializing = True
      BeginUpdate()
        Try
            MyBase.SetKey("%NV%")
            MyBase.Select(0, 0)
        Catch ex As Exception
             Log.Debug.Fail("WHY" + ex.Message + ex.StackTrace, "")
        End Try
        EndUpdate()
        mInitializing = lOldInit
    End If
  End Sub
  ''' <summary>
  ''' Only user-driven changes pass this guard, which also skips while oDataSourceSetByMe is set.
  ''' Before the full list loads, the indeterminate flag is left unchanged. Any key differing from
  ''' OrgKey is recolored and passed to RecordChange.
  ''' </summary>
  Protected Sub On_TextChanged(ByVal es As Object, ByVal e As EventArgs) Handles MyBase.SelectedKeyChanged
    If Not oDataSourceSetByMe AndAlso Not mInitializing Then
      If (mDTVInitialized) Then
        If Me.Key = "%NV%" Then
          oIndetermined = True
          SetDefaultItem()
        Else
          oIndetermined = False
        End If
      End If
      If KeyText <> OrgKey Then
        SetValue()
        RecordChange()
      End If
    End If
  End Sub
  ''' <summary>
  ''' PriorUpdate and PostUpdate bracket each write in PerformRecordChange, and both receive the
  ''' control and its Tag.
  ''' </summary>
  Public Event PriorUpdate(ByVal e As Object, ByVal eTag as Object)
  Public Event PostUpdate(ByVal e As Object, ByVal eTag as Object)
  ''' <summary>
  ''' Write path for user changes. It is skipped when the key equals OrgKey, and in ExplicitCommit
  ''' mode the pending key waits for CommitValue.
  ''' </summary>
  Public Sub RecordChange()
        If KeyText = orgkey Then Exit Sub
        If CommitMode = EnumCommitMode.ExplicitCommit Then Exit Sub
        PerformRecordChange()
    End Sub
    ''' <summary>
    ''' Writes the key to the parameter, together with the shown value as text unless the mode is
    ''' ValuesOnly. PostUpdate is raised and OrgKey updated even when CommitMode is not Automatic
    ''' and nothing was written.
    ''' </summary>
    Public Sub PerformRecordChange()
        If mPerformingChange Then Exit Sub
        mPerformingChange = True
        RaiseEvent PriorUpdate(Me, Tag)
        oIndetermined = (KeyText = "%NV%")
        If CommitMode = EnumCommitMode.Automatic Then
            If Me.DDKeyValueMode <> BExBCTwoColumnDropDown.EnumDDKeyValueMode.ValuesOnly Then
                mPSParameter.setValue(KeyText, MyBase.ValueText)
            Else
                mPSParameter.setValue(KeyText, "%NV%")
            End If
        End If
        RaiseEvent PostUpdate(Me, Tag)
        OrgKey = KeyText
        mPerformingChange = False
    End Sub
    ''' <summary>
    ''' Forces a reload from WADF4HelpProvider and does nothing on a disposed or disposing control.
    ''' The list is cleared with mInitializing raised, so the resulting selection change is not
    ''' written.
    ''' </summary>
    Sub RefreshDTS()
        If (me.IsDisposed) Then 
            Exit Sub
        End If
        If (me.Disposing) Then
            Exit Sub
        End If
        mDTVInitialized = False
        Dim lOldInit As Boolean = mInitializing
        mInitializing = True
        DataSource = Nothing
        mInitializing = lOldInit
        InitializeDTV(CType(Me.Tag, WADcParameterInstance))
    End Sub
    ''' <summary>
    ''' Tag holds either a WADcParameterInstance or an XmlElement whose value and text attributes
    ''' are used.
    ''' </summary>
    Sub SetValueFromNodeAgain()
        If TypeOf (Me.Tag) Is WADcParameterInstance Then
            SetValueFromNode(CType(Me.Tag, WADcParameterInstance))
        Else
            SetValueFromNode(CType(Me.Tag, System.Xml.XmlElement))
        End If
    End Sub
    Private Sub SetValueFromNode(ByVal iNode As System.Xml.XmlElement)
        Dim lOldInit As Boolean = mInitializing
        mInitializing = True
            If iNode.GetAttribute("value") = "%NV%" Then
                SetDefaultItem()
            Else
                SetInitialValue(iNode.GetAttribute("value"), iNode.GetAttribute("text"))
            End If
        mInitializing = lOldInit
    End Sub
    ''' <summary>
    ''' A parameter that is not set selects the %NV% item; otherwise its key and text are applied
    ''' through SetInitialValue.
    ''' </summary>
    Private Sub SetValueFromNode(ByVal iNode As WADcParameterInstance)
        Dim lOldInit As Boolean = mInitializing
        mInitializing = True
        If iNode.IsNotSet Then
            SetDefaultItem()
        Else
            SetInitialValue(iNode.Value, iNode.ValueText(False))
        End If
        mInitializing = lOldInit
    End Sub
    ''' <summary>
    ''' Builds the one-row seed list so the current value can be shown without a fetch, and may
    ''' rewrite iNode.Value. ?? becomes %NV%, and %NV% on a mandatory parameter, or %NM%, becomes
    ''' %NM% with the fixed mandatory text. For an LI parameter with a value but empty text, a row
    ''' found by WADF4HelpProvider.GetValueRow is used instead.
    ''' </summary>
    Private Function GetDefaultTrivialDTV(iNode As WADcParameterInstance) As WADKeyValueSet

        Dim lDTV As New WADKeyValueSet("dummy")
        smCnt += 1
        ' The counter can reach at most Int64.MaxValue - 4 before it restarts at Int64.MinValue +
        ' 1, so the increment above never overflows.
        If smCnt > Int64.MaxValue - 5 Then
            smCnt = Int64.MinValue + 1
        End If
        ' A fresh GUID is the row's third argument, used when no LI value row replaces the row.
        Dim lNewKey As String = com.sap.bi.et.common.BExGUID.GetGuid25()
        Dim lValue As String = iNode.ValueText(False)
        Dim lDescr As String = iNode.ValueDescription(False)
        If (iNode.hasValue AndAlso iNode.Value = "??") Then
            iNode.Value = "%NV%"
            lValue = GlobalConst.cNOVALUEFixText
            lDescr = GlobalConst.cNOVALUEFixText
        End If
        If (iNode.hasValue) Then
            If (iNode.Value = "%NV%" AndAlso iNode.MDParam.MANDATORY) OrElse iNode.Value = "%NM%" Then
                iNode.Value = "%NM%"
                lValue = GlobalConst.cMANDATORYFixText
                lDescr = GlobalConst.cMANDATORYFixText
            End If
        End If
        If (lValue = String.Empty AndAlso iNode.hasValue AndAlso iNode.Value <> "%NV%") Then
            If (iNode.MDParam.F4TYPE = "LI") Then
                Dim lVR As WADKeyValue = WADF4HelpProvider.GetValueRow(iNode)
                If Not lVR Is Nothing Then
                    lVR = lDTV.Add(smCnt, 1, "dummy", lVR.KeyValue, lVR.Text, "", True, Date.Now(), lVR.mF4Type, lVR.mArtificial)
                    lDTV.EndInit()
                    Return lDTV
                End If

            End If
        End If
        lDTV.Add(smCnt, 1, lNewKey, iNode.Value, lValue, lDescr, True, Date.Now(), "", True)
        lDTV.EndInit()
        Return lDTV
    End Function
    ''' <summary>
    ''' One shortcut toggles technical-name display for the whole application and repaints. The
    ''' expert-mode shortcut only recomputes the style: non-LI parameters become typeable regardless
    ''' of the expert setting, while LI parameters become typeable only when the result is
    ''' unavailable.
    ''' </summary>
    Private Sub WADctlTSDDComboBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If GlobalConst.KeyShortCuts.cToggleDisplayMode.isKey(e) Then
            PubSettings.AppSettings.ToggleTechNameMode()
            e.Handled = True
            Me.Refresh()

        End If
        If GlobalConst.KeyShortCuts.cToggleExpertMode.isKey(e) Then
            e.Handled = True
            If (mPSParameter.MDParam.F4TYPE <> "LI") Then
                Me.DropDownStyle = ComboBoxStyle.DropDown
            Else
                If Me.isUnavailableResultSet Then
                    Me.DropDownStyle = ComboBoxStyle.DropDown
                Else
                    Me.DropDownStyle = ComboBoxStyle.DropDownList
                End If
            End If
            Me.Invalidate()
        End If
    End Sub
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
    End Sub
    ''' <summary>
    ''' Applies the same expert-mode logic to the base TCKeyDown event, then refreshes the
    ''' accessible name from the selected item, using DisplayText for WADKeyValue items and the
    ''' string itself otherwise.
    ''' </summary>
    Protected Overloads Sub OnTCKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.TCKeyDown
        If GlobalConst.KeyShortCuts.cToggleExpertMode.isKey(e) Then
            e.Handled = True
            If (mPSParameter.MDParam.F4TYPE <> "LI") Then
                Me.DropDownStyle = ComboBoxStyle.DropDown
            Else
                If Me.isUnavailableResultSet Then
                    Me.DropDownStyle = ComboBoxStyle.DropDown
                Else
                    Me.DropDownStyle = ComboBoxStyle.DropDownList
                End If
            End If
            Me.Invalidate()
        End If

        Dim itm As Object = Me.MySelectedItem
        If TypeOf (itm) Is WADKeyValue Then
            Me.AccessibleNameLocal = Me.AccessibleNameBeginning + " " + CType(itm, WADKeyValue).DisplayText
        ElseIf TypeOf (itm) Is String Then
            Me.AccessibleNameLocal = Me.AccessibleNameBeginning + " " + CStr(itm)
        End If

    End Sub

    ''' <summary>
    ''' Overlay shown while InitializeDTV runs.
    ''' </summary>
    Friend WithEvents lblLoading As Label

#Region " Loading... Label "

    ''' <summary>
    ''' Creates the overlay docked to fill the control, hidden until a load starts, and moves it to
    ''' child index 0 so it is drawn above the other child controls.
    ''' </summary>
    Private Sub InitializeLoadingLabel()
        Me.lblLoading = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblLoading
        '
        Me.lblLoading.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.lblLoading.BackColor = System.Drawing.SystemColors.Window
        Me.lblLoading.Location = New System.Drawing.Point(0, 0)
        Me.lblLoading.Name = "lblLoading"
        Me.lblLoading.Size = Me.Size
        Me.lblLoading.TabIndex = 1
        Me.lblLoading.Text = "Loading..."
        Me.lblLoading.Visible = False
        Me.lblLoading.Dock = DockStyle.Fill
        Me.Controls.Add(Me.lblLoading)
        Me.Controls.SetChildIndex(Me.lblLoading, 0)
        Me.ResumeLayout(False)

    End Sub

#End Region


End Class
