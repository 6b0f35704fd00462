' Stand-in for the .NET Framework's InstallUtil.exe, for a machine with no Windows service
' manager. "InstallUtil <assembly>" loads the assembly, runs through its installers that are
' marked RunInstaller(True) and records the ServiceName of each ServiceInstaller with the
' assembly's full path; "InstallUtil <assembly> -u" removes those records. The record is the file
' that the SERVICE_RECORD setting names, else services.txt in stubs/windows, the stand-in Windows
' folder. The stand-in ServiceController reads it.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection
Imports System.ServiceProcess

Module InstallUtil

    Function Main(ByVal args() As String) As Integer
        Dim uninstall As Boolean = args.Contains("-u")
        Dim files As String() = args.Where(Function(a) Not a.StartsWith("-")).ToArray()
        If files.Length <> 1 Then
            Console.WriteLine("Usage: InstallUtil <assembly> [-u]")
            Return 1
        End If

        Try
            Dim assemblyPath As String = Path.GetFullPath(files(0))
            Dim names As List(Of String) = ServiceNames(Assembly.LoadFrom(assemblyPath))
            If names.Count = 0 Then
                Console.WriteLine("No public installers with the RunInstallerAttribute.Yes attribute could be found in the " & assemblyPath & " assembly.")
                Return 1
            End If

            Dim record As String = RecordFile()
            Dim lines As New List(Of String)
            If File.Exists(record) Then lines.AddRange(File.ReadAllLines(record))
            lines.RemoveAll(Function(l) names.Contains(l.Split(ControlChars.Tab)(0)))
            If Not uninstall Then lines.AddRange(names.Select(Function(n) n & ControlChars.Tab & assemblyPath))
            File.WriteAllLines(record, lines)

            For Each name As String In names
                Console.WriteLine("Service " & name & (If(uninstall, " was removed", " has been installed")) & ".")
            Next
            Return 0
        Catch ex As Exception
            Console.WriteLine("An exception occurred during the installation: " & ex.Message)
            Return 1
        End Try
    End Function

    Function RecordFile() As String
        Dim setting As String = Environment.GetEnvironmentVariable("SERVICE_RECORD")
        If Not String.IsNullOrEmpty(setting) Then Return setting
        ' This exe sits in <Windows folder>/Microsoft.NET/Framework/v4.0.30319.
        Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "services.txt"))
    End Function

    Function ServiceNames(ByVal target As Assembly) As List(Of String)
        Dim names As New List(Of String)
        For Each t As Type In target.GetExportedTypes()
            Dim marks As Object() = t.GetCustomAttributes(GetType(RunInstallerAttribute), False)
            If GetType(Installer).IsAssignableFrom(t) AndAlso marks.Length = 1 AndAlso CType(marks(0), RunInstallerAttribute).RunInstaller Then
                AddServiceNames(CType(Activator.CreateInstance(t), Installer), names)
            End If
        Next
        Return names
    End Function

    Sub AddServiceNames(ByVal parent As Installer, ByVal names As List(Of String))
        For Each child As Installer In parent.Installers
            If TypeOf child Is ServiceInstaller Then names.Add(CType(child, ServiceInstaller).ServiceName)
            AddServiceNames(child, names)
        Next
    End Sub

End Module
