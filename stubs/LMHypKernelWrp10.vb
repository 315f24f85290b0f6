' Stand-in for the host program's LMHypKernelWrp10 library: the object wrapper and the kernel.
' The host's paths are Windows paths, with \ (MONO_IOMAP=all maps them under Mono); / marks a URL.
Namespace LMHypKernelWrp10
    Public Class CLMObject
        Public objectname As String
        Public dllname As String
        Public w As Integer
        Public h As Integer
        Private m_kernel As CLMKernel
        Private m_actionsname() As String = {}
        Private m_actionsdesc() As String = {}

        Public Sub New(kernel As CLMKernel, objectname As String, dllname As String, w As Integer, h As Integer)
            m_kernel = kernel
            Me.objectname = objectname
            Me.dllname = dllname
            Me.w = w
            Me.h = h
        End Sub

        Public Sub GetKernel(ByRef kernel As CLMKernel)
            kernel = m_kernel
        End Sub

        Public Sub GetActionsName(ByRef actionsname() As String)
            actionsname = m_actionsname
        End Sub

        Public Sub GetActionsDescription(ByRef actionsdesc() As String)
            actionsdesc = m_actionsdesc
        End Sub

        Public Sub SetActionsNameDescription(actionsname() As String, actionsdesc() As String)
            m_actionsname = actionsname
            m_actionsdesc = actionsdesc
        End Sub
    End Class

    Public Class CLMKernel
        ' The export folder.
        Public WebPath As String
        Public CurrentPage As String = ""
        Private m_folder As String

        Public Sub New(folder As String, webfolder As String)
            m_folder = HostPath(folder)
            WebPath = HostPath(webfolder)
        End Sub

        Private Shared Function HostPath(folder As String) As String
            Return Path.GetFullPath(folder).Replace("/", "\").TrimEnd("\"c)
        End Function

        Private Shared Function BaseName(filename As String) As String
            Return Path.GetFileName(filename.Replace("\", "/"))
        End Function

        Public Function FileToAbsolutePath(filename As String) As String
            If filename.StartsWith("\") OrElse filename.Contains("/") OrElse filename.Contains(":") Then Return filename
            Return m_folder & "\" & filename
        End Function

        Public Function FileToRelatifPath(filename As String) As String
            If filename.StartsWith(m_folder & "\") Then Return filename.Substring(m_folder.Length + 1)
            Return filename
        End Function

        ' Like FileToRelatifPath, against the export folder, with / as in a URL.
        Public Function FileToRelatifPathWeb(filename As String) As String
            If filename.StartsWith(WebPath & "\") Then filename = filename.Substring(WebPath.Length + 1)
            Return filename.Replace("\", "/")
        End Function

        ' Reports the message when the file is missing.
        Public Function CheckFile(filename As String, kind As Integer, reserved As Integer, pagename As String, objectname As String, message As String) As Boolean
            If File.Exists(filename) Then Return True
            Console.Error.WriteLine(pagename & " " & objectname & ": " & message & " (" & filename & ")")
            Return False
        End Function

        Public Function GetCurrentPageFilename() As String
            Return CurrentPage
        End Function

        ' Copies a file from outside the project into that folder of it, and points filename at the copy.
        Public Sub ImportFileToProject(ByRef filename As String, folder As String)
            If filename.StartsWith(m_folder & "\") OrElse Not File.Exists(filename) Then Return
            Dim target = m_folder & "\" & folder & "\" & BaseName(filename)
            Directory.CreateDirectory(m_folder & "\" & folder)
            File.Copy(filename, target, True)
            filename = target
        End Sub

        ' Gives the file's name in the export, where the project's folders are kept. Returns 0 when
        ' the file is missing, else 2: it is to be copied there.
        Public Function GetExportName(filename As String, ByRef exportname As String) As Integer
            Dim relative = FileToRelatifPath(filename)
            If relative = filename Then relative = BaseName(filename)
            exportname = WebPath & "\" & relative
            Return If(File.Exists(filename), 2, 0)
        End Function

        ' Copies when the target is missing or older.
        Public Sub FCopyCheckDate(source As String, target As String)
            If Not File.Exists(target) OrElse File.GetLastWriteTime(target) < File.GetLastWriteTime(source) Then File.Copy(source, target, True)
        End Sub
    End Class
End Namespace
