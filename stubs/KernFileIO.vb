' Stand-in for the host program's KernFileIO library: a page or export file, read and written a line at a time.
Namespace KernFileIO
    Public Class KernFileIO
        Private m_reader As StreamReader
        Private m_writer As StreamWriter

        Public Sub New(filename As String, write As Boolean)
            If write Then m_writer = New StreamWriter(filename) Else m_reader = New StreamReader(filename)
        End Sub

        ' Reads the next line; Nothing at the end of the file.
        Public Sub LoadStringW(ByRef s As String)
            s = m_reader.ReadLine()
        End Sub

        Public Sub WriteString(s As String)
            m_writer.WriteLine(s)
        End Sub

        Public Sub Close()
            If m_writer IsNot Nothing Then m_writer.Close() Else m_reader.Close()
        End Sub
    End Class
End Namespace
