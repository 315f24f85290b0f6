' Does the host program's part for one Flash object: Example <file> <folder>
Module Example
    Sub Main(args() As String)
        ' The file to load is args(0) and the folder is args(1). The folder is both the project
        ' folder and, through its web subfolder, the export folder. Fewer than two arguments
        ' throws IndexOutOfRangeException.
        Dim folder = args(1)
        Dim kernel As New CLMKernel(folder, folder & "/web")
        Dim pagefile = folder & "/page.txt"
        ' page.txt is the current page that the kernel reports, and it is also where the settings
        ' are saved and reloaded below.
        kernel.CurrentPage = pagefile
        Dim w, h As Integer
        Dim obj As New OBJFlash
        ' GetDefaultWH fills w and h by reference before the wrapper is built. Those sizes set the
        ' wrapper, the page panel and the whole form layout.
        obj.GetDefaultWH(w, h)
        obj.Init(New CLMObject(kernel, "Flash1", "LMFlash", w, h))
        ' When the object refuses the file, it keeps its default file setting and the window still
        ' opens.
        If obj.SupportFileDropped(args(0)) Then
            ' GetFullPath resolves a relative argument against the current directory. The property
            ' class then writes the result straight into the object's file field.
            obj.GetPropertyClass().FileName = Path.GetFullPath(args(0))
        Else
            Console.WriteLine("Flash refuses " & args(0))
        End If

        ' The tabs run from w+20 to w+360 and the grid from w+370 to w+690, so the extra 720
        ' pixels leave a margin to the right.
        Dim form As New Form With {.Size = New Size(w + 720, h + 120)}
        Dim page As New Panel With {.Bounds = New Rectangle(10, 10, w, h)}
        Dim thumb As New Panel With {.Bounds = New Rectangle(10, h + 20, 32, 32)}
        Dim tabs As New TabControl With {.Bounds = New Rectangle(w + 20, 10, 340, 300)}
        ' The grid and the Flash tab both write into the same object's fields, so an edit in
        ' either shows in the other source's values and on the next repaint.
        Dim grid As New PropertyGrid With {.Bounds = New Rectangle(w + 370, 10, 320, 300), .SelectedObject = obj.GetPropertyClass()}
        tabs.TabPages.Add("Flash")
        tabs.TabPages.Add("Options")
        tabs.TabPages.Add("Position")
        obj.ShowTabElement(tabs.TabPages(0))
        Dim options As New TabOptions, position As New TabPosition
        tabs.TabPages(1).Controls.Add(options)
        tabs.TabPages(2).Controls.Add(position)
        obj.SetTabOptions(options)
        obj.SetTabPosition(position)
        AddHandler page.Paint, Sub(s, e) obj.Draw(e.Graphics, 0, 0, w, h)
        AddHandler thumb.Paint, Sub(s, e) obj.DrawThumbnail(e.Graphics, 32, 32)
        Dim repaint = Sub()
                          form.Text = obj.GetPresetName() & " " & obj.GetInfo()
                          page.Invalidate()
                      End Sub
        repaint()
        ' Edits in the grid or tabs trigger no repaint, so clicking the form or the page refreshes
        ' the title and drawing.
        AddHandler form.Click, Sub() repaint()
        AddHandler page.Click, Sub() repaint()
        form.Controls.AddRange({page, thumb, tabs, grid})
        ' Run blocks until the form closes. Everything after it uses the settings as they stand at
        ' that moment.
        Application.Run(form)

        ' PreSave comes before Save. The tests show it copies an outside file into the project, so
        ' the saved name is relative.
        obj.PreSave()
        Dim fio As New KernFileIO.KernFileIO(pagefile, True)
        obj.Save(fio)
        fio.Close()
        ' A fresh object needs Init with a wrapper before Load, the same order the tests follow.
        Dim reloaded As New OBJFlash
        reloaded.Init(New CLMObject(kernel, "Flash1", "LMFlash", w, h))
        fio = New KernFileIO.KernFileIO(pagefile, False)
        reloaded.Load(fio)
        fio.Close()
        Dim index = folder & "/web/index.html"
        Directory.CreateDirectory(folder & "/web")
        fio = New KernFileIO.KernFileIO(index, True)
        fio.WriteString("<html><head><style>")
        ' The rule places the object at 10,10 with size w by h and z-index 1, matching the page
        ' panel.
        reloaded.ExportCSSObject(fio, "", "", "Flash1", 1, True, 10, 10, w, h)
        fio.WriteString("</style></head><body>")
        reloaded.ExportHTMLLayoutObjectPre(fio, "", "", "", "Flash1", 0)
        fio.WriteString("<script>")
        reloaded.ExportToDHTML(fio, "Flash1", "'Flash1',10,10," & w & "," & h & ",1,true")
        fio.WriteString("</script></body></html>")
        fio.Close()
        Console.WriteLine(pagefile)
        Console.WriteLine(index)
    End Sub
End Module
