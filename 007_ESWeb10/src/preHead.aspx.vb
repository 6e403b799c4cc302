Option Strict Off
Option Explicit On
Imports ESCore.ESUtility
Imports ESCore
Imports ESMail
Imports ESCommon

''' <summary>
''' Page class with no members of its own beyond ESBasePage.
''' </summary>
Public Class preHead
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

End Class
