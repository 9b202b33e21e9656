Imports System.IO

''' <summary>
''' The sample recordings in stubs/samples, found above the test assembly's folder.
''' </summary>
Module Samples
    Function SamplePath(ByVal name As String) As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not Directory.Exists(Path.Combine(d.FullName, "stubs"))
            d = d.Parent
        End While
        Return Path.Combine(d.FullName, "stubs", "samples", name)
    End Function
End Module
