Option Strict On
Option Explicit On

Namespace Prototype
Partial Public Class editProfile
End Class
End Namespace
