' Declares the Connectors.Help namespace with one class that has no members.
Namespace Connectors.Help
    Public Class ExceptionHandler

    End Class
End Namespace
