' Stand-in for the host program (the designer): its value-help (F4) services
' (namespace com.sap.bi.et.common.F4Service). The one service it knows, "F4:PARAM", shows the
' values of a parameter's value help in a small modal list and writes the chosen one into the
' parameter.

Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports com.sap.bi.et.wad.WADServices

Namespace com.sap.bi.et.common.F4Service

    Public NotInheritable Class IF_F4StandardInterfaces
        Private Sub New()
        End Sub

        ''' <summary>A value help shown as a dialog; Invoke returns the value taken, or Nothing.</summary>
        Public Interface F4DialogReturnValuesService
            Function Invoke(ByVal iArgs As Object(), ByVal iOwner As IWin32Window) As Object
        End Interface
    End Class

    Public Class F4DefaultServiceProvider
        Public Shared ReadOnly DefInstance As New F4DefaultServiceProvider

        ''' <summary>
        ''' The value help named iName ("F4:PARAM": the values of a parameter), or Nothing for a
        ''' name the stand-in does not know. iContext is passed on to the service.
        ''' </summary>
        Public Function ObtainF4Service(ByVal iName As String, ByVal iContext As Object) As Object
            If String.Equals(iName, "F4:PARAM", StringComparison.OrdinalIgnoreCase) Then
                Return New ParameterValueHelp(iContext)
            End If
            appl.Log.Push("No value help named " & iName)
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' "F4:PARAM". Invoke takes the parameter (WADcParameterInstance) as iArgs(1), lists the
    ''' values WADF4HelpProvider.getDtv gives for it, and on OK writes the chosen key into the
    ''' parameter and returns it; Nothing on cancel.
    ''' </summary>
    Friend Class ParameterValueHelp
        Implements IF_F4StandardInterfaces.F4DialogReturnValuesService

        Private ReadOnly mContext As Object

        Friend Sub New(ByVal iContext As Object)
            mContext = iContext
        End Sub

        Public Function Invoke(ByVal iArgs As Object(), ByVal iOwner As IWin32Window) As Object Implements IF_F4StandardInterfaces.F4DialogReturnValuesService.Invoke
            Dim lParam As WADcParameterInstance = Nothing
            If iArgs IsNot Nothing AndAlso iArgs.Length > 1 Then lParam = TryCast(iArgs(1), WADcParameterInstance)
            If lParam Is Nothing Then
                appl.Log.Debug.Fail("F4:PARAM needs the parameter as second argument", If(mContext Is Nothing, "", mContext.ToString()))
                Return Nothing
            End If

            Dim lKeys As New List(Of String)
            Dim lLines As New List(Of String)
            Dim lValues As IList = WADF4HelpProvider.getDtv(lParam)
            If lValues IsNot Nothing Then
                For Each lItem As Object In lValues
                    Dim lValue As WADKeyValue = TryCast(lItem, WADKeyValue)
                    If lValue Is Nothing Then Continue For
                    Dim lKey As String = If(lValue.KeyValue, "")
                    Dim lText As String = If(lValue.Text, "")
                    lKeys.Add(lKey)
                    ' The value markers (%NV% not set, %NM% mandatory) show their text alone.
                    If lText = "" OrElse lText = lKey Then
                        lLines.Add(lKey)
                    ElseIf lKey = "%NV%" OrElse lKey = "%NM%" Then
                        lLines.Add(lText)
                    Else
                        lLines.Add(lKey & " - " & lText)
                    End If
                Next
            End If
            If lKeys.Count = 0 Then
                appl.Message.MsgBox(wad.wadconst.WADR3Text.WADText("838", "Value Help is not available for this parameter"), MsgBoxStyle.Information, Nothing)
                Return Nothing
            End If

            Using lForm As New Form, lList As New ListBox, lButtons As New FlowLayoutPanel,
                  lOK As New Button, lCancel As New Button
                lForm.Text = lParam.LabelText
                lForm.StartPosition = FormStartPosition.CenterParent
                lForm.ShowInTaskbar = False
                lForm.MinimizeBox = False
                lForm.MaximizeBox = False
                lForm.ClientSize = New System.Drawing.Size(320, 240)
                lOK.Text = wad.wadconst.WADR3Text.cOK
                lOK.DialogResult = DialogResult.OK
                lCancel.Text = wad.wadconst.WADR3Text.cCANCEL
                lCancel.DialogResult = DialogResult.Cancel
                lButtons.FlowDirection = FlowDirection.RightToLeft
                lButtons.Dock = DockStyle.Bottom
                lButtons.Height = lOK.Height + 8
                lButtons.Controls.Add(lCancel)
                lButtons.Controls.Add(lOK)
                lList.Dock = DockStyle.Fill
                lList.IntegralHeight = False
                lList.Items.AddRange(lLines.ToArray())
                lList.SelectedIndex = lKeys.IndexOf(If(lParam.Value, ""))
                AddHandler lList.DoubleClick, Sub(s, e) If lList.SelectedIndex >= 0 Then lForm.DialogResult = DialogResult.OK
                lForm.Controls.Add(lList)
                lForm.Controls.Add(lButtons)
                lForm.AcceptButton = lOK
                lForm.CancelButton = lCancel

                If wad.wadconst.WADDialogStarter.ShowDialog(lForm, iOwner, Nothing, True) = DialogResult.OK AndAlso lList.SelectedIndex >= 0 Then
                    Dim lKey As String = lKeys(lList.SelectedIndex)
                    lParam.setValue(lKey, lKey = "%NV%" OrElse lKey = "%NM%")
                    Return lKey
                End If
            End Using
            Return Nothing
        End Function
    End Class

End Namespace
