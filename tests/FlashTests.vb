' Each test joins OBJFlash as the host does: stand-in kernel and wrapper, New OBJFlash, Init.
Public Class FlashTests
    ''' <summary>
    ''' The folder name is random, and xUnit builds a new instance for each test, so every test gets
    ''' its own folders.
    ''' </summary>
    Private ReadOnly m_folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly m_kernel As CLMKernel

    Public Sub New()
        ' The in folder holds files from outside the project. The project folder is only created
        ' once a file is imported into it.
        Directory.CreateDirectory(m_folder & "/in")
        m_kernel = New CLMKernel(m_folder & "/project", m_folder & "/project/web")
    End Sub

    Private Function NewFlash() As OBJFlash
        Dim obj As New OBJFlash
        obj.Init(New CLMObject(m_kernel, "Flash1", "LMFlash", 300, 250))
        Return obj
    End Function

    ' A .swf file outside the project.
    Private Function Swf() As String
        File.WriteAllText(m_folder & "/in/movie.swf", "FWS")
        Return m_folder & "/in/movie.swf"
    End Function

    ' Gives back what write wrote into a file.
    Private Function Written(write As Action(Of KernFileIO.KernFileIO)) As String
        ' Every call overwrites the same out.txt, so Loads always reads back what the last Written
        ' call wrote.
        Dim fio As New KernFileIO.KernFileIO(m_folder & "/out.txt", True)
        write(fio)
        fio.Close()
        Return File.ReadAllText(m_folder & "/out.txt")
    End Function

    ' Loads obj from the file that Written wrote.
    Private Function Loads(obj As OBJFlash) As Boolean
        Dim fio As New KernFileIO.KernFileIO(m_folder & "/out.txt", False)
        ' Assigning to the function name sets its result, and Close still runs afterwards.
        Loads = obj.Load(fio)
        fio.Close()
    End Function

    Private Function Html(obj As OBJFlash) As String
        Return Written(Sub(f) obj.ExportHTMLLayoutObjectPre(f, "", "", "", "Flash1", 0))
    End Function

    Private Shared Function Settings(obj As OBJFlash) As String
        ' The colour is compared as an ARGB integer, because Color equality also compares names,
        ' and Color.Red would differ from the same ARGB value.
        Return String.Join("|", obj.m_filename, obj.m_autostart, obj.m_loop, obj.m_controlbar, obj.m_quality, obj.m_scale, obj.m_wmode, obj.m_overwritebggcolor, obj.m_bgcolor.ToArgb())
    End Function

    Private Shared Sub SetOthers(obj As OBJFlash)
        obj.m_autostart = False
        obj.m_controlbar = True
        obj.m_quality = 1
        obj.m_scale = 3
        obj.m_wmode = 0
        obj.m_overwritebggcolor = True
        ' In hex, 10, 200 and 255 are 0A, C8 and FF, which is why the export test expects #0AC8FF.
        obj.m_bgcolor = Color.FromArgb(10, 200, 255)
    End Sub

    <Fact>
    Public Sub InitAppendsTheActions()
        Dim wrp As New CLMObject(m_kernel, "Flash1", "LMFlash", 300, 250)
        ' The wrapper already holds one action, and Init is expected to append three more after
        ' it, keeping it first.
        wrp.SetActionsNameDescription({"Show();"}, {"Shows"})
        Dim obj As New OBJFlash
        obj.Init(wrp)
        Dim names() As String = Nothing, descs() As String = Nothing
        wrp.GetActionsName(names)
        wrp.GetActionsDescription(descs)
        Assert.Equal({"Show();", "Back();", "Forward();", "Rewind();"}, names)
        Assert.Equal(4, descs.Distinct().Count(Function(d) d <> ""))
        Assert.Equal("Shows", descs(0))
    End Sub

    <Fact>
    Public Sub SaveThenLoadGivesBackEverySetting()
        Dim obj = NewFlash()
        obj.m_filename = Swf()
        SetOthers(obj)
        ' PreSave is expected to copy the outside file into the project's ANIMATIONS folder. Save
        ' then writes that relative path, with a backslash, as the first line.
        obj.PreSave()
        Assert.True(File.Exists(m_folder & "/project/ANIMATIONS/movie.swf"))
        Dim page = Written(Sub(f) obj.Save(f))
        Assert.StartsWith("ANIMATIONS\movie.swf" & vbLf, page)
        Dim copy = NewFlash()
        Assert.True(Loads(copy))
        Assert.Equal(Settings(obj), Settings(copy))
        Assert.Equal("movie.swf", copy.GetInfo())

        obj.m_filename = ""
        ' An empty file name is expected to be saved as NULL and to load back as an empty string.
        Assert.StartsWith("NULL" & vbLf, Written(Sub(f) obj.Save(f)))
        Assert.True(Loads(copy))
        Assert.Equal("", copy.m_filename)
    End Sub

    <Fact>
    Public Sub LoadFailsOnALineItCannotRead()
        ' The x is not a number. In the second file the lines end early, so LoadStringW yields
        ' Nothing. Load is expected to fail in both cases.
        File.WriteAllLines(m_folder & "/out.txt", {"NULL", "1 x 0 2", "0 0 0 0", "0 0 0 0"})
        Assert.False(Loads(NewFlash()))
        File.WriteAllLines(m_folder & "/out.txt", {"NULL", "1 1 0 2"})
        Assert.False(Loads(NewFlash()))
    End Sub

    <Fact>
    Public Sub DrawShowsTheBackgroundColourOnlyWhenNotTransparent()
        Dim obj = NewFlash()
        obj.m_overwritebggcolor = True
        obj.m_bgcolor = Color.Red
        obj.m_wmode = 1
        Using bmp As New Bitmap(300, 250), graf = Graphics.FromImage(bmp)
            obj.Draw(graf, 0, 0, 300, 250)
            Assert.Equal(Color.Black.ToArgb(), bmp.GetPixel(0, 0).ToArgb())
            ' (300−64)/2 = 118, so column 118 is the image's first column and column 117 is the
            ' background colour.
            Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(117, 125).ToArgb())
            ' The 64-pixel image is centred on the object's 300 by 250.
            Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(118, 125).ToArgb())
            obj.m_wmode = 2
            ' Clearing to transparent leaves only what Draw paints in transparent mode: a
            ' translucent black instead of the red background.
            graf.Clear(Color.Transparent)
            obj.Draw(graf, 0, 0, 300, 250)
            Assert.Equal(Color.FromArgb(70, 0, 0, 0).ToArgb(), bmp.GetPixel(5, 5).ToArgb())
        End Using
        Using bmp As New Bitmap(16, 16), graf = Graphics.FromImage(bmp)
            obj.DrawThumbnail(graf, 16, 16)
            Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(8, 8).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub GetInfoNamesOnlyAnExistingFile()
        Dim obj = NewFlash()
        Assert.Equal("", obj.GetInfo())
        obj.m_filename = Swf()
        Assert.Equal("movie.swf", obj.GetInfo())
        obj.m_filename = "http://example.org/movie.swf"
        Assert.Equal("", obj.GetInfo())
        obj.m_filename = m_folder & "/in/missing.swf"
        Assert.Equal("", obj.GetInfo())
    End Sub

    <Fact>
    Public Sub PublishWritesTheObjectItsRuleAndItsScript()
        Dim obj = NewFlash()
        obj.m_filename = Swf()
        ' The file is imported before SetOthers, so settings changed after PreSave still reach the
        ' export.
        obj.PreSave()
        SetOthers(obj)
        obj.m_quality = 0
        Dim page = Html(obj)
        ' Export is expected to copy the file into the web folder under the same relative path it
        ' has in the project.
        Assert.True(File.Exists(m_folder & "/project/web/ANIMATIONS/movie.swf"))
        Assert.StartsWith("<div id='Flash1'>" & vbLf & "<OBJECT ID='Flash1Embed' ", page)
        ' Quality 0 gives Low, scale 3 gives NoScale and window mode 0 gives Window. With
        ' autostart False, PLAY is false, and with the control bar on, MENU is True.
        For Each s In {"<PARAM NAME=""SRC"" value=""ANIMATIONS/movie.swf"">", "<PARAM NAME=""PLAY"" value=""false"">", "<PARAM NAME=""QUALITY"" value=""Low"">", "<PARAM NAME=""SCALE"" value=""NoScale"">", "<PARAM NAME=""WMODE"" value=""Window"">", "<PARAM NAME=""BGCOLOR"" value=""#0AC8FF"">", "<Embed type=", "src=""ANIMATIONS/movie.swf""", "BGCOLOR=#0AC8FF ", "MENU=True >", "</OBJECT>" & vbLf & "</div>"}
            Assert.Contains(s, page)
        Next
        Assert.Equal("#Flash1 {position:absolute; left:10px; top:20px; width:300px; height:250px; z-index:3; visibility:visible;}" & vbLf, Written(Sub(f) obj.ExportCSSObject(f, "", "", "Flash1", 3, True, 10, 20, 300, 250)))
        ' The base parameter ends with ",0", and the expected call leaves that last field out.
        Assert.Equal("LMObjects[objindex++] = LMFlash('Flash1',10,20,300,250,3,1);" & vbLf, Written(Sub(f) obj.ExportToDHTML(f, "Flash1", "'Flash1',10,20,300,250,3,1,0")))
    End Sub

    <Fact>
    Public Sub AnObjectWithNoFilePublishesNothing()
        Dim obj = NewFlash()
        Assert.Equal("", Html(obj))
        ' The test expects no rule at all without a file, although the CSS method in the
        ' KernelManageObject base class writes one unconditionally.
        Assert.Equal("", Written(Sub(f) obj.ExportCSSObject(f, "", "", "Flash1", 3, True, 10, 20, 300, 250)))
        Assert.Equal("", Written(Sub(f) obj.ExportToDHTML(f, "Flash1", "'Flash1',10,20,300,250,3,1")))
    End Sub

    <Fact>
    Public Sub CopyFromTakesEverySetting()
        Dim obj = NewFlash()
        obj.m_filename = Swf()
        SetOthers(obj)
        Dim copy = NewFlash()
        copy.CopyFrom(obj)
        Assert.Equal(Settings(obj), Settings(copy))
    End Sub

    <Fact>
    Public Sub DropTakesSwfFilesOnly()
        Dim obj = NewFlash()
        ' The extension check is expected to ignore case and to look only at the last extension.
        Assert.True(obj.SupportFileDropped("/tmp/movie.SWF"))
        Assert.False(obj.SupportFileDropped("/tmp/movie.swf.png"))
    End Sub

    <Fact>
    Public Sub PropertiesSetWhatTheObjectExports()
        Dim obj = NewFlash()
        Dim props As FlashPropertyClass = obj.GetPropertyClass()
        props.FileName = Swf()
        props.AutoStart = False
        props.Loop = False
        props.ControlBar = True
        props.Quality = 1
        props.Scale = 3
        props.WindowMode = 0
        props.OverwriteBgColor = True
        props.BgColor = "255,128,0"
        ' 255,128,0 gives 0xFFFF8000, which is -32768 as a signed ARGB integer.
        Assert.Equal(m_folder & "/in/movie.swf|False|False|True|1|3|0|True|-32768", Settings(obj))
        Assert.Contains("<PARAM NAME=""BGCOLOR"" value=""#FF8000"">", Html(obj))
        Assert.Equal("255,128,0", props.BgColor)
        Assert.Throws(Of IndexOutOfRangeException)(Sub() props.BgColor = "1,2")
    End Sub

    <Fact>
    Public Sub TheTabEditsTheObjectItShows()
        Dim first = NewFlash(), second = NewFlash()
        second.m_quality = 0
        Dim page As New TabPage
        first.ShowTabElement(page)
        Dim tab As TabFlash = page.Controls(0)
        tab.Controls.OfType(Of TextBox)().First().Text = Swf()
        ' The first ComboBox is the quality list, because Init adds it before the scale and
        ' window-mode lists.
        tab.Controls.OfType(Of ComboBox)().First().SelectedIndex = 1
        tab.Controls.OfType(Of CheckBox)().First(Function(c) c.Text = "Loop").Checked = False
        Dim export = Html(first)
        Assert.Contains("<PARAM NAME=""SRC"" value=""", export)
        Assert.Contains("<PARAM NAME=""QUALITY"" value=""Medium"">", export)
        Assert.Contains("<PARAM NAME=""LOOP"" value=""false"">", export)

        Dim page2 As New TabPage
        second.ShowTabElement(page2)
        ' The same tab instance is expected to be reused for the second object. It is reset to
        ' show that object's quality, and later edits reach only that object.
        Assert.Same(tab, page2.Controls(0))
        Assert.Equal(0, tab.Controls.OfType(Of ComboBox)().First().SelectedIndex)
        tab.Controls.OfType(Of ComboBox)().First().SelectedIndex = 2
        Assert.Equal(2, second.m_quality)
        Assert.Equal(1, first.m_quality)
        Assert.Equal("", second.m_filename)
    End Sub
End Class
