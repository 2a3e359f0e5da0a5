Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.IO
Imports System.Threading

Public Class ProDataTests

    ''' <summary>
    ''' Loads the file as MainWindow does and waits for RunWorkerCompleted, which hands back the
    ''' load's error in Failure.
    ''' </summary>
    Private Shared Function LoadFile(Filename As String, Progress As ConcurrentBag(Of Integer), Optional ByRef Failure As Exception = Nothing) As ProData
        Dim Data As New ProData
        Dim Done As New ManualResetEventSlim
        Dim Completed As RunWorkerCompletedEventArgs = Nothing
        ' The progress and completion handlers may run on pool threads, so the percentages go into
        ' a ConcurrentBag.
        AddHandler Data.ProgressChanged, Sub(sender As Object, e As ProgressChangedEventArgs) Progress.Add(e.ProgressPercentage)
        AddHandler Data.RunWorkerCompleted,
            Sub(sender As Object, e As RunWorkerCompletedEventArgs)
                Completed = e
                Done.Set()
            End Sub
        Data.Load(Filename, "")
        ' The wait has a thirty-second limit, so a worker that never completes fails the test
        ' instead of blocking it.
        Assert.True(Done.Wait(TimeSpan.FromSeconds(30)))
        ' The handler sets Completed before Done.Set, so it holds the completion arguments once
        ' the wait has returned.
        Failure = Completed.Error
        Return Data
    End Function

    <Fact>
    Public Sub LoadReadsEveryProfileUnderItsIdAndReportsProgress()
        Dim Filename As String = Path.GetTempFileName()
        ' Four DVDs make OnDoWork compute (ctr + 1) * 100 \ 4, which gives 25, 50, 75 and 100.
        File.WriteAllText(Filename, "<Collection>" & Dvd("P.1", Contents:={"C.1", "C.2"}) &
                          Dvd("C.1", Parent:="P.1") & Dvd("C.2", Parent:="P.1") & Dvd("C.3") & "</Collection>")
        Dim Progress As New ConcurrentBag(Of Integer)

        Dim Data As ProData = LoadFile(Filename, Progress)

        ' The keys are sorted because a Dictionary's order is not part of its contract.
        Assert.Equal({"C.1", "C.2", "C.3", "P.1"}, Data.ProfilerDictionary.Keys.OrderBy(Function(k) k))
        Assert.Equal({"C.1", "C.2"}, Data.ProfilerDictionary("P.1").BoxSetContents)
        ' Progress events are posted to the thread pool and may arrive after completion.
        Assert.True(SpinWait.SpinUntil(Function() Progress.Contains(100), TimeSpan.FromSeconds(10)))
        ' The bag keeps no order, so it is sorted first; each percentage appears once because only
        ' changes are reported.
        Assert.Equal({25, 50, 75, 100}, Progress.OrderBy(Function(p) p))
        File.Delete(Filename)
    End Sub

    <Fact>
    Public Sub LoadOfAFileThatIsNotThereEndsWithItsErrorAndAnEmptyDictionary()
        Dim Failure As Exception = Nothing
        ' The GUID gives a file name that doesn't exist.
        Dim Data As ProData = LoadFile(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml"), New ConcurrentBag(Of Integer), Failure)

        ' XmlDocument.Load throws inside OnDoWork, and BackgroundWorker passes that exception on
        ' as e.Error.
        Assert.IsType(Of FileNotFoundException)(Failure)
        ' The load fails before any DVD is read, so nothing was added to the dictionary.
        Assert.Empty(Data.ProfilerDictionary)
    End Sub

End Class
