' Stand-in for the separate connection-manager program (gConnectionManager.exe) that gsqlcmd's
' appconfig, userconfig and localconfig modes start beside the exe. Instead of an editor window
' it prints the configuration file it was given and the names of the connections in it.
Imports System.IO
Imports System.Xml

Module ConnectionManager

    Function Main(ByVal args() As String) As Integer
        If args.Length = 0 Then
            Console.WriteLine("gConnectionManager: no configuration file given")
            Return 1
        End If
        Dim fileName As String = args(0)
        Console.WriteLine("gConnectionManager: {0}", fileName)
        If Not File.Exists(fileName) Then
            Console.WriteLine("The file does not exist.")
            Return 0
        End If
        Dim document As New XmlDocument()
        document.Load(fileName)
        Dim names As XmlNodeList = document.SelectNodes("/configuration/connectionStrings/add/@name")
        Console.WriteLine("Connections: {0}", names.Count)
        For Each name As XmlNode In names
            Console.WriteLine(name.Value)
        Next
        Return 0
    End Function

End Module
