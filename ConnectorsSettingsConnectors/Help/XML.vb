Imports System.Xml
Namespace Help
    Public Class XML

#Region "Find-Funktionen zum suchen in XML-Elementen"
        Public Shared Function FindNodeByAttribValue(ByVal parentNode As System.Xml.XmlElement, ByVal childNodeName As String, ByVal attrName As String, ByVal attrValue As String) As System.Xml.XmlElement

            If parentNode Is Nothing Then
                Return Nothing
            End If
            If attrValue Is Nothing Then attrValue = String.Empty
            Dim literal As String
            If Not attrValue.Contains("'") Then
                literal = "'" & attrValue & "'"
            ElseIf Not attrValue.Contains("""") Then
                literal = """" & attrValue & """"
            Else
                literal = "concat('" & attrValue.Replace("'", "',""'"",'") & "')"
            End If
            Dim xpath As String = childNodeName & "[@" & attrName & "=" & literal & "]"
            Return DirectCast(parentNode.SelectSingleNode(xpath), XmlElement)
        End Function

#End Region


#Region "Nodes erstellen (doc.CreateElement)"
        ''' <summary>
        ''' erzeugt ein Child_Node
        ''' </summary>
        ''' <param name="ParentNode"></param>
        ''' <param name="ChildNodeName"></param>
        ''' <returns>XmlNode</returns>
        Public Shared Function CreateAndAppendNode(ByRef Parent As System.Xml.XmlElement, ByVal childNodeName As String) As System.Xml.XmlElement
            Try
                If Parent Is Nothing Then
                    Return Nothing
                End If

                Dim Doc As XmlDocument = Parent.OwnerDocument
                Return CreateAndAppendNode(Doc, Parent, childNodeName)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' erzeugt ein Child_Node
        ''' </summary>
        ''' <param name="ParentNode"></param>
        ''' <param name="ChildNodeName"></param>
        ''' <returns>XmlNode</returns>
        Public Shared Function CreateAndAppendNode(ByRef Doc As XmlDocument, ByRef Parent As System.Xml.XmlElement, ByVal childNodeName As String) As System.Xml.XmlElement
            Try
                Dim Child As System.Xml.XmlElement = Doc.CreateElement(childNodeName)
                If Parent Is Nothing Then
                    Return CType(Doc.AppendChild(Child), XmlElement)
                Else
                    Return CType(Parent.AppendChild(Child), XmlElement)
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

#Region "Attribute"
        ''' <summary>
        ''' liefert den Inhalt eines Attribut-Wertes.
        ''' Aufrufbeispiele:
        ''' value=GetAttribValue(node, 'info')
        ''' value=GetAttribValue(node.FirstChild, 'info')
        ''' </summary>
        ''' <param name="Parent">Knoten-Name, von dem das Attribut abgerufen wird </param>
        ''' <param name="sAttributeName">Attribut-Name, dessen Wert abgerufen wird </param>
        ''' <returns>Attribut-Wert(string)</returns>
        ''' <remarks></remarks>
        Public Shared Function GetAttribValue(ByRef Parent As System.Xml.XmlElement, ByVal sAttributeName As String) As String
            Try

                Dim Ret As String = String.Empty
                If Parent IsNot Nothing Then
                    Dim Att As XmlAttribute = Parent.Attributes.GetNamedItem(sAttributeName)
                    If Att IsNot Nothing Then
                        Ret = Att.Value
                    End If
                End If
                Return Ret
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Setzt oder erzeugt das Attribut eines Knoten.
        ''' Setzen:
        ''' SetXMLAttribValue(pNode,"Info","Hallo")='<XmlNode info="Hallo">...</XmlNode>'
        ''' Erzeugen:
        ''' SetXMLAttribValue(pNode.FirstChild,"Info","Hallo")='<XmlNode><First info="Hallo">...</First></XmlNode>'
        ''' </summary>
        ''' <param name="Parent">Knoten, bei dem das Attribut gesetzt werden soll.</param>
        ''' <param name="AttribName">Name des Attributs, welches gesetzt werden soll.</param>
        ''' <param name="sValue">Wert des Attributs. </param>
        ''' <param name="bCreateAttribIfNotExists">Wenn TRUE wird das Attribut angelegt, sofern es noch nicht vorhanden ist.</param>
        ''' <returns>Wahrheitswert.</returns>
        ''' <remarks></remarks>
        Public Shared Function SetAttribValue(ByRef Parent As System.Xml.XmlElement, ByVal AttribName As String, ByVal sValue As String, Optional ByVal bCreateAttribIfNotExists As Boolean = True) As Boolean
            Try

                If Parent IsNot Nothing Then
                    Dim att As XmlAttribute = Parent.Attributes.GetNamedItem(AttribName)
                    If att Is Nothing AndAlso bCreateAttribIfNotExists Then att = CreateAttribute(AttribName, Parent)
                    If att IsNot Nothing Then
                        att.Value = sValue
                        Return True
                    End If
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Shared Function CreateAttribute(ByVal attributeName As String, ByRef Parent As System.Xml.XmlElement) As XmlAttribute
            Try
                Dim att As XmlAttribute = Parent.OwnerDocument.CreateAttribute(attributeName)
                Parent.Attributes.Append(att)
                Return att
            Catch ex As Exception
                Return Nothing
            End Try

        End Function


        Public Shared Function CreateAttribute(ByVal attributeName As String, ByVal Value As String, ByRef Parent As System.Xml.XmlElement) As XmlAttribute
            Try
                Dim att As XmlAttribute = Parent.OwnerDocument.CreateAttribute(attributeName)
                att.Value = Value
                Parent.Attributes.Append(att)
                Return att
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

#End Region

#Region "Node-Text"

        ''' <summary>
        ''' Setzt den Text (InnerText) eines Child-Node. Der Child wird erzeugt sofern er nicht existiert.
        ''' </summary>
        ''' <param name="parentNode">Knoten, in dem gesucht werden soll.</param>
        ''' <param name="childNodeName">Knoten-Name, nach dem gesucht werden soll.</param>
        ''' <param name="text"></param>
        ''' <param name="createChildIfNotExist"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' Direkten Kind-Elemente von Parent werden auf den Tag ChildNodeName geprueft
        ''' </remarks>
        Public Shared Function SetChildNodeText(ByVal parentNode As System.Xml.XmlElement, ByVal childNodeName As String, _
                                                ByVal text As String, ByVal createChildIfNotExist As Boolean) As Boolean
            Try
                If parentNode Is Nothing Then
                    Return False
                End If

                Dim child As XmlElement = DirectCast(parentNode.SelectSingleNode(childNodeName), XmlElement)

                If child Is Nothing AndAlso createChildIfNotExist Then
                    child = CreateAndAppendNode(parentNode, childNodeName)
                End If

                If child IsNot Nothing Then
                    child.InnerText = text
                    Return True
                End If

                Return False
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Selektiert ein Node und liefert den Inhalt.
        ''' Aufrufbeispiel:
        ''' Text=GetNodeText(node, 'info')
        ''' Wenn das Node oder der Text fehlt, wird eine Leerstring
        ''' </summary>
        ''' <param name="Node">Knoten-Name, von dem der Inhalt abgerufen wird</param>
        ''' <returns>Text-Inhalt</returns>
        ''' <remarks>
        ''' Auf direkten Kind-Elemente (von Parent) wird auf den Tag 'childNodeName' geprueft </remarks>
        Public Shared Function GetChildNodeText(ByVal parentNode As System.Xml.XmlElement, ByVal childNodeName As String) As String
            Try
                If parentNode Is Nothing Then
                    Return String.Empty
                End If
                Dim Node As XmlElement = DirectCast(parentNode.SelectSingleNode(childNodeName), XmlElement)

                If Node Is Nothing Then
                    Return String.Empty
                Else
                    Return Node.InnerText
                End If
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Public Shared Function GetChildNodeText(ByVal parentNode As System.Xml.XmlElement, ByVal childNodeName As String, _
                                               ByVal defaultValue As String) As String
            Dim text As String = GetChildNodeText(parentNode, childNodeName)
            If text.Length = 0 Then
                Return defaultValue
            Else
                Return text
            End If
        End Function
#End Region

#Region "Misc"
        Public Shared Function SelectSingleNode(ByVal parentNode As XmlElement, ByVal childName As String) As XmlElement
            Try
                Dim node As XmlElement
                node = DirectCast(parentNode.SelectSingleNode(childName), XmlElement)
                If node Is Nothing Then
                    node = CreateAndAppendNode(parentNode, childName)
                End If

                Return node
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Prüft ob der übergebene Wert als XMl-Attribut-Wert gültig ist.
        ''' </summary>
        ''' <param name="attribValue"></param>
        ''' <returns>Wahrheitswert</returns>
        ''' <remarks>Funktionsprinzip
        ''' Wenn als Wert für ein XML-Attribut ungültige Zeichen eingegeben werden, 
        ''' kann das diverse Fehler nach sich ziehen.
        ''' </remarks>
        Public Shared Function ValidAttribText(ByVal attribValue As String) As Boolean
            Dim xmlChk As XmlDocument
            Try
                xmlChk = New XmlDocument
                Dim el As XmlElement = xmlChk.CreateElement("test")
                Dim att As XmlAttribute = CreateAttribute("nametest", el)
                att.Value = XmlConvert.VerifyXmlChars(attribValue)
                Return True
            Catch ex As Exception
                Return False
            Finally
                xmlChk = Nothing
            End Try
        End Function
#End Region

    End Class


End Namespace
