''' <summary>
''' Joins the messages of an exception and of its inner-exception chain, one message per line.
''' </summary>
Public Module ExceptionHelper

    Public Function CollectAllMessages(ex As Exception) As String
        Return CollectAllMessages(ex, String.Empty)
    End Function

    Public Function CollectAllMessages(ex As Exception, innerMsgPrefix As String) As String
        Dim result As String
        If ex Is Nothing Then
            result = String.Empty
        Else
            Dim message As String = ex.Message
            ' The recursion passes no prefix, so the prefix appears once, before the whole inner
            ' block: with "> ", the chain A, B, C gives "A", "> B", "C".
            Dim innerMessages As String = CollectAllMessages(ex.InnerException)
            If String.IsNullOrEmpty(innerMessages) Then
                result = message
            Else
                result = String.Format("{0}" & Environment.NewLine & "{1}{2}", message, innerMsgPrefix, innerMessages)
            End If
        End If
        Return result
    End Function

End Module
