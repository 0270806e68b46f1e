' Builds an XML result file and saves it to the path given at construction. Both public
' WriteResultFile overloads pass an element-building function to the private overload. That
' overload creates a document with an empty "root" element, imports each built element under it,
' and saves the document. Row data is rendered by cloning the template's destination pattern once
' per row and filling its children from the row. An error message becomes a single Err element
' instead. Failures are logged and shown in a message box rather than thrown, and the Boolean
' result reports whether the save succeeded.
Imports System.Xml
Imports ConnectorsSettings.Connectors
Imports mServices
Imports SolmeNo.SolmeNo

Public Class ResultFile

    Private ReadOnly _filePath As String = String.Empty
    Private ReadOnly _template As ConnectorSettingsTemplate
    Private ReadOnly _pattern As XmlElement = Nothing

    Sub New(filePath As String, template As ConnectorSettingsTemplate)
        _filePath = filePath
        _template = template
        ' Every row element is cloned from this pattern, so a missing pattern fails construction
        ' rather than each later write.
        _pattern = _template.MappingSettings.DestinationObjectPattern
        If _pattern Is Nothing Then Throw New Exception("Could not find the pattern for the result file.")
    End Sub

    Public Function WriteResultFile(errorMsg As String) As Boolean
        Return WriteResultFile(Function(doc) GetErrorResults(doc, errorMsg))
    End Function

    Public Function WriteResultFile(data As IEnumerable(Of ResultRow)) As Boolean
        Return WriteResultFile(Function(doc) ConvertDataRowsToXmlElements(doc, data))
    End Function

    ''' <summary>
    ''' Rows that yield Nothing are skipped. If enumeration throws, the elements gathered so far are
    ''' still returned and written.
    ''' </summary>
    Private Function ConvertDataRowsToXmlElements(doc As XmlDocument, data As IEnumerable(Of ResultRow)) As IList(Of XmlElement)
        Dim elems As IList(Of XmlElement) = New List(Of XmlElement)
        Try
            For Each row As ResultRow In data
                Dim current As XmlElement = CreateXMLFromDataRow(row)
                If current IsNot Nothing Then
                    elems.Add(current)
                End If
            Next
        Catch ex As Exception
            mLog.LogEx(ex, $"Error while converting DataRows to XML elements: {ex.Message}")
            MsgBoxService.Show(ex.Message, "Convert DataRows to XML", IMsgBoxService.MsgBoxLevel.Error)
        End Try
        Return elems
    End Function
    Private Function WriteResultFile(resultsGetter As Func(Of XmlDocument, IList(Of XmlElement))) As Boolean
        Try
            Dim doc As XmlDocument = ResultDocTemplate()
            Dim root As XmlElement = doc.DocumentElement
            ' Row elements are clones owned by the pattern's document, not by doc, so each is
            ' deep-imported before appending.
            For Each element As XmlElement In resultsGetter.Invoke(doc)
                root.AppendChild(doc.ImportNode(element, True))
            Next
            doc.Save(_filePath)
            Return True
        Catch ex As Exception
            mLog.LogEx(ex, $"Error while saving result file : {ex.Message}")
            MsgBoxService.Show(ex.Message, "Ergebnisdatei speichern", IMsgBoxService.MsgBoxLevel.Error)
        End Try
        Return False
    End Function

    Private Function ResultDocTemplate() As XmlDocument
        Try
            Dim doc As XmlDocument = New XmlDocument()
            Dim resultElement As XmlElement = doc.CreateElement("root")
            doc.AppendChild(resultElement)
            Return doc
        Catch ex As Exception
            mLog.LogEx(ex, $"Error while loading result file template: {ex.Message}")
        End Try
        Return Nothing
    End Function

    Private Function GetErrorResults(doc As XmlDocument, errorMsg As String) As IList(Of XmlElement)
        Dim results As List(Of XmlElement) = New List(Of XmlElement)

        Dim errElem As XmlElement = doc.CreateElement("Err")

        Dim srcElem As XmlElement = doc.CreateElement("source")
        srcElem.InnerText = "connection_open"

        Dim msgElem As XmlElement = doc.CreateElement("msg")
        msgElem.InnerText = errorMsg

        errElem.AppendChild(srcElem)
        errElem.AppendChild(msgElem)

        results.Add(errElem)

        Return results
    End Function

    Private Function CreateXMLFromDataRow(row As ResultRow) As XmlElement
        Try
            ' A deep clone leaves the shared pattern untouched, so each row starts from the
            ' original column names.
            Dim elem As XmlElement = CType(_pattern.CloneNode(True), XmlElement)
            ' Selects direct children with non-empty text, each read as a column name. For
            ' example, with a pattern of <Item><Id>ID</Id><Note/></Item> and a row where ID=7, the
            ' result is <Item><Id>7</Id><Note/></Item>. Empty children are left as they are.
            For Each patternSubElement As XmlElement In elem.SelectNodes("*[.!='']")
                Dim columnName As String = patternSubElement.InnerText
                ' A missing column is logged only: that child keeps the column name as its text,
                ' and the remaining children are still filled.
                Try
                    patternSubElement.InnerText = row.GetColumnValue(columnName)
                Catch ex As Exception
                    mLog.LogEx(ex, $"Error while getting column value '{columnName}': {ex.Message}")
                End Try
            Next
            Return elem
        Catch ex As Exception
            mLog.LogEx(ex, $"Error while creating XML from ResultRow: {ex.Message}")
            MsgBoxService.Show("Fehler beim Erstellen der Ergebnis-Datei: " & ex.Message, "Ergebnis-Datei erstellen", IMsgBoxService.MsgBoxLevel.Error)
        End Try
        Return Nothing
    End Function

End Class
