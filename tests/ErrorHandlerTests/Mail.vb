Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Test helper: reads the messages that the mail server of tests/run wrote to the file named by
''' MAIL_LOG, one line of each message a line, as b'...'.
''' </summary>
Module Mail

    Function Messages() As List(Of String)
        Dim Log As String = File.ReadAllText(Environment.GetEnvironmentVariable("MAIL_LOG"))
        Dim Result As New List(Of String)
        For Each Part As String In Log.Split({"---------- MESSAGE FOLLOWS ----------"}, StringSplitOptions.None).Skip(1)
            Dim Lines = Part.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).TakeWhile(Function(l) l.StartsWith("b"))
            Result.Add(String.Join(vbLf, Lines.Select(Function(l) Regex.Unescape(l.Substring(2, l.Length - 3)))))
        Next
        Return Result
    End Function

    ''' <summary>The messages that arrived since Count messages had.</summary>
    Function Since(ByVal Count As Integer) As List(Of String)
        Return Messages().Skip(Count).ToList()
    End Function

    Function Header(ByVal Message As String, ByVal Name As String) As String
        Return Message.Split(CChar(vbLf)).First(Function(l) l.StartsWith(Name & ": ")).Substring(Name.Length + 2)
    End Function

    ''' <summary>The decoded text of the message's HTML part.</summary>
    Function HtmlBody(ByVal Message As String) As String
        Dim Part As String = Message.Substring(Message.IndexOf("text/html", StringComparison.OrdinalIgnoreCase))
        Dim Headers As String = Part.Substring(0, Part.IndexOf(vbLf & vbLf))
        Dim Body As String = Part.Substring(Headers.Length + 2).Split({vbLf & vbLf}, StringSplitOptions.None)(0)
        If Headers.Contains("base64") Then Return Encoding.UTF8.GetString(Convert.FromBase64String(Body.Replace(vbLf, "")))
        Return Body
    End Function

    Function AttachmentNames(ByVal Message As String) As List(Of String)
        Return Message.Split(CChar(vbLf)).Where(Function(l) l.StartsWith("content-disposition: attachment; filename=")) _
            .Select(Function(l) l.Substring(l.IndexOf("=") + 1)).ToList()
    End Function

End Module
