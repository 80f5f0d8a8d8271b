''' <summary>
''' Checks that the command-line helpers turn arguments or paths into string arrays, covering plain
''' arguments, file text, missing files and empty input through both the array and
''' ReadOnlyCollection overloads.
''' </summary>
Public Class ArrayTests
    <Fact>
    Public Sub WriteCommandsToArrayGivesTheArguments()
        Assert.Equal(New String() {"a", "b c"}, WriteCommandsToArray(New ReadOnlyCollection(Of String)({"a", "b c"})))
        ' An empty argument list is expected to give a one-element array holding Nothing, not an
        ' empty array.
        Assert.Equal(New String() {Nothing}, WriteCommandsToArray(New ReadOnlyCollection(Of String)(New String() {})))
    End Sub

    <Fact>
    Public Sub WriteFileContentsToArrayGivesEachFilesText()
        Dim First As String = Path.GetTempFileName()
        Dim Second As String = Path.GetTempFileName()
        Try
            ' The line feed checks that each file's text comes back whole, not split into lines.
            File.WriteAllText(First, "first" & vbLf & "text")
            File.WriteAllText(Second, "second")
            Dim Expected As String() = {"first" & vbLf & "text", "second"}
            Assert.Equal(Expected, WriteFileContentsToArray({First, Second}))
            File.WriteAllText(First, Expected(0))
            Assert.Equal(Expected, WriteFileContentsToArray(New ReadOnlyCollection(Of String)({First, Second})))
            File.WriteAllText(First, Expected(0))
        Finally
            File.Delete(First)
            File.Delete(Second)
        End Try
    End Sub

    <Fact>
    Public Sub WriteFileContentsToArrayRejectsAMissingFile()
        ' Built from a fixed name in the temp folder, so the test relies on no such file existing
        ' there.
        Dim Missing As String = Path.Combine(Path.GetTempPath(), "RegistryActionsTestMissing.txt")
        ' Assert.Throws of Exception demands exactly the base Exception type, so the
        ' FileNotFoundException is expected only as the inner exception.
        Dim Thrown As Exception = Assert.Throws(Of Exception)(Sub() WriteFileContentsToArray({Missing}))
        Assert.Equal("Not a file.", Thrown.Message)
        Assert.IsType(Of FileNotFoundException)(Thrown.InnerException)
        Thrown = Assert.Throws(Of Exception)(Sub() WriteFileContentsToArray(New ReadOnlyCollection(Of String)({Missing})))
        Assert.IsType(Of FileNotFoundException)(Thrown.InnerException)
    End Sub

    <Fact>
    Public Sub WriteFileContentsToArrayOfNoPathsIsEmpty()
        Assert.Empty(WriteFileContentsToArray(New String() {}))
        Assert.Empty(WriteFileContentsToArray(New ReadOnlyCollection(Of String)(New String() {})))
    End Sub
End Class
