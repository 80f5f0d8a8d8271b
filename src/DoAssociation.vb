''' <summary>
''' Registers file-type associations in the registry's classes root and copies command-line
''' arguments or file contents into plain arrays. Each Associate overload validates a FileType and
''' then writes four keys in turn: the extension key pointing at the type name, the open command,
''' the description and the default icon. The Program overloads take the executable from App.Path
''' and call App.RaiseAssociated after each type's keys are written. The array helpers turn a
''' ReadOnlyCollection or string array into a String array returned as Array.
''' </summary>
Public Module DoAssociation
    Private Const NullValue As Object = Nothing

    ''' <summary>
    ''' The command value is built as ExeFile, a space, a quoted %l, a space, then ExtraCommands;
    ''' for ExeFile "C:\a.exe" and ExtraCommands "/x" it becomes C:\a.exe "%l" /x, and with no extra
    ''' commands a trailing space remains.
    ''' </summary>
    Public Sub Associate(ByVal Type As FileType, ByVal ExeFile As String, Optional ByVal ExtraCommands As String = Nothing)
        ' When these properties are strings, VB treats an empty string as equal to Nothing, so
        ' empty values fail too; And does not short-circuit, so all four comparisons always run.
        If Not Type.Description = Nothing And Not Type.Extension = Nothing And Not Type.Icon = Nothing And Not Type.Name = Nothing Then
            ' Written first so the extension's default value names the type key that the next
            ' three writes fill in.
            My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Extension).SetValue("", Type.Name, Microsoft.Win32.RegistryValueKind.String)
            My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name & "\shell\open\command").SetValue("", ExeFile & " ""%l"" " & ExtraCommands, Microsoft.Win32.RegistryValueKind.String)
            My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name).SetValue("", Type.Description)
            My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name & "\DefaultIcon").SetValue("", Type.Icon, Microsoft.Win32.RegistryValueKind.String)
        Else
            ' The inner exception's message lists all four property values, one per line, so the
            ' caller can see which one is empty.
            Throw New Exception("One or more of the FileType's properties are invalid. See innerexception for deatails.", New Exception("Type.Name: " & Type.Name & vbCrLf & "Type.Extension: " & Type.Extension & vbCrLf & "Type.Description: " & Type.Description & vbCrLf & "Type.Icon: " & Type.Icon))
        End If
    End Sub
    ''' <summary>
    ''' Same registry writes as the ExeFile overload, except the executable comes from App.Path.
    ''' </summary>
    Public Sub Associate(ByVal Type As FileType, ByVal App As Program, Optional ByVal ExtraCommands As String = Nothing)
        If Not Type.Description = Nothing And Not Type.Extension = Nothing And Not Type.Icon = Nothing And Not Type.Name = Nothing Then
            My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Extension).SetValue("", Type.Name, Microsoft.Win32.RegistryValueKind.String)
            My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name & "\shell\open\command").SetValue("", App.Path & " ""%l"" " & ExtraCommands, Microsoft.Win32.RegistryValueKind.String)
            My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name).SetValue("", Type.Description)
            My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name & "\DefaultIcon").SetValue("", Type.Icon, Microsoft.Win32.RegistryValueKind.String)
            ' Raised only after all four keys are written; a failed write throws before the event.
            App.RaiseAssociated()
        Else
            Throw New Exception("One or more of the FileType's properties are invalid. See innerexception for deatails.", New Exception("Type.Name: " & Type.Name & vbCrLf & "Type.Extension: " & Type.Extension & vbCrLf & "Type.Description: " & Type.Description & vbCrLf & "Type.Icon: " & Type.Icon))
        End If
    End Sub
    ''' <summary>
    ''' Types are processed in array order, and the first invalid entry throws, leaving the keys of
    ''' earlier entries already written.
    ''' </summary>
    Public Sub Associate(ByVal Types() As FileType, ByVal ExeFile As String, Optional ByVal ExtraCommands As String = Nothing)
        For Each Type As FileType In Types
            If Not Type.Description = Nothing And Not Type.Extension = Nothing And Not Type.Icon = Nothing And Not Type.Name = Nothing Then
                My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Extension).SetValue("", Type.Name, Microsoft.Win32.RegistryValueKind.String)
                My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name & "\shell\open\command").SetValue("", ExeFile & " ""%l"" " & ExtraCommands, Microsoft.Win32.RegistryValueKind.String)
                My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name).SetValue("", Type.Description)
                My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name & "\DefaultIcon").SetValue("", Type.Icon, Microsoft.Win32.RegistryValueKind.String)
            Else
                Throw New Exception("One or more of the FileType's properties are invalid. See innerexception for deatails.", New Exception("Type.Name: " & Type.Name & vbCrLf & "Type.Extension: " & Type.Extension & vbCrLf & "Type.Description: " & Type.Description & vbCrLf & "Type.Icon: " & Type.Icon))
            End If
        Next
    End Sub
    ''' <summary>
    ''' RaiseAssociated fires once per successfully written type, so an array of three valid types
    ''' raises it three times.
    ''' </summary>
    Public Sub Associate(ByVal Types() As FileType, ByVal App As Program, Optional ByVal ExtraCommands As String = Nothing)
        For Each Type As FileType In Types
            If Not Type.Description = Nothing And Not Type.Extension = Nothing And Not Type.Icon = Nothing And Not Type.Name = Nothing Then
                My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Extension).SetValue("", Type.Name, Microsoft.Win32.RegistryValueKind.String)
                My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name & "\shell\open\command").SetValue("", App.Path & " ""%l"" " & ExtraCommands, Microsoft.Win32.RegistryValueKind.String)
                My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name).SetValue("", Type.Description)
                My.Computer.Registry.ClassesRoot.CreateSubKey(Type.Name & "\DefaultIcon").SetValue("", Type.Icon, Microsoft.Win32.RegistryValueKind.String)
                App.RaiseAssociated()
            Else
                Throw New Exception("One or more of the FileType's properties are invalid. See innerexception for deatails.", New Exception("Type.Name: " & Type.Name & vbCrLf & "Type.Extension: " & Type.Extension & vbCrLf & "Type.Description: " & Type.Description & vbCrLf & "Type.Icon: " & Type.Icon))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Copies each command into a String array in collection order, with i tracking the target
    ''' index.
    ''' </summary>
    Public Function WriteCommandsToArray(ByVal Commands As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Array
        ' For an empty collection this declares an upper bound of -1, giving a zero-length array.
        Dim ReturnVar(Commands.Count - 1) As String
        Dim i As Integer = 0
        For Each Command As String In Commands
            Try
                ReturnVar(i) = Command
            Catch ex As Exception
                Throw New Exception("Could not write argument #: " & i, ex)
            End Try
            i += 1
        Next
        ' An empty input is replaced by a one-element array holding Nothing, so callers get length
        ' 1 rather than 0 for Count = 0.
        If Commands.Count = 0 Then ReDim ReturnVar(0) : ReturnVar(0) = Nothing
        Return ReturnVar
    End Function
    ''' <summary>
    ''' Reads each path's whole contents into the matching array slot; unlike WriteCommandsToArray,
    ''' an empty input returns a zero-length array.
    ''' </summary>
    Public Function WriteFileContentsToArray(ByVal FilePaths As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Array
        Dim ReturnVar(FilePaths.Count - 1) As String
        Dim i As Integer = 0
        For Each File As String In FilePaths
            Try
                ' Using disposes the reader even when ReadToEnd throws.
                Using Str As New System.IO.StreamReader(File)
                    ReturnVar(i) = Str.ReadToEnd
                End Using
            Catch ex As Exception
                ' Any failure to open or read, not just a missing file, is wrapped with this
                ' message; the original error stays in the inner exception and the remaining files
                ' are not read.
                Throw New Exception("Not a file.", ex)
            End Try
            i += 1
        Next
        Return ReturnVar
    End Function
    ''' <summary>
    ''' Array overload of the collection version with identical reading and error behaviour.
    ''' </summary>
    Public Function WriteFileContentsToArray(ByVal FilePaths() As String) As Array
        Dim ReturnVar(FilePaths.Length - 1) As String
        Dim i As Integer = 0
        For Each File As String In FilePaths
            Try
                Using Str As New System.IO.StreamReader(File)
                    ReturnVar(i) = Str.ReadToEnd
                End Using
            Catch ex As Exception
                Throw New Exception("Not a file.", ex)
            End Try
            i += 1
        Next
        Return ReturnVar
    End Function
End Module
