' Stand-in for dl.exe, the outside program that Internet Video Manager runs as
' `dl.exe -g URL`: it prints the direct address of the video that the page at
' URL shows, or nothing, a reason on standard error and a non-zero exit code.
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

Module Program

    Function Main(args As String()) As Integer
        If args.Length <> 2 OrElse args(0) <> "-g" Then
            Console.Error.WriteLine("usage: dl -g URL")
            Return 2
        End If
        Try
            Dim page As New Uri(args(1))
            Using response = WebRequest.Create(page).GetResponse()
                If response.ContentType.StartsWith("video/", StringComparison.OrdinalIgnoreCase) Then
                    Console.WriteLine(page.AbsoluteUri)
                    Return 0
                End If
                Dim html = New StreamReader(response.GetResponseStream()).ReadToEnd()
                Dim found = Regex.Match(html, "\b(?:src|href|content)\s*=\s*[""']([^""']+?\.mp4(?:[?#][^""']*)?)[""']", RegexOptions.IgnoreCase)
                If Not found.Success Then
                    Console.Error.WriteLine("no .mp4 address on " & page.AbsoluteUri)
                    Return 1
                End If
                Console.WriteLine(New Uri(page, WebUtility.HtmlDecode(found.Groups(1).Value)).AbsoluteUri)
                Return 0
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("cannot read " & args(1) & ": " & ex.Message)
            Return 1
        End Try
    End Function

End Module
