' Stand-in for the host program (the designer): its value help for parameters
' (com.sap.bi.et.wad.WADServices.WADF4HelpProvider, WADKeyValueSet, WADKeyValue). The values
' come from the parameter's <bi:value key= text= description=/> children (see ParameterModel.vb).

Imports System.Xml
Imports com.sap.bi.et.common.BExControls.BExBCTwoColumnDD
Imports com.sap.bi.et.wad.wadconst

Namespace com.sap.bi.et.wad.WADServices

    ''' <summary>One row of a value help.</summary>
    Public Class WADKeyValue
        Implements IBExCBItemKeyText

        Public KeyValue As String
        Public Text As String
        Public DisplayText As String
        Public mF4Type As String
        ''' <summary>Not from the value help (made up from the parameter's own value).</summary>
        Public mArtificial As Boolean

        Public Function getKey() As String Implements IBExCBItemKeyText.getKey
            Return KeyValue
        End Function

        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    ''' <summary>A value help: a list of WADKeyValue.</summary>
    Public Class WADKeyValueSet
        Inherits ArrayList

        ''' <summary>0 = found; bit 64 = no value help for this parameter.</summary>
        Public ResultSubrc As Integer
        Public ResultMessages As String = ""
        ''' <summary>Rows show "key - text" instead of the text alone.</summary>
        Friend ReadOnly mShowKeys As Boolean

        Public Sub New(ByVal iName As String, Optional ByVal iShowKeys As Boolean = False)
            mShowKeys = iShowKeys
        End Sub

        ''' <summary>Adds a row and returns it. The counter, kind, id, description, flag and date
        ''' arguments of the host's value help are not needed here.</summary>
        Public Overloads Function Add(ByVal iCounter As Long, ByVal iKind As Integer, ByVal iId As String, ByVal iKey As String,
                                      ByVal iText As String, ByVal iDescription As String, ByVal iFlag As Boolean, ByVal iDate As Date,
                                      ByVal iF4Type As String, ByVal iArtificial As Boolean) As WADKeyValue
            Dim lRow As New WADKeyValue()
            lRow.KeyValue = iKey
            lRow.Text = iText
            lRow.mF4Type = iF4Type
            lRow.mArtificial = iArtificial
            If String.IsNullOrEmpty(iText) Then
                lRow.DisplayText = iKey
            ElseIf mShowKeys Then
                lRow.DisplayText = iKey & " - " & iText
            Else
                lRow.DisplayText = iText
            End If
            MyBase.Add(lRow)
            Return lRow
        End Function

        ''' <summary>Nothing to finish: rows are complete when added.</summary>
        Public Sub EndInit()
        End Sub

        ''' <summary>The row of a list with the given key, or Nothing.</summary>
        Public Shared Function GetValueKey(ByVal iList As IList, ByVal iKey As String) As IBExCBItemKeyText
            If iList Is Nothing Then Return Nothing
            For Each lItem As Object In iList
                If TypeOf lItem Is WADKeyValue AndAlso DirectCast(lItem, WADKeyValue).KeyValue = iKey Then
                    Return DirectCast(lItem, WADKeyValue)
                End If
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>Builds value helps from the parameters' value lists.</summary>
    Public NotInheritable Class WADF4HelpProvider

        ''' <summary>The parameter's value list: first the not-set entry %NV% (text: the
        ''' default's text marked as default), %NM% when mandatory, then one row per
        ''' bi:value. A parameter without bi:value children gets an empty set with ResultSubrc 64.</summary>
        Public Shared Function getDtv(ByVal iParam As WADcParameterInstance) As WADKeyValueSet
            Dim lMD As WADcMDParam = iParam.MDParam
            Dim lSet As New WADKeyValueSet(iParam.ParamName, lMD.isKeyValue)
            Dim lValues As XmlNodeList = iParam.SelectNodes("bi:value", PSParameterSet.cNSMGR)
            If lValues.Count = 0 Then
                lSet.ResultSubrc = 64
                lSet.ResultMessages = "No value list for parameter " & iParam.ParamName
                Return lSet
            End If
            Dim lDefault As XmlElement = iParam.ValueEntry(iParam.PrevValue)
            Dim lDefaultText As String = If(lDefault IsNot Nothing AndAlso lDefault.GetAttribute("text") <> "", lDefault.GetAttribute("text"), iParam.PrevValue)
            lSet.Add(0, 1, iParam.ParamName, "%NV%", GlobalConst.cNoValueText(lDefaultText).Trim(), "", True, Date.Now, lMD.F4TYPE, False)
            If lMD.MANDATORY Then
                lSet.Add(0, 1, iParam.ParamName, "%NM%", GlobalConst.cMANDATORYFixText, "", True, Date.Now, lMD.F4TYPE, False)
            End If
            For Each lValue As XmlElement In lValues
                lSet.Add(0, 1, iParam.ParamName, lValue.GetAttribute("key"), lValue.GetAttribute("text"),
                         lValue.GetAttribute("description"), True, Date.Now, lMD.F4TYPE, False)
            Next
            lSet.EndInit()
            Return lSet
        End Function

        ''' <summary>The value-list row of the parameter's current value, or Nothing.</summary>
        Public Shared Function GetValueRow(ByVal iParam As WADcParameterInstance) As WADKeyValue
            Dim lEntry As XmlElement = iParam.ValueEntry(iParam.Value)
            If lEntry Is Nothing Then Return Nothing
            Dim lSet As New WADKeyValueSet(iParam.ParamName, iParam.MDParam.isKeyValue)
            Return lSet.Add(0, 1, iParam.ParamName, lEntry.GetAttribute("key"), lEntry.GetAttribute("text"),
                            lEntry.GetAttribute("description"), True, Date.Now, iParam.MDParam.F4TYPE, False)
        End Function
    End Class

End Namespace
