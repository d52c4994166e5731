' Stand-in for the host program (the designer): its common services
' (namespaces com.sap.bi.et.common, com.sap.bi.et.common.appl, com.sap.bi.et.common.BExSB) -
' GUIDs, registry-kept settings, helpers, the log (standard error), message boxes and the
' busy state with its cursor.

Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Microsoft.Win32

Namespace com.sap.bi.et.common

    Public Class BExGUID
        Private Const cDigits As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"

        ''' <summary>A new GUID written as 25 base-36 digits (0-9, A-Z), which hold its 128 bits.</summary>
        Public Shared Function GetGuid25() As String
            Dim lBytes() As Byte = Guid.NewGuid().ToByteArray()
            Dim lChars(24) As Char
            ' Divides the 16-byte number by 36 again and again; the remainders are the digits.
            For i As Integer = 24 To 0 Step -1
                Dim lRemainder As Integer = 0
                For j As Integer = 0 To lBytes.Length - 1
                    Dim lCurrent As Integer = lRemainder * 256 + lBytes(j)
                    lBytes(j) = CByte(lCurrent \ 36)
                    lRemainder = lCurrent Mod 36
                Next
                lChars(i) = cDigits(lRemainder)
            Next
            Return New String(lChars)
        End Function
    End Class

    ''' <summary>
    ''' Keeps booleans (such as expansion states) in the current user's registry, under
    ''' HKEY_CURRENT_USER\Software\HostStandIn\(path), one DWORD value (0 or 1) per name.
    ''' </summary>
    Public Class BExRegistryServices
        Private Const cRoot As String = "Software\HostStandIn"

        Public Shared Function RegistryGetBool(ByVal iPath As String, ByVal iName As String, ByVal iDefault As Boolean) As Boolean
            Try
                Using lKey As RegistryKey = Registry.CurrentUser.OpenSubKey(cRoot & "\" & iPath)
                    If lKey Is Nothing Then Return iDefault
                    Dim lValue As Object = lKey.GetValue(iName)
                    If lValue Is Nothing Then Return iDefault
                    Return CInt(lValue) <> 0
                End Using
            Catch ex As Exception
                appl.Log.Debug.Exception(ex, iPath & "\" & iName)
                Return iDefault
            End Try
        End Function

        Public Shared Sub RegistrySetBool(ByVal iPath As String, ByVal iName As String, ByVal iValue As Boolean)
            Try
                Using lKey As RegistryKey = Registry.CurrentUser.CreateSubKey(cRoot & "\" & iPath)
                    lKey.SetValue(iName, If(iValue, 1, 0), RegistryValueKind.DWord)
                End Using
            Catch ex As Exception
                appl.Log.Debug.Exception(ex, iPath & "\" & iName)
            End Try
        End Sub
    End Class

    Public Class HelperFunctions
        ''' <summary>iTrue when iCondition holds, else iFalse (both are evaluated by the caller).</summary>
        Public Shared Function IIfString(ByVal iCondition As Boolean, ByVal iTrue As String, ByVal iFalse As String) As String
            If iCondition Then Return iTrue
            Return iFalse
        End Function
    End Class

End Namespace

Namespace com.sap.bi.et.common.appl

    ''' <summary>The actions the application can be busy with.</summary>
    Public Enum [Call]
        MoreSelectFromField
    End Enum

    ''' <summary>One channel of the log; every line goes to standard error, prefixed by the channel.</summary>
    Public Class LogChannel
        Private ReadOnly mName As String

        Friend Sub New(ByVal iName As String)
            mName = iName
        End Sub

        ''' <summary>Logs iMessage when iCondition is False.</summary>
        Public Sub Assert(ByVal iCondition As Boolean, ByVal iMessage As String, Optional ByVal iDetail As String = "")
            If Not iCondition Then Write("assertion failed", iMessage, iDetail)
        End Sub

        Public Sub Fail(ByVal iMessage As String, Optional ByVal iDetail As String = "")
            Write("failure", iMessage, iDetail)
        End Sub

        Public Sub Exception(ByVal iException As System.Exception, Optional ByVal iInfo As Object = Nothing)
            Write("exception", If(iException Is Nothing, "(none)", iException.ToString()), If(iInfo Is Nothing, "", iInfo.ToString()))
        End Sub

        Private Sub Write(ByVal iKind As String, ByVal iMessage As String, ByVal iDetail As String)
            Dim lLine As String = "[" & mName & "] " & iKind & ": " & iMessage
            If Not String.IsNullOrEmpty(iDetail) Then lLine &= " | " & iDetail
            Console.Error.WriteLine(lLine)
        End Sub
    End Class

    Public Class Log
        Public Shared ReadOnly Debug As New LogChannel("Debug")
        Public Shared ReadOnly Trace As New LogChannel("Trace")

        ''' <summary>Writes one line to the log (standard error).</summary>
        Public Shared Sub Push(ByVal iLine As String)
            Console.Error.WriteLine("[Log] " & iLine)
        End Sub
    End Class

    Public Class Message
        ''' <summary>
        ''' Shows a message box with the buttons and icon iStyle names and iTitle as caption (none
        ''' when Nothing), and returns the button pressed. The text also goes to the log.
        ''' </summary>
        Public Shared Function MsgBox(ByVal iText As String, ByVal iStyle As Microsoft.VisualBasic.MsgBoxStyle, ByVal iTitle As Object) As Microsoft.VisualBasic.MsgBoxResult
            Log.Push("Message: " & iText)
            ' MsgBoxStyle uses the same numbers as MessageBoxButtons (low 3 bits) and
            ' MessageBoxIcon (&H10-&H40); the results share their numbers too.
            Dim lButtons As MessageBoxButtons = CType(iStyle And &H7, MessageBoxButtons)
            Dim lIcon As MessageBoxIcon = CType(iStyle And &H70, MessageBoxIcon)
            Dim lTitle As String = If(iTitle Is Nothing, "", iTitle.ToString())
            Return CType(MessageBox.Show(iText, lTitle, lButtons, lIcon), Microsoft.VisualBasic.MsgBoxResult)
        End Function
    End Class

    ''' <summary>The application's busy state: one action at a time, shown by the wait cursor.</summary>
    Public Class State
        Private Shared mBusy As Boolean
        Private Shared mCall As [Call]
        Private Shared mText As String
        Private Shared mControl As Control
        Private Shared mControlCursor As Cursor

        ''' <summary>True while an action is running; with iInform the log says which one.</summary>
        Public Shared Function isBlocked(ByVal iInform As Boolean) As Boolean
            If mBusy AndAlso iInform Then Log.Push("Blocked: busy with " & mCall.ToString() & " (" & mText & ")")
            Return mBusy
        End Function

        ''' <summary>Marks the application busy with iCall, started from iControl (labelled iText).</summary>
        Public Shared Sub Busy(ByVal iCall As [Call], ByVal iText As String, ByVal iControl As Control)
            mBusy = True
            mCall = iCall
            mText = iText
            mControl = iControl
            If iControl IsNot Nothing Then
                mControlCursor = iControl.Cursor
                iControl.Cursor = Cursors.WaitCursor
            End If
            Cursor.Current = Cursors.WaitCursor
        End Sub

        Public Shared Sub Free()
            If mControl IsNot Nothing AndAlso Not mControl.IsDisposed Then mControl.Cursor = mControlCursor
            mControl = Nothing
            mControlCursor = Nothing
            mBusy = False
            Cursor.Current = Cursors.Default
        End Sub
    End Class

End Namespace

Namespace com.sap.bi.et.common.BExSB

    ''' <summary>Busy indication: the wait cursor shows while any owner is busy.</summary>
    Public Class BExSBMgr
        Private Shared ReadOnly mBusyOwners As New Dictionary(Of String, Integer)

        Public Shared Sub StartBusy(ByVal iOwner As String)
            Dim lOwner As String = If(iOwner, "")
            Dim lCount As Integer = 0
            mBusyOwners.TryGetValue(lOwner, lCount)
            mBusyOwners(lOwner) = lCount + 1
            Cursor.Current = Cursors.WaitCursor
        End Sub

        Public Shared Sub StopBusy(ByVal iOwner As String)
            Dim lOwner As String = If(iOwner, "")
            Dim lCount As Integer = 0
            If mBusyOwners.TryGetValue(lOwner, lCount) Then
                If lCount <= 1 Then mBusyOwners.Remove(lOwner) Else mBusyOwners(lOwner) = lCount - 1
            End If
            If mBusyOwners.Count = 0 Then Cursor.Current = Cursors.Default
        End Sub
    End Class

    Public Class BExTrace
        ''' <summary>The application's name in traces and busy indications.</summary>
        Public Shared ReadOnly APPPrefix As String = "WAD"
    End Class

End Namespace
