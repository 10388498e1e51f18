' Turns HTML into plain words. It removes select, option, script, style and title elements
' together with their contents, drops three entities, and replaces the remaining tags and then
' every non-word character with spaces.
Option Explicit On
Imports System.Text.RegularExpressions

Namespace Searchs
Public Class CleanHtml
    Public Shared Function Clean(ByVal Contents As String) As String
        Dim t As String = ""
        Dim r As New Regex(t, RegexOptions.IgnoreCase)


        Contents = System.Text.RegularExpressions.Regex.Replace(Contents, "<(select|option|script|style|title)(.*?)>((.|\n)*?)</(select|option|script|style|title)>", " ", RegexOptions.IgnoreCase)
        Contents = System.Text.RegularExpressions.Regex.Replace(Contents, "&(nbsp|quot|copy);", "")
        Contents = System.Text.RegularExpressions.Regex.Replace(Contents, "<([\s\S])+?>", " ", RegexOptions.IgnoreCase).Replace("  ", " ")
        ' \W matches anything but letters, digits and underscore, so "l'été, 3€" becomes "l été  3
        ' ".
        Contents = System.Text.RegularExpressions.Regex.Replace(Contents, "\W", " ")

        Return Contents
    End Function
End Class
End Namespace
