''' <summary>
''' Registers the .raexample extension for the running executable, reports completion through the
''' Associated event, then prints the text of each file named on the command line.
''' </summary>
Module Example
    Private WithEvents App As New Program With {.Path = System.Reflection.Assembly.GetEntryAssembly().Location}

    Sub Main()
        Associate(New FileType With {.Name = "RegistryActionsExample.File", .Extension = ".raexample", .Description = "Example file", .Icon = App.Path & ",0"}, App)
        For Each Contents As String In WriteFileContentsToArray(My.Application.CommandLineArgs)
            Console.Write(Contents)
        Next
    End Sub

    Private Sub App_Associated() Handles App.Associated
        Console.WriteLine("Associated .raexample with " & App.Path)
    End Sub
End Module
