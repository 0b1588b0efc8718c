' All checks in one class: they share System.Net.WebRequest.DefaultWebProxy, so they run one by one.
Public Class clsUpdateTests
    ' Starts a stand-in server for the list and points the proxy that clsUpdate's WebClient follows at it.
    Private Shared Function Serve(ParamArray Versions() As String) As VersionListServer
        Dim server As New VersionListServer(Versions)
        WebRequest.DefaultWebProxy = New WebProxy(server.Address)
        Return server
    End Function

    Private Shared Function Check(Versions As String, ProgName As String, CurrentVersion As String) As String
        ' The server is disposed right after the one call, so each Check gets its own port and
        ' proxy setting.
        Using Serve(Versions)
            Return clsUpdate.CheckUpdate(ProgName, CurrentVersion)
        End Using
    End Function

    <Fact>
    Public Sub NewerListedVersionIsReturned()
        Assert.Equal("1.2.0", Check("Prog 1.2.0", "Prog", "1.1.0"))
        ' Expecting 1.10.0 over 1.9.0 requires versions to be compared part by part as numbers; as
        ' text, "1.10.0" would sort before "1.9.0".
        Assert.Equal("1.10.0", Check("Prog 1.10.0", "Prog", "1.9.0"))
        ' A list that arrives in several reads is read to its end.
        Using Serve($"Prog 1.0.0{vbLf}", "Other 2.0.0")
            Assert.Equal("2.0.0", clsUpdate.CheckUpdate("Other", "1.0.0"))
        End Using
    End Sub

    <Fact>
    Public Sub NothingNewerGivesEmpty()
        Assert.Equal("", Check("Prog 1.1.0", "Prog", "1.1.0"))
        Assert.Equal("", Check("Prog 1.5.0", "Prog", "2.0.0"))
        ' Part by part, 9 is less than 10 in the second part, so 1.9.5 is older and nothing is
        ' returned.
        Assert.Equal("", Check("Prog 1.9.5", "Prog", "1.10.0"))
        Assert.Equal("", Check("Other 2.0.0", "Prog", "1.1.0"))
        Assert.Equal("", Check("", "Prog", "1.1.0"))
    End Sub

    <Fact>
    Public Sub UnreachableListGivesEmpty()
        ' The proxy still points at the stopped listener's port, so the request fails, and the
        ' failure must come back as an empty string.
        Serve("Prog 2.0.0").Dispose()
        Assert.Equal("", clsUpdate.CheckUpdate("Prog", "1.0.0"))
    End Sub

    <Fact>
    Public Sub LinesThatAreNotNameAndVersionAreSkipped()
        ' Only two-field lines count: "Prog 2.0.0 beta" has three fields and "Lone" one, so Prog
        ' finds no entry while Other still does.
        Dim Versions As String = $"Prog 2.0.0 beta{vbLf}Lone{vbLf}Other 2.0.0"
        Assert.Equal("", Check(Versions, "Prog", "1.0.0"))
        Assert.Equal("2.0.0", Check(Versions, "Other", "1.0.0"))
    End Sub

    <Fact>
    Public Sub RepeatedChecksAgainstOneListAllAnswer()
        Using Serve("Prog 2.0.0")
            For i As Integer = 1 To 3
                Assert.Equal("2.0.0", clsUpdate.CheckUpdate("Prog", "1.0.0"))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AssemblyIsCheckedByNameAndThreePartVersion()
        Using Serve("DvdpRebootGuard.Tests 1.2.4")
            ' The entry is named after the test assembly, and 1.2.4 comes back only if it is newer
            ' than that assembly's own version.
            Assert.Equal("1.2.4", clsUpdate.CheckUpdate(GetType(clsUpdateTests).Assembly))
        End Using
    End Sub
End Class
