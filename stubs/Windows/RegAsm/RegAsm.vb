' Stand-in for RegAsm.exe, the .NET assembly registration tool in the Windows folder
' (Microsoft.NET\Framework\v2.0.50727). There is no COM registry here: it checks that the file it
' is given is a .NET assembly and records the request, with the assembly's full name, in
' RegAsm.log beside itself. Exit code 0 on success, 1 when the file is not an assembly.
Imports System.IO
Imports System.Reflection

Module RegAsm

    Function Main(ByVal i_Arguments() As String) As Integer
        Dim l_FileName As String = i_Arguments.FirstOrDefault(Function(i_Argument) File.Exists(i_Argument))

        Try
            Dim l_Name As AssemblyName = AssemblyName.GetAssemblyName(l_FileName)
            ' The caller names the folder Microsoft.NET\Framework\v2.0.50727, with backslashes.
            Dim l_Folder As String = AppDomain.CurrentDomain.BaseDirectory.Replace("\"c, Path.DirectorySeparatorChar)
            File.AppendAllText(Path.Combine(l_Folder, "RegAsm.log"), _
                String.Join(" ", i_Arguments) & " : " & l_Name.FullName & Environment.NewLine)
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("RegAsm : error RA0000 : " & ex.Message)
            Return 1
        End Try
    End Function

End Module
