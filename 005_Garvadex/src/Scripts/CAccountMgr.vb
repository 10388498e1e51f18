' Reads an account file into an array of CAccount, one per bracketed header. Each "[name]" line
' closes the account being filled and opens a new one, whose following lines go to its r_WriteVal;
' "[eof]" closes the current account and ignores lines until the next header.
Namespace Scripts
Public Class CAccountMgr
    Public Shared Function GetAccounts(ByVal FilePath As String) As CAccount()
        Console.WriteLine("Loading " & FilePath)
        Dim CurrentProfile As CAccount = Nothing
        Dim accounts(-1) As CAccount


        Dim line As String
        Dim started As Boolean = False
        Dim I As Integer


        I = FreeFile()
        FileOpen(I, FilePath, OpenMode.Input)
        While Not EOF(I)
            Dim ligne As String = LineInput(I).Replace(Chr(34), "")
            ' With no initializer, this local keeps its value across loop passes, so it counts
            ' file lines from 1.
            Dim currentLine As Integer
            currentLine += 1
            line = RemoveComments(ligne.Trim.ToLower)
            If Left(line, 1) = "[" Then
                If Not CurrentProfile Is Nothing Then
                    ReDim Preserve accounts(UBound(accounts) + 1)

                    accounts(UBound(accounts)) = CurrentProfile
                    CurrentProfile = Nothing
                End If
                If line.ToLower.Trim <> "[eof]" Then
                    CurrentProfile = New CAccount
                    ' The name comes from the raw line with its first character dropped and every
                    ' "]" removed, then trimmed and lowercased.
                    CurrentProfile.Account = RemoveComments(ligne).Trim.Substring(1).Replace("]", "").Trim.ToLower
                    started = True
                Else
                    started = False
                End If
            Else
                If Not CurrentProfile Is Nothing Then
                    If started Then
                        If line.Trim <> "" Then
                            CurrentProfile.r_WriteVal(RemoveComments(ligne.Trim), currentLine)
                        End If
                    End If
                End If
            End If
        End While
        FileClose(I)
        ' The last account has no later header to close it, so it is appended here; an empty file
        ' returns an empty array.
        If Not CurrentProfile Is Nothing Then
            ReDim Preserve accounts(UBound(accounts) + 1)
            accounts(UBound(accounts)) = CurrentProfile
            CurrentProfile = Nothing
        End If
        Return accounts

    End Function
End Class
End Namespace
