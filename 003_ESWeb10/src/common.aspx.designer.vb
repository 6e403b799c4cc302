Option Strict On
Option Explicit On

Partial Public Class common

   
End Class
