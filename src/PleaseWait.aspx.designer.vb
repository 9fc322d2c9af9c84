Option Strict On
Option Explicit On

Partial Public Class PleaseWait
End Class
