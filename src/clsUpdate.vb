' Asks a remote text list whether a newer version of a program exists and returns that version
' string, or an empty string otherwise. The three CheckUpdate overloads take a name and a
' major.minor.build version from their arguments, from an assembly's full name, or from the
' running application, and all of them end in the two-argument overload. That overload refills the
' shared dict through BuildDictionary before NewExists reads it, so this order is required.
Imports System.Net.NetworkInformation

Public Class clsUpdate
    ''' <summary>
    ''' Maps program name to version text and is replaced on every BuildDictionary call.
    ''' </summary>
    Private Shared dict As Dictionary(Of String, String)
    Private Const VersionFile As String = "http://updates.example/Versions.txt"
    Public Shared Function CheckUpdate(ProgName As String, CurrentVersion As String) As String
        Try
            If NetworkInterface.GetIsNetworkAvailable() = False Then
                Return ""
            End If
            If BuildDictionary() = False Then
                Return ""
            End If
            If dict.ContainsKey(ProgName) = False Then
                Return ""
            End If
            ' This is an exact text match. Values such as 1.02.3 against 1.2.3 pass this check,
            ' and NewExists then returns False because all parts are numerically equal.
            If dict(ProgName) = CurrentVersion Then
                Return ""
            End If
            Dim NewVersion As String = dict(ProgName)
            ' Blocks older listed versions. For example, current 2.0.0 with listed 1.9.9 returns
            ' an empty string.
            If NewExists(ProgName, CurrentVersion) = False Then
                Return ""
            End If
            Return NewVersion
        Catch ex As Exception
            clsError.ShowError(ex)
            Return ""
        End Try
    End Function
    Public Shared Function CheckUpdate(assembly As System.Reflection.Assembly) As String
        Dim Elements() As String = assembly.FullName.Split(",")
        Dim ProgName As String = Elements(0)   ' program name in Element 0
        Dim V_Elements() As String = Elements(1).Split("=")
        Dim V_Elements2() As String = V_Elements(1).Split(".")
        Dim CurrentVersion As String = String.Join(".", V_Elements2(0), V_Elements2(1), V_Elements2(2))
        Return CheckUpdate(ProgName, CurrentVersion)
    End Function
    Public Shared Function CheckUpdate() As String
        Dim ver As Version = My.Application.Info.Version
        ' The revision is dropped so that the version matches the three-part entries in the list.
        Dim CurrentVersion As String = $"{ver.Major}.{ver.Minor}.{ver.Build}"
        Return CheckUpdate(My.Application.Info.ProductName, CurrentVersion)
    End Function
    Private Shared Function BuildDictionary() As Boolean
        Dim blnHasContent As Boolean = False
        Try
            dict = New Dictionary(Of String, String)
            Dim wc As New System.Net.WebClient()
            Dim byteStreamReturnValue As IO.Stream
            Try
                wc.Headers.Add("User-Agent: Other")
                byteStreamReturnValue = wc.OpenRead(VersionFile)
            Catch pE As Exception
                ' A failed download returns False silently, unlike errors that occur while
                ' reading.
                Return False
            End Try
            Using sr As New System.IO.StreamReader(byteStreamReturnValue)
                ' ReadLine gives Nothing only at the end of the list, whereas Peek gives -1 as soon as
                ' a read over the network comes back short.
                Dim strLine As String = sr.ReadLine()
                While strLine IsNot Nothing
                    ' Split() with no arguments splits on whitespace, so lines with doubled spaces
                    ' or a third field produce more than two parts and are skipped.
                    Dim strCsv() As String = strLine.Split()
                    If strCsv.Count = 2 Then
                        ' A duplicate name throws here. ShowError then runs, and the entries read
                        ' so far remain in use.
                        dict.Add(strCsv(0), strCsv(1))
                        blnHasContent = True
                    End If
                    strLine = sr.ReadLine()
                End While
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return blnHasContent
    End Function
    Private Shared Function NewExists(ProgName As String, CurrentVersion As String) As Boolean
        Try
            Dim CurrentElements() As String = CurrentVersion.Split(".")
            Dim NetElements() As String = dict(ProgName).Split(".")
            ' Major, minor and build are compared as integers, and the first part that differs
            ' decides. For example, 1.4.9 against 1.10.0 returns True because 4 is less than 10.
            ' Equal versions fall through to False, and non-numeric text throws.
            If CInt(CurrentElements(0)) > CInt(NetElements(0)) Then Return False
            If CInt(CurrentElements(0)) < CInt(NetElements(0)) Then Return True
            If CInt(CurrentElements(1)) > CInt(NetElements(1)) Then Return False
            If CInt(CurrentElements(1)) < CInt(NetElements(1)) Then Return True
            If CInt(CurrentElements(2)) > CInt(NetElements(2)) Then Return False
            If CInt(CurrentElements(2)) < CInt(NetElements(2)) Then Return True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return False
    End Function
End Class
