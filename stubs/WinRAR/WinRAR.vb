' Stand-in for WinRAR.exe, which 001, 002, 008 and 009 start as AppBase\WinRar\WinRAR.exe to pack and
' unpack their .Rar files. Only the commands the code gives, in its own form:
'   WinRAR a|u [-r] [-ep1] [-y] "archive" "path\mask" ...   pack (u: the same as a here)
'   WinRAR x "archive" ["dest"] [-r] [-y]                    unpack with folders, overwriting
' The archive is a zip inside; names are stored relative to the mask's folder (as -ep1 does), and
' with -r files of subfolders are taken too. Exit code 0 = done, 2 = error, 10 = no files (WinRAR's).
Imports System.IO
Imports System.IO.Compression

Module WinRAR
    Function Main(args As String()) As Integer
        Dim switches = args.Where(Function(a) a.StartsWith("-")).Select(Function(a) a.ToLowerInvariant()).ToList()
        Dim names = args.Where(Function(a) Not a.StartsWith("-")).Select(Function(a) a.Replace("\"c, Path.DirectorySeparatorChar)).ToList()
        If names.Count < 2 Then Console.Error.WriteLine("WinRAR stand-in: a|u|x archive ...") : Return 2
        Try
            Select Case names(0).ToLowerInvariant()
                Case "a", "u"
                    Return Pack(names(1), names.Skip(2), switches.Contains("-r"))
                Case "x"
                    Return Unpack(names(1), If(names.Count > 2, names(2), Directory.GetCurrentDirectory()))
            End Select
            Console.Error.WriteLine("WinRAR stand-in: unknown command " & names(0))
        Catch ex As Exception
            Console.Error.WriteLine("WinRAR stand-in: " & ex.Message)
        End Try
        Return 2
    End Function

    Function Pack(archive As String, masks As IEnumerable(Of String), recurse As Boolean) As Integer
        Dim count As Integer = 0
        Using zip = ZipFile.Open(archive, If(File.Exists(archive), ZipArchiveMode.Update, ZipArchiveMode.Create))
            For Each mask In masks
                Dim folder As String = If(Directory.Exists(mask), mask, Path.GetDirectoryName(Path.GetFullPath(mask)))
                Dim pattern As String = If(Directory.Exists(mask), "*", Path.GetFileName(mask))
                For Each f In Directory.GetFiles(folder, pattern, If(recurse, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
                    Dim entryName = f.Substring(folder.TrimEnd(Path.DirectorySeparatorChar).Length + 1).Replace(Path.DirectorySeparatorChar, "/"c)
                    If Path.GetFullPath(f) = Path.GetFullPath(archive) Then Continue For
                    If zip.Mode = ZipArchiveMode.Update Then zip.GetEntry(entryName)?.Delete()
                    zip.CreateEntryFromFile(f, entryName)
                    count += 1
                Next
            Next
        End Using
        Return If(count = 0, 10, 0)
    End Function

    Function Unpack(archive As String, dest As String) As Integer
        Using zip = ZipFile.OpenRead(archive)
            For Each entry In zip.Entries
                Dim target = Path.Combine(dest, entry.FullName.Replace("/"c, Path.DirectorySeparatorChar))
                If entry.Name = "" Then Directory.CreateDirectory(target) : Continue For
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                entry.ExtractToFile(target, True)
            Next
        End Using
        Return 0
    End Function
End Module
