Namespace Utilities

''' <summary>
''' clsWebUpdater reports the progress of the file being downloaded asynchronously.
''' </summary>
Public Delegate Sub delegateAsyncDownloadUpdate(ByVal strFile As String, ByVal lngBytesReceived As Long, ByVal lngTotalBytes As Long, ByVal intPercent As Integer)

''' <summary>
''' clsWebUpdater reports that an asynchronous download has ended (bAllDownloaded: every file of
''' the manifest arrived).
''' </summary>
Public Delegate Sub delegateAsyncDownloadCompleted(ByVal strFile As String, ByVal bFinished As Boolean, ByVal bAllDownloaded As Boolean)

End Namespace
