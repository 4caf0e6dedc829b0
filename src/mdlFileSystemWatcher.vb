''' <summary>
''' Holds one file system watcher that any part of the program can reach.
''' </summary>
Module mdlFileSystemWatcher

    Public FSW As System.IO.FileSystemWatcher

End Module
