' Example.exe FILE HEAD SUB [VALUE]: opens FILE (creating it when missing), writes VALUE under
' HEAD/SUB when one is given, and prints the value read back.
Module Program
    Sub Main(args As String())
        Dim conf As New MyXML(args(0))
        If Not conf.Exist() Then conf.CreateFile()
        If args.Length > 3 Then conf(args(1), args(2)) = args(3)
        Console.WriteLine(conf(args(1), args(2), "(none)"))
    End Sub
End Module
