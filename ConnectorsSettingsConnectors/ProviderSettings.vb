Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports ConnectorsSettings.Connectors.Help

''' <summary>
''' Bit flags with one power-of-two value per provider field, so fields combine with Or, e.g. user
''' Or pass = 48; the names match those of CHILDNODES_PROVIDER.
''' </summary>
<Flags>
Public Enum ProviderSettingsElements As Integer
    name = 1
    db_path = 2
    db_name = 4
    table_name = 8
    user = 16
    pass = 32
    host = 64
    header = 128
End Enum

Public Class ProviderSettings

#Region "ENUM"

    ''' <summary>
    ''' Each member's ToString text is the name of a child element under the provider element, so
    ''' renaming a member changes which element is read and written.
    ''' </summary>
    Private Enum CHILDNODES_PROVIDER
        name
        db_path
        db_name
        table_name
        user
        pass
        host
        header
    End Enum

#End Region

#Region "Members"

    Private _provider_name As String = String.Empty
    Private _db_path As String = String.Empty
    Private _db_name As String = String.Empty
    Private _table_name As String = String.Empty
    Private _user As String = String.Empty
    Private _pass As String = String.Empty
    Private _header As String = String.Empty
    Private _host As String = String.Empty
    ''' <summary>
    ''' Element last passed to FromXML; the parameterless ToXML writes back into it.
    ''' </summary>
    Private _xmlElem As System.Xml.XmlElement = Nothing 'verweis auf XML-Element
#End Region

#Region "PROCEDURES"


#Region "XML"

    ''' <summary>
    ''' A missing child element reads as an empty string, so its field becomes empty, except header,
    ''' which its setter turns into NO; the pass text is decrypted on the way in.
    ''' </summary>
    Friend Sub FromXML(ByVal xmlElem As System.Xml.XmlElement)
        _xmlElem = xmlElem
        provider_name = XML.GetChildNodeText(xmlElem, CHILDNODES_PROVIDER.name.ToString)
        db_name = XML.GetChildNodeText(xmlElem, CHILDNODES_PROVIDER.db_name.ToString)
        db_path = XML.GetChildNodeText(xmlElem, CHILDNODES_PROVIDER.db_path.ToString)
        table_name = XML.GetChildNodeText(xmlElem, CHILDNODES_PROVIDER.table_name.ToString)
        user = XML.GetChildNodeText(xmlElem, CHILDNODES_PROVIDER.user.ToString)
        pass = Decrypt(XML.GetChildNodeText(xmlElem, CHILDNODES_PROVIDER.pass.ToString))
        host = XML.GetChildNodeText(xmlElem, CHILDNODES_PROVIDER.host.ToString)
        header = XML.GetChildNodeText(xmlElem, CHILDNODES_PROVIDER.header.ToString)
    End Sub

    ''' <summary>
    ''' Every child element is created if absent, so all eight are present afterwards; pass is
    ''' stored encrypted, the counterpart of the Decrypt call in FromXML.
    ''' </summary>
    Friend Sub ToXML(ByRef parent As System.Xml.XmlElement)
        XML.SetChildNodeText(parent, CHILDNODES_PROVIDER.name.ToString, provider_name, True)
        XML.SetChildNodeText(parent, CHILDNODES_PROVIDER.db_name.ToString, db_name, True)
        XML.SetChildNodeText(parent, CHILDNODES_PROVIDER.db_path.ToString, db_path, True)
        XML.SetChildNodeText(parent, CHILDNODES_PROVIDER.table_name.ToString, table_name, True)
        XML.SetChildNodeText(parent, CHILDNODES_PROVIDER.user.ToString, user, True)
        XML.SetChildNodeText(parent, CHILDNODES_PROVIDER.pass.ToString, Encrypt(pass), True)
        XML.SetChildNodeText(parent, CHILDNODES_PROVIDER.host.ToString, host, True)
        XML.SetChildNodeText(parent, CHILDNODES_PROVIDER.header.ToString, header, True)
    End Sub

    Friend Sub ToXML()
        ' Before any FromXML call _xmlElem is Nothing, and SetChildNodeText then returns False for
        ' each field, so nothing is written.
        ToXML(_xmlElem)
    End Sub

#End Region

    Private Function Encrypt(ByVal string_to_crypt As String) As String
        Dim rj As RijndaelManaged = Nothing
        Dim cs As CryptoStream = Nothing
        Try
            'Init Rijndael algorithm
            rj = New RijndaelManaged
            'The algorithm needs a 16 byte MD5 hash
            Dim md5 As New MD5CryptoServiceProvider
            ' The 16-byte MD5 digest is the key; Decrypt derives it the same way, so both must
            ' hash the same passphrase for stored passwords to read back.
            Dim key As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes("ENCRYPTION_PASSPHRASE_PLACEHOLDER"))
            md5.Clear()
            rj.Key = key
            'A 16 byte initialization vector
            rj.GenerateIV()
            Dim iv = rj.IV
            ' Stored layout is the 16 plain IV bytes followed by the ciphertext; with default CBC
            ' and PKCS7 padding a 5-byte password gives one 16-byte block, 32 bytes in all, 44
            ' Base64 characters.
            Dim ms As New MemoryStream
            'Watch out, first write Iv then encrypted Data to MemoryStream !
            ms.Write(iv, 0, iv.Length)
            'Init CryptoStream with MemoryStream
            cs = New CryptoStream(ms, rj.CreateEncryptor(), CryptoStreamMode.Write)
            'Get Bytes of the String we want to encrypt
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(string_to_crypt)
            cs.Write(bytes, 0, bytes.Length)
            ' Writes the final padded block; without it the stored text would lack its last block.
            cs.FlushFinalBlock()
            'Get the encrypted Byte-Array out of MemoryStream
            Dim cryptedData As Byte() = ms.ToArray()
            'Convert cryptedData into a string
            Return Convert.ToBase64String(cryptedData)
        Catch ex As Exception
            ' On any failure the stored text is empty, which Decrypt turns back into an empty
            ' password.
            Return ""
        Finally
            'Cleanup
            If cs IsNot Nothing Then cs.Close()
            If rj IsNot Nothing Then rj.Clear()
        End Try
    End Function

    Private Function Decrypt(ByVal string_to_decrypt As String) As String
        Dim rj As RijndaelManaged = Nothing
        Dim cs As CryptoStream = Nothing
        ' Empty text, as from a missing pass element, returns an empty password without touching
        ' the cipher.
        If string_to_decrypt.Length = 0 Then
            Return String.Empty
        End If
        Try
            'Init RijndaelManaged-class
            rj = New RijndaelManaged
            Dim ivLength = 16
            'The algorithm needs a 16 byte MD5 hash
            Dim md5 As New MD5CryptoServiceProvider
            Dim key As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes("ENCRYPTION_PASSPHRASE_PLACEHOLDER"))
            md5.Clear()
            'Get the encrypted bytes
            Dim crypted_bytes As Byte() = Convert.FromBase64String(string_to_decrypt)

            'Put encrypted bytes into MemoryStream
            Dim ms As New MemoryStream(crypted_bytes)
            'Read the first not encrypted 16 byte initialization vector 
            Dim v(15) As Byte
            ' Reads back the IV that Encrypt wrote first; the CryptoStream then decrypts from
            ' offset 16.
            ms.Read(v, 0, ivLength)
            rj.IV = v
            rj.Key = key
            'Read and decrypt the encrypted Data
            cs = New CryptoStream(ms, rj.CreateDecryptor(), CryptoStreamMode.Read)
            ' The VB upper bound makes this array ms.Length - 15 long, never shorter than the
            ' plaintext; count gives the real length, e.g. 32 stored bytes give a 17-byte buffer
            ' and count 5 for a 5-byte password.
            Dim bytes(ms.Length - ivLength) As Byte
            Dim count As Integer = cs.Read(bytes, 0, bytes.Length)
            'Convert to .NET String
            Return Encoding.UTF8.GetString(bytes, 0, count)
        Catch ex As Exception
            ' Text that is not Base64 or does not decrypt is returned as is, so a password kept in
            ' plain text in the file is still used unchanged.
            Return string_to_decrypt
        Finally
            'Cleanup
            If cs IsNot Nothing Then cs.Close()
            If rj IsNot Nothing Then rj.Clear()
        End Try
    End Function

#End Region

#Region "PROPERTIES"
    Public Property provider_name As String
        Get
            Return _provider_name
        End Get
        Set(value As String)
            _provider_name = value
        End Set
    End Property

    Public Property db_path As String
        Get
            Return _db_path
        End Get
        Set(ByVal Value As String)
            _db_path = Value
        End Set
    End Property

    Public Property db_name As String
        Get
            Return _db_name
        End Get
        Set(value As String)
            _db_name = value
        End Set
    End Property

    Public Property table_name As String
        Get
            Return _table_name
        End Get
        Set(ByVal Value As String)
            _table_name = Value
        End Set
    End Property

    Public Property user As String
        Get
            Return _user
        End Get
        Set(value As String)
            _user = value
        End Set
    End Property

    Public Property pass As String
        Get
            Return _pass
        End Get
        Set(value As String)
            ' Both branches yield the value or an empty string; a Nothing value throws at
            ' value.Length.
            If value.Length > 0 Then
                _pass = value
            Else
                _pass = String.Empty
            End If
        End Set
    End Property

    Public Property header As String
        Get
            Return _header
        End Get
        Set(value As String)
            ' Case-insensitive: ja or yes become YES, anything else, including empty, becomes NO;
            ' Nothing throws at ToLower.
            Select Case value.ToLower
                Case "ja", "yes"
                    _header = "YES"
                Case Else
                    _header = "NO"
            End Select
        End Set
    End Property

    Public Property host As String
        Get
            Return _host
        End Get
        Set(ByVal Value As String)
            _host = Value
        End Set
    End Property

#End Region

End Class
