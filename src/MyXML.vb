' Wraps an XML settings document that is loaded from a file, created from a fixed template, or
' supplied already parsed, and reads and writes values addressed by two XPath steps under the root
' element. The constructors and CreateFile set up the document, Root and a namespace manager that
' binds prefix x to the settings namespace. Read, Data, GetNode and GetNodes all depend on that
' state. Writes through Data save to the file at once, while other edits need Save.
Imports System.Text
Imports System.Xml

Public Class MyXML

    Dim File As String
    Dim vDocu As XmlDocument = Nothing
    ''' <summary>
    ''' Built on its own NameTable, so queries must give namespaced element names with the x prefix;
    ''' under XPath an unprefixed name matches only elements that have no namespace.
    ''' </summary>
    Private nsmgr As XmlNamespaceManager
    Public Root As XmlElement

    Public ReadOnly Property Docu() As XmlDocument
        Get
            Docu = vDocu
        End Get
    End Property

    Sub New(ByVal Filename As String)
        '파일이 존재하면 로드한다.

        File = Filename
        ' When the file is absent nothing is loaded and Root stays Nothing, so the instance holds
        ' no document until CreateFile runs.
        If Exist() Then
            vDocu = New XmlDocument
            vDocu.XmlResolver = Nothing
            nsmgr = New XmlNamespaceManager(New NameTable())
            nsmgr.AddNamespace("x", "http://zenvimex.com")
            Try
                vDocu.Load(Filename)
                Root = vDocu.DocumentElement()
            Catch ex As Exception
                ' Clears the partial state before rethrowing, so that Exist falls back to checking
                ' the file.
                vDocu = Nothing
                Root = Nothing
                Throw
            End Try

        End If

    End Sub

    Sub New(ByVal docu As XmlDocument)
        vDocu = docu
        ' A document passed in memory gets a fixed temp.xml path beside the application, which
        ' Save and the Data setter write to.
        File = My.Application.Info.DirectoryPath + "\temp.xml"

        nsmgr = New XmlNamespaceManager(New NameTable())
        nsmgr.AddNamespace("x", "http://zenvimex.com")

        Root = vDocu.DocumentElement()
    End Sub

    ''' <summary>
    ''' True once a document is held, even if no file exists yet, as after the in-memory
    ''' constructor.
    ''' </summary>
    Public Function Exist() As Boolean
        If vDocu IsNot Nothing Then Return True

        Return IO.File.Exists(File)
    End Function

    Public Sub CreateFile()
        Dim txt As New StringBuilder
        txt.AppendLine("<?xml version='1.0' encoding='KSC5601'?>")
        txt.AppendLine("<zenvimex xmlns='http://zenvimex.com'> ") '---설정 파일
        txt.AppendLine("</zenvimex>")

        If IO.File.Exists(File) Then IO.File.Delete(File)

        ' Any existing file is replaced, and the template's single quotes become double quotes in
        ' the written text.
        My.Computer.FileSystem.WriteAllText(File, txt.ToString.Replace("'", """"), False)

        '설정 파일 다시 로드
        vDocu = New XmlDocument
        vDocu.XmlResolver = Nothing
        vDocu.Load(File)

        nsmgr = New XmlNamespaceManager(New NameTable())
        nsmgr.AddNamespace("x", "http://zenvimex.com")

        Root = vDocu.DocumentElement()

    End Sub

    Public Function Read(ByVal appkey As String,
                         ByVal subkey As String,
                         Optional ByVal defaltvalue As String = "",
                         Optional ByVal Nullvalue As String = "") As String

        ' Returns the default when the file, head or sub node is missing.
        If Not Exist() Then Return defaltvalue

        ' appkey is an XPath expression relative to Root and subkey is relative to the found head,
        ' so Read("x:a", "x:b") returns the text of the first b under the first a; any missing
        ' step yields the default.
        Dim head As XmlElement = Root.SelectSingleNode(appkey, nsmgr)
        If head Is Nothing Then Return defaltvalue

        Dim sub1 As XmlElement = head.SelectSingleNode(subkey, nsmgr)
        If sub1 Is Nothing Then Return defaltvalue

        Return sub1.InnerText
    End Function

    Public Function Get_NameSpace() As XmlNamespaceManager
        Return nsmgr
    End Function

    Public Function NS() As XmlNamespaceManager
        Return nsmgr
    End Function
    Public Function CreateElement(name As String) As XmlElement
        ' Uses the root's namespace, so new elements match x-prefixed queries.
        Return Docu.CreateElement(name, Root.NamespaceURI)
    End Function


    Public Function GetNode(ByVal appkey As String) As XmlElement
        If Docu Is Nothing Then Return Nothing
        Return Root.SelectSingleNode(appkey, nsmgr)
    End Function
    Public Function GetNodes(ByVal appkey As String) As XmlNodeList
        If Docu Is Nothing Then Return Nothing

        Return Root.SelectNodes(appkey, nsmgr)

    End Function

    Default Public Property Data(ByVal appkey As String,
                         ByVal subkey As String,
                         Optional ByVal defaltvalue As Object = "") As String
        Get
            If Not Exist() Then Return defaltvalue

            Dim head As XmlElement = Root.SelectSingleNode(appkey, nsmgr)
            If head Is Nothing Then Return defaltvalue

            Dim sub1 As XmlElement = head.SelectSingleNode(subkey, nsmgr)
            If sub1 Is Nothing Then Return defaltvalue

            Return sub1.InnerText
        End Get
        Set(value As String)

            If Not Exist() Then Return

            Dim head As XmlElement = Root.SelectSingleNode(appkey, nsmgr)
            If head Is Nothing Then
                ' Missing head and sub elements are created and appended, and the whole document
                ' is saved on every assignment.
                head = Docu.CreateElement(appkey)
                Root.AppendChild(head)
            End If

            Dim sub1 As XmlElement = head.SelectSingleNode(subkey, nsmgr)
            If sub1 Is Nothing Then
                sub1 = Docu.CreateElement(subkey)
                sub1.InnerText = value
                head.AppendChild(sub1)
            Else
                sub1.InnerText = value
            End If

            Docu.Save(File)

        End Set
    End Property


    ''' <summary>
    ''' Needed after changes made through GetNode, GetNodes or CreateElement, since only the Data
    ''' setter saves on its own.
    ''' </summary>
    Public Sub Save()
        Docu.Save(File)
    End Sub


End Class
