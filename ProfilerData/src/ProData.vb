Imports System.ComponentModel
Imports System.Xml

''' <summary>
''' Reads a collection export on a background thread. Load starts the worker, which reports its
''' progress in percent and fills ProfilerDictionary with one clsProfile per DVD, keyed by ID.
''' </summary>
Public Class ProData
    Inherits BackgroundWorker

    Private m_Filename As String
    Private m_ImageDirectory As String

    Public Property ProfilerDictionary As New Dictionary(Of String, clsProfile)

    Public Sub New()
        WorkerReportsProgress = True
    End Sub

    ''' <summary>
    ''' Returns at once; RunWorkerCompleted is raised when the file has been read.
    ''' </summary>
    Public Sub Load(Filename As String, ImageDirectory As String)
        m_Filename = Filename
        m_ImageDirectory = ImageDirectory
        RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' An error stops the reading; RunWorkerCompleted then carries it in e.Error.
    ''' </summary>
    Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
        Dim doc As New XmlDocument
        doc.Load(m_Filename)
        Dim nodes As XmlNodeList = doc.SelectNodes("/Collection/DVD")
        Dim lastPercent As Integer = -1
        For ctr As Integer = 0 To nodes.Count - 1
            Dim Profile As New clsProfile
            Profile.SetProfile(nodes(ctr))
            If m_ImageDirectory <> String.Empty Then Profile.ScanImages(nodes(ctr), m_ImageDirectory)
            ProfilerDictionary(Profile.ID) = Profile
            ' Progress is reported only when the percentage changes.
            Dim percent As Integer = (ctr + 1) * 100 \ nodes.Count
            If percent <> lastPercent Then
                ReportProgress(percent)
                lastPercent = percent
            End If
        Next
    End Sub

End Class
