Imports System.ComponentModel
Imports System.Threading
Imports ProfilerData

''' <summary>
''' Loads a collection export with ProData, as BoxSetInfo does, and lists its box sets with how
''' many of their children the file holds.
''' </summary>
Module Program

    ''' <summary>
    ''' Load returns at once and the reading runs on a worker thread, so Main waits on Done; without
    ''' the wait, Main would return before anything is printed.
    ''' </summary>
    Sub Main(args As String())
        If args.Length = 0 Then
            Console.Error.WriteLine("Usage: ProfilerDataExample <collection export.xml>")
            ' The process ends here, so args(0) below is only read when an argument was given.
            Environment.Exit(1)
        End If

        Dim Data As New ProData
        Dim Done As New ManualResetEventSlim
        ' The handler is attached before Load starts the worker, so the completion cannot be
        ' missed.
        AddHandler Data.RunWorkerCompleted,
            Sub(sender As Object, e As RunWorkerCompletedEventArgs)
                If e.Error IsNot Nothing Then
                    Console.Error.WriteLine(e.Error.Message)
                    ' The handler sets ExitCode instead of calling Exit, so Done.Set still runs
                    ' and Main returns normally.
                    Environment.ExitCode = 1
                Else
                    PrintBoxSets(Data.ProfilerDictionary)
                End If
                Done.Set()
            End Sub
        ' An empty image directory makes OnDoWork skip ScanImages.
        Data.Load(args(0), String.Empty)
        Done.Wait()
    End Sub

    Private Sub PrintBoxSets(Dict As Dictionary(Of String, clsProfile))
        Console.WriteLine("{0} profiles read.", Dict.Count)
        For Each Profile As clsProfile In Dict.Values
            If Profile.IsBoxSetParent Then
                ' Only child IDs that are keys in the dictionary count; for contents C.1 and C.2
                ' with only C.1 in the file, Held is 1.
                Dim Held As Integer = Profile.BoxSetContents.Count(Function(ID) Dict.ContainsKey(ID))
                Console.WriteLine("#{0} {1}: {2} of {3} children in the file",
                                  Profile.CollectionNumber, Profile.Title, Held, Profile.NumberOfBoxsetChildren)
            End If
        Next
    End Sub

End Module
