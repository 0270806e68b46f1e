' Binds a log4net logger by name. Before each event it copies the caller's values into
' LogicalThreadContext properties keyed by column name, where layouts can read them. SetFields,
' run from the constructor, keeps in table order the columns whose default converts to False.
' SetProperties pairs the values by position with those columns, and LogInternal then logs at the
' level mapped to log4net.
Imports log4net
Imports log4net.Core

Friend NotInheritable Class LogWrapper
    Inherits LogImpl

    Private activeFields As IList(Of ConfigField)

    Public Sub New(name As String, ParamArray fields As ConfigField())
        MyBase.New(DirectCast(LogManager.GetLogger(name), ILoggerWrapper).Logger)
        activeFields = Nothing
        Me.SetFields(fields)
    End Sub

    Private Shared Function ToLog4NetLevel(logLevel As SolmeNo.Level) As log4net.Core.Level
        Dim result As log4net.Core.Level
        Select Case logLevel
            Case SolmeNo.Level.Trace
                result = log4net.Core.Level.Trace
            Case SolmeNo.Level.Debug
                result = log4net.Core.Level.Debug
            Case SolmeNo.Level.Info
                result = log4net.Core.Level.Info
            Case SolmeNo.Level.Warn
                result = log4net.Core.Level.Warn
            Case SolmeNo.Level.Error
                result = log4net.Core.Level.Error
            ' Covers Fatal and any value outside the enum.
            Case Else
                result = log4net.Core.Level.Fatal
        End Select
        Return result
    End Function

    Private Sub SetProperties(values As Object())
        If activeFields IsNot Nothing Then
            Dim value As Object
            Dim field As ConfigField
            Dim text As String
            For i As Integer = 0 To activeFields.Count - 1
                ' When values is Nothing no property is set, so the earlier ones on this logical
                ' thread stay.
                If values IsNot Nothing Then
                    If values.Length > i Then
                        ' Example: {2, 3, "a", Nothing, "b"} sets Target "2", Verbosity "3",
                        ' Message2 "a", Message3 "" (the stored default is Nothing) and Message4
                        ' "b".
                        If values(i) IsNot Nothing Then
                            value = values(i)
                        Else
                            field = activeFields(i)
                            value = field.GetDefaultValue()
                        End If
                        text = String.Empty
                        If value IsNot Nothing Then
                            field = activeFields(i)
                            ' A description serves as a composite format string with the value as
                            ' {0}. Active fields are stored without one, so ToString is used.
                            If Not String.IsNullOrEmpty(field.GetDescription()) Then
                                text = String.Format(field.GetDescription(), value)
                            Else
                                text = value.ToString()
                            End If
                        End If
                        LogicalThreadContext.Properties(activeFields(i).GetName()) = text
                    Else
                        ' Columns past the end of a shorter array are cleared.
                        LogicalThreadContext.Properties(activeFields(i).GetName()) = String.Empty
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub SetFields(fields As ConfigField())
        If activeFields IsNot Nothing Then
            activeFields.Clear()
        Else
            activeFields = New List(Of ConfigField)()
        End If
        If fields IsNot Nothing Then
            For Each field As ConfigField In fields
                ' CBool(Nothing) is False, so a field with no default is active. A default that
                ' cannot convert to Boolean throws InvalidCastException.
                If Not CBool(field.GetDefaultValue()) Then
                    activeFields.Add(New ConfigField(field.GetName(), field.GetValueType(), String.Empty, Nothing))
                End If
            Next
        End If
    End Sub

    Private Sub LogInternal(logLevel As SolmeNo.Level, message As Object, exception As Exception, values As Object())
        Me.SetProperties(values)
        Me.Logger.Log(Me.GetType(), ToLog4NetLevel(logLevel), message, exception)
    End Sub

    Public Sub Log(logLevel As SolmeNo.Level, target As SolmeNo.Target, verbosity As Integer, exception As Exception, message1 As String, message2 As String, message3 As String, message4 As String)
        Me.LogInternal(logLevel, message1, exception, New Object() {CInt(target), verbosity, message2, message3, message4})
    End Sub

End Class
