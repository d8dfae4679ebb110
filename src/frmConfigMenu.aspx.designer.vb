Option Strict On
Option Explicit On


Partial Public Class frmConfigMenu
End Class
