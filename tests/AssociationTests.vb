''' <summary>
''' Writes test associations into HKEY_CLASSES_ROOT and reads them back, checking the extension key,
''' description, icon and open command for single types, arrays and Program targets whose Associated
''' event is counted. Dispose deletes the keys for test numbers one to five after each test, so
''' every test must keep to those numbers.
''' </summary>
Public Class AssociationTests
    Implements IDisposable

    ''' <summary>
    ''' Incremented by the handler that CountingProgram attaches; each test gets a fresh instance,
    ''' so it starts at zero.
    ''' </summary>
    Private Associations As Integer

    Private Shared Function TestType(ByVal Number As Integer, Optional ByVal Icon As String = "test.ico") As FileType
        Return New FileType With {.Name = "RegistryActionsTest" & Number, .Extension = ".ratest" & Number, .Description = "Test file " & Number, .Icon = Icon}
    End Function

    ''' <summary>
    ''' Returns Nothing when the key is missing, which lets tests assert that nothing was written.
    ''' </summary>
    Private Shared Function ReadDefault(ByVal Key As String) As Object
        Using Opened As RegistryKey = Registry.ClassesRoot.OpenSubKey(Key)
            If Opened Is Nothing Then Return Nothing
            Return Opened.GetValue("")
        End Using
    End Function

    Private Shared Sub AssertWritten(ByVal Type As FileType, ByVal Command As String)
        Assert.Equal(Type.Name, ReadDefault(Type.Extension))
        ' The expected command is the path, a space, the quoted %l placeholder, a space and the
        ' extra arguments, so an empty argument list leaves a trailing space.
        Assert.Equal(Command, ReadDefault(Type.Name & "\shell\open\command"))
        Assert.Equal(Type.Description, ReadDefault(Type.Name))
        Assert.Equal(Type.Icon, ReadDefault(Type.Name & "\DefaultIcon"))
    End Sub

    Private Function CountingProgram() As Program
        Dim App As New Program With {.Path = "/opt/test/app.exe"}
        AddHandler App.Associated, Sub() Associations += 1
        Return App
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Number As Integer = 1 To 5
            ' The False argument lets a key that was never created be skipped without an error.
            Registry.ClassesRoot.DeleteSubKeyTree(".ratest" & Number, False)
            Registry.ClassesRoot.DeleteSubKeyTree("RegistryActionsTest" & Number, False)
        Next
    End Sub

    <Fact>
    Public Sub AssociateWithExeFileWritesFourValues()
        Associate(TestType(1), "/opt/test/app.exe", "/x")
        AssertWritten(TestType(1), "/opt/test/app.exe ""%l"" /x")
    End Sub

    <Fact>
    Public Sub AssociateArrayWithExeFileWritesEachType()
        Associate({TestType(1), TestType(2)}, "/opt/test/app.exe")
        AssertWritten(TestType(1), "/opt/test/app.exe ""%l"" ")
        AssertWritten(TestType(2), "/opt/test/app.exe ""%l"" ")
    End Sub

    <Fact>
    Public Sub AssociateWithProgramWritesPathAndRaisesAssociated()
        Associate(TestType(1), CountingProgram(), "/x")
        AssertWritten(TestType(1), "/opt/test/app.exe ""%l"" /x")
        Assert.Equal(1, Associations)
    End Sub

    <Fact>
    Public Sub AssociateArrayWithProgramRaisesAssociatedForEachType()
        Associate({TestType(1), TestType(2)}, CountingProgram())
        AssertWritten(TestType(1), "/opt/test/app.exe ""%l"" ")
        AssertWritten(TestType(2), "/opt/test/app.exe ""%l"" ")
        Assert.Equal(2, Associations)
    End Sub

    <Fact>
    Public Sub InvalidTypeThrowsWithEachValueListed()
        Dim Invalid As FileType = TestType(1, "x.ico")
        ' With an empty description, the type is expected to be rejected before anything is
        ' written, and the inner message lists all four properties one per line, the blank one
        ' included.
        Invalid.Description = ""
        Dim Thrown As Exception = Assert.Throws(Of Exception)(Sub() Associate(Invalid, "/opt/test/app.exe"))
        Assert.StartsWith("One or more of the FileType's properties are invalid.", Thrown.Message)
        Assert.Equal("Type.Name: RegistryActionsTest1" & vbCrLf & "Type.Extension: .ratest1" & vbCrLf & "Type.Description: " & vbCrLf & "Type.Icon: x.ico", Thrown.InnerException.Message)
        Assert.Null(ReadDefault(".ratest1"))
        Assert.Throws(Of Exception)(Sub() Associate(Invalid, CountingProgram()))
        Assert.Equal(0, Associations)
    End Sub

    <Fact>
    Public Sub InvalidTypeInArrayKeepsTheTypesBeforeIt()
        Dim Invalid As FileType = TestType(2)
        Invalid.Name = Nothing
        ' Types are expected to be handled in order: the first is written, the invalid second
        ' stops the call, and the third is never reached.
        Assert.Throws(Of Exception)(Sub() Associate({TestType(1), Invalid, TestType(3)}, "/opt/test/app.exe"))
        AssertWritten(TestType(1), "/opt/test/app.exe ""%l"" ")
        Assert.Null(ReadDefault(".ratest3"))
        Dim Thrown As Exception = Assert.Throws(Of Exception)(Sub() Associate({TestType(4), Invalid, TestType(5)}, CountingProgram()))
        Assert.EndsWith("Type.Icon: test.ico", Thrown.InnerException.Message)
        AssertWritten(TestType(4), "/opt/test/app.exe ""%l"" ")
        Assert.Null(ReadDefault(".ratest5"))
        ' Only TestType(4) was associated before the failure, so the event is expected to have
        ' been raised once.
        Assert.Equal(1, Associations)
    End Sub
End Class
