Option Strict On
Option Explicit On

Partial Class top1
End Class
