''' <summary>
''' Exercises MyXML against files in the temp folder. Each test builds a fresh path, writes the
''' file, then reopens it with a second MyXML or an XmlDocument, so the assertions check what
''' reached disk rather than what is in memory. Together the cases cover the HEAD/SUB indexer and
''' Read, their empty or default results, behaviour when no file exists, prefixed lookups in the
''' default namespace, and saving a document built in memory.
''' </summary>
Public Class MyXMLTests

    Private Shared Function NewPath() As String
        ' The random name gives each test its own path, and nothing is created here, so Exist is
        ' false until a test writes the file.
        Return IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".xml")
    End Function

    <Fact>
    Public Sub CreateFileWritesEmptyRoot()
        Dim file = NewPath()
        Dim conf As New MyXML(file)
        Assert.False(conf.Exist())
        conf.CreateFile()
        Assert.True(conf.Exist())

        Dim doc As New XmlDocument
        doc.Load(file)
        Assert.Equal("KSC5601", CType(doc.FirstChild, XmlDeclaration).Encoding)
        Assert.Equal("zenvimex", doc.DocumentElement.LocalName)
        Assert.Equal("http://zenvimex.com", doc.DocumentElement.NamespaceURI)
        Assert.False(doc.DocumentElement.HasChildNodes)
    End Sub

    <Fact>
    Public Sub WriteSavesAtOnceAndReplaces()
        Dim file = NewPath()
        Dim conf As New MyXML(file)
        conf.CreateFile()
        conf("db", "server") = "a"
        ' A second write to the same key must replace the text rather than add a sibling, as the
        ' counts of 1 below confirm.
        conf("db", "server") = "b"
        ' Hangul text checks that the value survives the KSC5601 encoding declared in the header,
        ' which is confirmed by reading the raw file with that encoding.
        conf("db", "name") = "한글"

        Dim again As New MyXML(file)
        Assert.Equal("b", again.Read("db", "server"))
        Assert.Equal("한글", again("db", "name"))
        Assert.Equal(1, again.GetNodes("db").Count)
        Assert.Equal(1, again.GetNodes("db/server").Count)
        Assert.Contains("한글", IO.File.ReadAllText(file, Encoding.GetEncoding("KSC5601")))
    End Sub

    <Fact>
    Public Sub MissingKeysGiveEmptyOrDefault()
        Dim conf As New MyXML(NewPath())
        conf.CreateFile()
        conf("db", "server") = "a"
        Assert.Equal("", conf.Read("web", "server"))
        Assert.Equal("", conf.Read("db", "port"))
        Assert.Equal("d", conf("web", "server", "d"))
        Assert.Equal("d", conf("db", "port", "d"))
        Assert.Equal("d", conf.Read("web", "server", "d"))
        Assert.Equal("d", conf.Read("db", "port", "d"))
    End Sub

    <Fact>
    Public Sub NoFileReadsDefaultAndWritesNothing()
        Dim file = NewPath()
        Dim conf As New MyXML(file)
        Assert.Equal("", conf.Read("db", "server"))
        Assert.Equal("d", conf("db", "server", "d"))
        Assert.Equal("d", conf.Read("db", "server", "d"))
        ' With no file, the write is dropped rather than creating one, and node lookups give
        ' Nothing instead of an empty list.
        conf("db", "server") = "a"
        Assert.False(IO.File.Exists(file))
        Assert.Null(conf.GetNode("db"))
        Assert.Null(conf.GetNodes("db"))
    End Sub

    <Fact>
    Public Sub PrefixedNamesFindNamespacedElements()
        Dim file = NewPath()
        IO.File.WriteAllText(file, "<zenvimex xmlns='http://zenvimex.com'><db><server>h</server></db><db/></zenvimex>")
        Dim conf As New MyXML(file)
        ' The elements sit in the default namespace, so lookups need the x prefix; the unprefixed
        ' names below match nothing.
        Assert.Equal("h", conf.Read("x:db", "x:server"))
        Assert.Equal("h", conf.GetNode("x:db/x:server").InnerText)
        Assert.Equal(2, conf.GetNodes("x:db").Count)
        Assert.Equal("h", conf.Docu.SelectSingleNode("/x:zenvimex/x:db/x:server", conf.NS).InnerText)
        Assert.Equal(1, conf.Root.SelectNodes("//x:server", conf.Get_NameSpace).Count)
        Assert.Equal("", conf.Read("db", "server"))
        Assert.Null(conf.GetNode("db"))

        IO.File.WriteAllText(file, "<zenvimex xmlns='http://zenvimex.com'><db>")
        ' Truncated XML makes the constructor itself throw, because the file is loaded on
        ' construction.
        Assert.Throws(Of XmlException)(Function() New MyXML(file))
    End Sub

    <Fact>
    Public Sub CreatedElementIsSaved()
        Dim file = NewPath()
        Dim conf As New MyXML(file)
        conf.CreateFile()
        Dim log = conf.CreateElement("log")
        log.InnerText = "on"
        conf.Root.AppendChild(log)
        conf.Save()
        Assert.Equal("on", New MyXML(file).GetNode("x:log").InnerText)
    End Sub

    <Fact>
    Public Sub DocumentSavesToTempXml()
        Dim doc As New XmlDocument
        doc.LoadXml("<zenvimex xmlns='http://zenvimex.com'/>")
        Dim conf As New MyXML(doc)
        conf("db", "server") = "m"
        Assert.Equal("m", doc.SelectSingleNode("//server").InnerText)

        ' A MyXML built from an XmlDocument saves to temp.xml beside the assembly. Deleting that
        ' file first ensures the read sees this run's output.
        Dim temp = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(MyXML).Assembly.Location), "temp.xml")
        IO.File.Delete(temp)
        conf.Save()
        Assert.Equal("m", New MyXML(temp).Read("db", "server"))
    End Sub

End Class
