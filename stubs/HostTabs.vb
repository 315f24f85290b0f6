' Stand-ins for the host program's options and position tabs, which the object sets up.
Namespace KernelManageObject
    Public Class TabOptions
        Inherits UserControl

        Public Sub Init(objectwrapper As Object, name As String)
            Controls.Add(New Label With {.Text = name & ": " & objectwrapper.objectname, .AutoSize = True})
        End Sub
    End Class

    Public Class TabPosition
        Inherits UserControl

        ' Each Boolean tells whether one of the position settings may be edited.
        Public Sub InitTP(objectwrapper As Object, ParamArray editable() As Boolean)
            Controls.Add(New Label With {.Text = objectwrapper.w & " x " & objectwrapper.h & ", " & editable.Count(Function(b) b) & " settings", .AutoSize = True})
        End Sub
    End Class
End Namespace
