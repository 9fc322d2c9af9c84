Option Strict On
Option Explicit On


Partial Public Class DownloadImage
End Class
