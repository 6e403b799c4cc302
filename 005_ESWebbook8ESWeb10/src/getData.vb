' Defines two serializable structures: BookData holds byte arrays for template XML, lock area and
' print properties plus input variables, values and book properties, while connInfo holds login,
' accounting and workflow flags with server state and connection.
Imports System.Collections
Imports dhRichClient3
<Serializable()> Public Structure BookData
    Dim TpXml() As Byte, LockArea() As Byte
    Dim InputVars As String
    Dim ArrV As ArrayList
    Dim printProp() As Byte
    Dim thisBook As BookProp
End Structure

<Serializable()> Public Structure connInfo
    Dim UserLoginName As String
    Dim connCount As Integer
    Dim addLogOnLogout As Boolean
    Dim AcctDay As Integer
    Dim HasWorkFlow As Boolean
    Dim workByReplacer As Boolean
    Dim replacerId As Long
    Dim replacerName As String
    <CLSCompliant(False)> Dim m_state As ESCommon.CESType_ConnState
    <CLSCompliant(False)> Dim m_login As ESCommon.CESType_LoginState
    <CLSCompliant(False)> Dim conn As dhRichClient3.cConnection
End Structure
