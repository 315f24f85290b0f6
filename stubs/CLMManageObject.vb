' Stand-in for the host program's KernelManageObject library: the base class of the host's objects.
Namespace KernelManageObject
    Public MustInherit Class CLMManageObject
        ' The object wrapper that the host hands to Init.
        Protected m_privateobjectwrp As Object
        Public SupportsApparition As Boolean
        ' Settings tabs kept by dllname, shared by all objects.
        Protected Shared m_tabelems As New Dictionary(Of String, Object)

        Public MustOverride Sub Init(objet As Object)
        Public MustOverride ReadOnly Property ObjectName As String
        Public MustOverride Function Load(fio As KernFileIO.KernFileIO) As Boolean
        Public MustOverride Function SetPageMarkerTag() As String
        Public MustOverride Function Save(fio As KernFileIO.KernFileIO) As Boolean
        Public MustOverride Sub PreSave()
        Public MustOverride Sub Draw(graf As Drawing.Graphics, xi As Integer, yi As Integer, wi As Integer, hi As Integer)
        Public MustOverride Sub DrawThumbnail(graf As Drawing.Graphics, wi As Integer, hi As Integer)
        Public MustOverride Function ExportHTMLLayoutObjectPre(fio As KernFileIO.KernFileIO, strFrameStart As String, strFrameEnd As String, alt As String, userid As String, ByRef tab As Integer) As Boolean
        Public MustOverride Function ExportToDHTML(fio As KernFileIO.KernFileIO, userid As String, strBaseParam As String) As Boolean
        Public MustOverride Function GetPresetName() As String
        Public MustOverride Function GetPropertyClass() As Object
        Public MustOverride Function GetInfo() As String
        Public MustOverride Sub ShowTabElement(tab As TabPage)
        Public MustOverride Sub SetTabOptions(tab As Object)
        Public MustOverride Sub CopyFrom(obj As CLMManageObject)
        Public MustOverride Sub GetDefaultWH(ByRef w As Integer, ByRef h As Integer)
        Public MustOverride Function WantDefaultControlBarActions() As Boolean
        Public MustOverride Sub SetTabPosition(tab As Object)
        Public MustOverride Function SupportFileDropped(filename As String) As Boolean

        ' Writes the CSS rule of the object's div.
        Public Overridable Function ExportCSSObject(fio As KernFileIO.KernFileIO, strCSSObj As String, strCSSFrame As String, userid As String, zindex As Integer, visible As Boolean, x As Integer, y As Integer, w As Integer, h As Integer) As Boolean
            fio.WriteString("#" & userid & " {position:absolute; left:" & x & "px; top:" & y & "px; width:" & w & "px; height:" & h & "px; z-index:" & zindex & "; visibility:" & If(visible, "visible", "hidden") & ";" & strCSSObj & strCSSFrame & "}")
            Return True
        End Function
    End Class
End Namespace
