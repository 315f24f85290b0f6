' Represents an embedded Flash movie as a page object: it stores the movie file and its playback
' settings, draws a placeholder in the editor and writes the movie into exported HTML and script.
' Init must run first, because it stores the object wrapper, fetches the kernel, builds the
' property class, loads both bitmaps and appends three actions, and later members depend on all of
' these. Load and Save exchange four strings in one fixed order, and the export methods read the
' same public fields. An empty m_filename means no movie, so every export method writes nothing
' and returns True.
Imports KernelManageObject
Imports KernFileIO
Imports LMHypKernelWrp10
Imports System.IO
Imports LMUtilCOM10
Imports System.Windows.Forms
Imports LMWebCreatorKernelRes10
Imports System.Drawing
Imports System.Runtime.InteropServices

Public Class OBJFlash
    Inherits KernelManageObject.CLMManageObject

    ''' <summary>
    ''' Set by Init through GetKernel and used for path conversion, file checks, project import and
    ''' export naming, so it is Nothing until Init has run.
    ''' </summary>
    Private m_kernel As LMHypKernelWrp10.CLMKernel

    ''' <summary>
    ''' Built in Init with the wrapper and this object, and handed out unchanged by
    ''' GetPropertyClass.
    ''' </summary>
    Public m_netcomclass As FlashPropertyClass

    ''' <summary>
    ''' An empty string means no movie. Save stores this as "NULL" so Load can restore it to empty.
    ''' </summary>
    Public m_filename As String = ""
    Public m_autostart As Boolean = True
    Public m_loop As Boolean = True
    Public m_controlbar As Boolean = False
    Public m_overwritebggcolor As Boolean = False
    ''' <summary>
    ''' The exports map 0, 1 and 2 to Low, Medium and High. Any other value emits no quality
    ''' setting.
    ''' </summary>
    Public m_quality As Integer = 2
    ''' <summary>
    ''' The exports map 0 to 3 to ShowAll, NoBorder, ExactFit and NoScale. Any other value emits
    ''' nothing.
    ''' </summary>
    Public m_scale As Integer = 0
    ''' <summary>
    ''' The exports map 0, 1 and 2 to Window, Opaque and Transparent. Draw treats 2 as the case that
    ''' shows no background colour.
    ''' </summary>
    Public m_wmode As Integer = 2
    ''' <summary>
    ''' The exports only write this colour when m_overwritebggcolor is True.
    ''' </summary>
    Public m_bgcolor As Color = Color.Black


    Public m_bmpDraw As Bitmap
    Public m_bmpThumbnail As Bitmap


    ''' <summary>
    ''' Reads the "LMFlash.strings" resources from this class's own assembly, which supply the
    ''' action descriptions and both bitmaps.
    ''' </summary>
    Private m_ResMan As Resources.ResourceManager
    Public Sub New()
        m_ResMan = New Resources.ResourceManager("LMFlash.strings", Me.GetType().Assembly)
    End Sub

    ''' <summary>
    ''' Appends Back, Forward and Rewind to the wrapper's action lists, keeping the name array and
    ''' the description array index-aligned.
    ''' </summary>
    Private Sub AddActions()
        Dim i%
        Dim actionsname$(), actionsdesc$()
        m_objectwrp.GetActionsName(actionsname)
        m_objectwrp.GetActionsDescription(actionsdesc)
        ' Count is one past the last index, so the new entries go at i, i+1 and i+2. For example,
        ' four existing actions give i=4, the arrays are resized to upper bound 6, and slots 4 to
        ' 6 are filled.
        i = actionsname.Count
        ReDim Preserve actionsname(i + 2)
        ReDim Preserve actionsdesc(i + 2)
        actionsname(i) = "Back();"
        actionsdesc(i) = m_ResMan.GetString("RES_BACK")
        actionsname(i + 1) = "Forward();"
        actionsdesc(i + 1) = m_ResMan.GetString("RES_FORWARD")
        actionsname(i + 2) = "Rewind();"
        actionsdesc(i + 2) = m_ResMan.GetString("RES_REWIND")
        m_objectwrp.SetActionsNameDescription(actionsname, actionsdesc)
    End Sub

    Public Overrides Sub Init(objet As Object)
        ' The wrapper must be stored before anything else, because m_objectwrp reads it back from
        ' the base field.
        m_privateobjectwrp = objet
        m_objectwrp.GetKernel(m_kernel)
        m_netcomclass = New FlashPropertyClass(m_objectwrp, Me)
        m_bmpDraw = m_ResMan.GetObject("ImageDraw")
        m_bmpThumbnail = m_ResMan.GetObject("ImageThumbnail")
        ' Magenta pixels in the thumbnail become transparent. The draw bitmap is left unchanged.
        m_bmpThumbnail.MakeTransparent(Color.Magenta)
        AddActions()
        SupportsApparition = True
    End Sub

    Public Overrides ReadOnly Property ObjectName As String
        Get
            If m_objectwrp Is Nothing Then Return ""
            Return m_objectwrp.objectname
        End Get
    End Property

    ''' <summary>
    ''' Returns the base class's stored wrapper as its typed form. It is Nothing before Init, which
    ''' is why ObjectName guards against that case.
    ''' </summary>
    Public ReadOnly Property m_objectwrp As LMHypKernelWrp10.CLMObject
        Get
            Return m_privateobjectwrp
        End Get
    End Property

    Public Property BgColorStr As String
        Get
            ' Produces decimal channels, for example "255,128,0".
            Return m_bgcolor.R & "," & m_bgcolor.G & "," & m_bgcolor.B
        End Get
        Set(value As String)
            Dim tabparams = Split(value, ",")
            ' Each part is converted implicitly to Integer and alpha is forced to 255. A string
            ' with fewer than three comma-separated parts throws.
            m_bgcolor = Color.FromArgb(255, tabparams(0), tabparams(1), tabparams(2))
        End Set
    End Property

    Public Overrides Function Load(fio As KernFileIO.KernFileIO) As Boolean
        Try
            ' Reads four strings in the same order Save writes them. Any exception makes Load
            ' return False, and fields already read keep their new values.
            fio.LoadStringW(m_filename)
            If m_filename = "NULL" Then
                m_filename = ""
            Else
                ' The path stored relative is turned back into an absolute path, then checked
                ' through the kernel, which is given the current page and the object name for its
                ' report.
                m_filename = m_kernel.FileToAbsolutePath(m_filename)
                m_kernel.CheckFile(m_filename, -1, 0, m_kernel.GetCurrentPageFilename, ObjectName, "FLASH:Load - filename not found")
            End If

            Dim strbool$
            fio.LoadStringW(strbool)
            Dim tabmbool() As String = strbool.Split(" ")
            ' The strings "1" and "0" written by Save convert implicitly to True and False.
            m_autostart = tabmbool(0)
            m_loop = tabmbool(1)
            m_controlbar = tabmbool(2)
            m_quality = tabmbool(3)
            fio.LoadStringW(strbool)
            Dim tabmbool2() As String = strbool.Split(" ")
            m_scale = tabmbool2(0)
            m_wmode = tabmbool2(1)
            m_overwritebggcolor = tabmbool2(2)
            fio.LoadStringW(strbool)
            Dim tabmbool3() As String = strbool.Split(" ")
            ' The fourth value on this line is written by Save but ignored here.
            m_bgcolor = Color.FromArgb(255, tabmbool3(0), tabmbool3(1), tabmbool3(2))

        Catch e As Exception
            Return False
        End Try
        Return True
    End Function

    Public Overrides Function SetPageMarkerTag() As String
        Return "FLASH {"
    End Function

    Public Overrides Function Save(fio As KernFileIO.KernFileIO) As Boolean
        Dim ss As String
        ss = m_filename
        If ss = "" Then
            ss = "NULL"
        Else
            ' The file is stored relative to the project so the saved page does not depend on an
            ' absolute location.
            ss = m_kernel.FileToRelatifPath(m_filename)
        End If
        fio.WriteString(ss)
        ' Arithmetic on Booleans uses True as -1, so True * True gives 1 and False * True gives 0.
        ' For example, autostart on, loop on, no control bar and high quality give "1 1 0 2".
        fio.WriteString(m_autostart * True & " " & m_loop * True & " " & m_controlbar * True & " " & m_quality)

        fio.WriteString(m_scale & " " & m_wmode & " " & m_overwritebggcolor * True & " " & 0)
        fio.WriteString(m_bgcolor.R & " " & m_bgcolor.G & " " & m_bgcolor.B & " " & 0)

        Return True
    End Function

    Public Overrides Sub PreSave()
        ' With no file there is nothing to import. Otherwise the file is imported into the project
        ' under "ANIMATIONS" before saving.
        If m_filename = "" Then Return
        m_kernel.ImportFileToProject(m_filename, "ANIMATIONS")
    End Sub

    Public Overrides Sub Draw(graf As Graphics, xi As Integer, yi As Integer, wi As Integer, hi As Integer)
        ' The chosen colour is shown only when transparent mode is off and the colour override is
        ' on. All other cases use a translucent black fill with alpha 70.
        If m_wmode <> 2 And m_overwritebggcolor Then
            Using brush As New SolidBrush(m_bgcolor)
                graf.FillRectangle(brush, xi, yi, wi, hi)
            End Using
        Else
            Using brush As New SolidBrush(Color.FromArgb(70, 0, 0, 0))
                graf.FillRectangle(brush, xi, yi, wi, hi)
            End Using
        End If
        ' Width and height are reduced by one so the right and bottom edges of the border stay
        ' inside the fill area.
        graf.DrawRectangle(Pens.Black, xi, yi, wi - 1, hi - 1)
        ' The icon is centred using the wrapper's stored size, not wi and hi. For example, w=300
        ' and an icon 32 wide give 134.5, which CInt rounds to the even value 134.
        Dim offi = CInt((m_objectwrp.w - m_bmpDraw.Width) / 2 + 0.5)
        Dim offj = CInt((m_objectwrp.h - m_bmpDraw.Height) / 2 + 0.5)
        graf.DrawImage(m_bmpDraw, xi + offi, yi + offj)
    End Sub

    Public Overrides Sub DrawThumbnail(graf As Graphics, wi As Integer, hi As Integer)
        ' The thumbnail is stretched to fill the whole requested area.
        graf.DrawImage(m_bmpThumbnail, 0, 0, wi, hi)
    End Sub

    Public Overrides Function ExportCSSObject(fio As KernFileIO.KernFileIO, strCSSObj As String, strCSSFrame As String, userid As String, zindex As Integer, visible As Boolean, x As Integer, y As Integer, w As Integer, h As Integer) As Boolean
        ' With no movie, no CSS is written, and returning True lets the rest of the export
        ' continue.
        If m_filename.Length = 0 Then Return True
        Return MyBase.ExportCSSObject(fio, strCSSObj, strCSSFrame, userid, zindex, visible, x, y, w, h)
    End Function

    Public Overrides Function ExportHTMLLayoutObjectPre(fio As KernFileIO.KernFileIO, strFrameStart As String, strFrameEnd As String, alt As String, userid As String, ByRef tab As Integer) As Boolean
        If m_filename.Length = 0 Then Return True

        fio.WriteString("<div id='" & userid & "'>")

        If strFrameStart.Count > 0 Then fio.WriteString(strFrameStart)

        Dim w As Integer = m_objectwrp.w
        Dim h As Integer = m_objectwrp.h
        Dim newpathname As String = ""

        ' Paths containing "/" or the kernel's web path are used as they are. Other paths get an
        ' export name from the kernel, and for any return value other than 0 or 1 the target
        ' folder is created and the file copied there.
        If m_filename.IndexOf("/") >= 0 Then
            newpathname = m_filename
        ElseIf m_filename.IndexOf(m_kernel.WebPath) >= 0 Then
            newpathname = m_filename
        Else
            Dim i = m_kernel.GetExportName(m_filename, newpathname)
            If i <> 0 And i <> 1 Then
                Dim fin = New FileInfo(newpathname)
                Directory.CreateDirectory(fin.DirectoryName)
                m_kernel.FCopyCheckDate(m_filename, newpathname)
            End If
        End If
        ' Whichever branch ran, the path is converted to a web-relative form before it is written.
        newpathname = m_kernel.FileToRelatifPathWeb(newpathname)

        ' The same settings are written twice: as PARAM elements of the OBJECT and as attributes
        ' of the nested Embed.
        fio.WriteString("<OBJECT ID='" & userid & "Embed' ")
        fio.WriteString("classid=""clsid:d27cdb6e-ae6d-11cf-96b8-444553540000""")
        fio.WriteString("CODEBASE=""http://fpdownload.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=6,0,0,0""")
        fio.WriteString("LEFT=0")
        fio.WriteString("TOP=0")
        fio.WriteString("WIDTH=" & w)
        fio.WriteString("HEIGHT=" & h)
        fio.WriteString("standby=""Loading FLASH Player components..."">")
        fio.WriteString("<PARAM NAME=""SRC"" value=""" & newpathname & """>")

        If m_autostart = True Then
            fio.WriteString("<PARAM NAME=""PLAY"" value=""true"">")
        Else
            fio.WriteString("<PARAM NAME=""PLAY"" value=""false"">")
        End If
        If m_loop = True Then
            fio.WriteString("<PARAM NAME=""LOOP"" value=""true"">")
        Else
            fio.WriteString("<PARAM NAME=""LOOP"" value=""false"">")
        End If
        If m_controlbar = True Then
            fio.WriteString("<PARAM NAME=""MENU"" value=""true"">")
        Else
            fio.WriteString("<PARAM NAME=""MENU"" value=""false"">")
        End If

        Select Case m_quality
            Case 0
                fio.WriteString("<PARAM NAME=""QUALITY"" value=""Low"">")
            Case 1
                fio.WriteString("<PARAM NAME=""QUALITY"" value=""Medium"">")
            Case 2
                fio.WriteString("<PARAM NAME=""QUALITY"" value=""High"">")
        End Select

        Select Case m_scale
            Case 0
                fio.WriteString("<PARAM NAME=""SCALE"" value=""ShowAll"">")
            Case 1
                fio.WriteString("<PARAM NAME=""SCALE"" value=""NoBorder"">")
            Case 2
                fio.WriteString("<PARAM NAME=""SCALE"" value=""ExactFit"">")
            Case 3
                fio.WriteString("<PARAM NAME=""SCALE"" value=""NoScale"">")
        End Select

        Select Case m_wmode
            Case 0
                fio.WriteString("<PARAM NAME=""WMODE"" value=""Window"">")
            Case 1
                fio.WriteString("<PARAM NAME=""WMODE"" value=""Opaque"">")
            Case 2
                fio.WriteString("<PARAM NAME=""WMODE"" value=""Transparent"">")
        End Select

        If m_overwritebggcolor = True Then
            ' Each channel becomes two hex digits, for example R=10, G=0, B=255 gives "#0A00FF".
            fio.WriteString("<PARAM NAME=""BGCOLOR"" value=""#" & Right("00" & Hex(m_bgcolor.R), 2) & Right("00" & Hex(m_bgcolor.G), 2) & Right("00" & Hex(m_bgcolor.B), 2) & """>")
        End If

        fio.WriteString("<Embed type=""application/x-shockwave-flash"" ")
        fio.WriteString("pluginspage=""http://www.macromedia.com/shockwave/download/"" ")
        fio.WriteString("src=""" & newpathname & """ ")
        fio.WriteString("Name='" & userid & "Embed' ")
        fio.WriteString("LEFT=0 ")
        fio.WriteString("TOP=0 ")
        fio.WriteString("WIDTH=" & w & " ")
        fio.WriteString("HEIGHT=" & h & " ")

        If m_overwritebggcolor = True Then
            fio.WriteString("BGCOLOR=#" & Right("00" & Hex(m_bgcolor.R), 2) & Right("00" & Hex(m_bgcolor.G), 2) & Right("00" & Hex(m_bgcolor.B), 2) & " ")
        End If

        Select Case m_quality
            Case 0
                fio.WriteString("QUALITY=Low ")
            Case 1
                fio.WriteString("QUALITY=Medium ")
            Case 2
                fio.WriteString("QUALITY=High ")
        End Select

        Select Case m_scale
            Case 0
                fio.WriteString("SCALE=ShowAll ")
            Case 1
                fio.WriteString("SCALE=NoBorder ")
            Case 2
                fio.WriteString("SCALE=ExactFit ")
            Case 3
                fio.WriteString("SCALE=NoScale ")
        End Select

        Select Case m_wmode
            Case 0
                fio.WriteString("WMODE=Window ")
            Case 1
                fio.WriteString("WMODE=Opaque ")
            Case 2
                fio.WriteString("WMODE=Transparent ")
        End Select

        If m_autostart = True Then
            fio.WriteString("PLAY=True ")
        Else
            fio.WriteString("PLAY=False ")
        End If
        If m_loop = True Then
            fio.WriteString("LOOP=True ")
        Else
            fio.WriteString("LOOP=False ")
        End If
        If m_controlbar = True Then
            fio.WriteString("MENU=True >")
        Else
            fio.WriteString("MENU=False >")
        End If

        fio.WriteString("</embed>")
        fio.WriteString("</OBJECT>")

        If strFrameEnd.Count > 0 Then fio.WriteString(strFrameEnd)
        fio.WriteString("</div>")
        Return True
    End Function

    ''' <summary>
    ''' Splits the base parameters on commas and passes the first seven unchanged to an LMFlash call
    ''' appended to LMObjects. Fewer than seven parts throw.
    ''' </summary>
    Public Overrides Function ExportToDHTML(fio As KernFileIO.KernFileIO, userid As String, strBaseParam As String) As Boolean
        If m_filename.Length = 0 Then Return True
        Dim tabparams() As String
        tabparams = VBHelpers.LMSplitString(strBaseParam, ",")
        fio.WriteString("LMObjects[objindex++] = LMFlash(" & tabparams(0) & "," & tabparams(1) & "," & tabparams(2) & "," & tabparams(3) & "," & tabparams(4) & "," & tabparams(5) & "," & tabparams(6) & ");")
        Return True
    End Function

    Public Overrides Function GetPresetName() As String
        Return "Flash"
    End Function
    Public Overrides Function GetPropertyClass() As Object
        Return m_netcomclass
    End Function


    Public Overrides Function GetInfo() As String
        ' A file name is returned only for an existing local file. A missing file, any path
        ' starting with "http" in any case, or a file that no longer exists gives an empty string.
        If m_filename = "" Then Return ""
        If m_filename.ToUpper().StartsWith("HTTP") Then Return ""
        If Not File.Exists(m_filename) Then Return ""
        Try
            Dim fin = New FileInfo(m_filename)
            Return fin.Name
        Catch e As Exception
            ' If FileInfo fails, the relative path is returned instead of the bare name.
            Return m_kernel.FileToRelatifPath(m_filename)
        End Try
    End Function

    Public Overrides Sub ShowTabElement(tab As TabPage)
        Dim tabelem As TabFlash
        ' One TabFlash is cached per dllname in m_tabelems. Later calls reuse it and Reset it to
        ' this object, so the panel shows the current object's settings.
        If m_tabelems.ContainsKey(m_objectwrp.dllname) = False Then
            tabelem = New TabFlash(Me, m_objectwrp)
            tabelem.BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Control)
            tabelem.ForeColor = Color.FromKnownColor(System.Drawing.KnownColor.WindowText)
            tabelem.Init()
            m_tabelems.Add(m_objectwrp.dllname, tabelem)
        Else
            tabelem = m_tabelems.Item(m_objectwrp.dllname)
            tabelem.Reset(Me, m_objectwrp)
        End If
        tab.Controls.Add(tabelem)
    End Sub

    Public Overrides Sub SetTabOptions(tab As Object)
        ' The tab is late-bound, so Init is resolved at run time.
        tab.Init(m_objectwrp, "Flash")
        tab.Visible = True
    End Sub

    Public Overrides Sub CopyFrom(obj As CLMManageObject)
        ' The argument must be an OBJFlash or the cast throws. Only the settings are copied, not
        ' the wrapper, kernel or bitmaps, and Color is a structure so it is copied by value.
        Dim ob As OBJFlash = obj
        m_filename = ob.m_filename
        m_autostart = ob.m_autostart
        m_loop = ob.m_loop
        m_controlbar = ob.m_controlbar
        m_overwritebggcolor = ob.m_overwritebggcolor
        m_quality = ob.m_quality
        m_scale = ob.m_scale
        m_wmode = ob.m_wmode
        m_bgcolor = ob.m_bgcolor
    End Sub

    Public Overrides Sub GetDefaultWH(ByRef w As Integer, ByRef h As Integer)
        w = 300
        h = 250
    End Sub

    Public Overrides Function WantDefaultControlBarActions() As Boolean
        Return True
    End Function

    Public Overrides Sub SetTabPosition(tab As Object)
        ' Late-bound call that passes the wrapper with nine fixed flags.
        tab.InitTP(m_objectwrp, True, True, True, False, False, True, True, True, True)
        tab.Visible = True
    End Sub

    Public Overrides Function SupportFileDropped(filename As String) As Boolean
        Dim fin As New FileInfo(filename)
        ' The extension is lowercased, so ".SWF" matches but "movie.swf.bak" does not.
        Dim ext = fin.Extension.ToLower
        ' Comma-separated list of accepted extensions, so more entries can be added to this string
        ' without changing the loop.
        Dim strdef$ = ".swf"
        Dim tabext$()
        tabext = strdef.Split(",")
        For Each s In tabext
            If s = ext Then Return True
        Next
        Return False
    End Function
End Class
