Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Drawing.Imaging
Imports System.Xml
Imports ESCore
Imports System.Math

Partial Public Class getTreeProp
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState
    Private moXml As New XmlDocument
    Private moRoot As XmlElement
    Private msUrl As String
    Private miTid As Integer

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim h_out As New Hashtable
        Dim menuState As CESEnum_wiState
        Dim sMenuId As String
        Dim nTid As Long
        Dim Name As String
        Dim sUrl As String
        Dim sText As String
        Dim sXhTxt As String = "{isOk:false,errNum:-2,errMsg:'error'}"
        Dim i As Integer
        Dim bHasgrp As Boolean

        If Me.Session("conn") Is Nothing Then
            errWindow.ResponseErr(Me, -120, mRm.GetString("S00272"))
            Exit Sub
        End If

        ' A missing or blank tid becomes 0; otherwise the trimmed value must convert with CInt.
        miTid = CInt(If(If(Me.Request.Item("tid"), "").Trim = "", 0, CInt(Me.Request.Item("tid").Trim)))
        Dim _esMenu As ESCore.ESMenu
        _esMenu = New ESCore.ESMenu
        _esMenu.conn(thisConn.m_state)

        If Not _esMenu.GetWiTree(thisConn.m_state.userId, CESEnum_wiState.esWiState_OnTaskDrive, Nothing, thisConn.m_login.agentId, miTid) Then
            errWindow.ResponseErr(Me, _esMenu.errNumber, _esMenu.errDescription)
        End If

        For i = 1 To _esMenu.Count
            With _esMenu.item(i)
                menuState = CType(CInt(.menu), CESEnum_wiState)
                Dim sRepref As String
                ' Ids are read as "menuId/tid" followed by a "-" suffix. The part before the first
                ' "-" is split on "/" into the repref and the numeric tid used in the URL.
                sRepref = Split(.Id, "-")(0)
                sMenuId = (Split(sRepref, "/"))(0)
                nTid = CLng((Split(sRepref, "/"))(1))
                Name = .Name
                bHasgrp = CBool(.hasGrp)
                Dim sLoginName As String = Name & " (" & .menuPath & ")"
                ' Each matching entry overwrites the previous one, so the last match in tree order
                ' is reported.
                If menuState = CESEnum_wiState.esWiSate_notOnLine Then
                    sText = sLoginName
                    sUrl = "../main/todolist.aspx?tid1=" & nTid & "&repref=" & sMenuId

                End If
            End With
        Next
        _esMenu = Nothing

        ' Both are still Nothing when no entry matched, and Nothing compares equal to an empty
        ' string here.
        If sText = "" And sUrl = "" Then
            sText = "empty"
            sUrl = "empty"
        End If

        'hashTable for json
        h_out.Add("isOk", True)
        h_out.Add("text", sText)
        h_out.Add("url", sUrl)

        'change hashtable to json
        sXhTxt = publicCls.toJson(h_out, False)

        Me.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
        Me.Response.Write(sXhTxt)
        Me.Response.Flush()
        Response.Close()
    End Sub

End Class
