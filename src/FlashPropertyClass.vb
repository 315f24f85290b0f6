' The Flash object's settings as properties, for the host program's property panel.
Public Class FlashPropertyClass
    Private m_obj As OBJFlash

    Public Sub New(objectwrp As LMHypKernelWrp10.CLMObject, obj As OBJFlash)
        m_obj = obj
    End Sub

    Public Property FileName As String
        Get
            ' Every property reads and writes the object's own fields with no copy and no checks.
            ' A grid edit is therefore seen at once by the Flash tab, by Save and by the exports.
            Return m_obj.m_filename
        End Get
        Set(value As String)
            m_obj.m_filename = value
        End Set
    End Property

    Public Property AutoStart As Boolean
        Get
            Return m_obj.m_autostart
        End Get
        Set(value As Boolean)
            m_obj.m_autostart = value
        End Set
    End Property

    Public Property [Loop] As Boolean
        Get
            Return m_obj.m_loop
        End Get
        Set(value As Boolean)
            m_obj.m_loop = value
        End Set
    End Property

    Public Property ControlBar As Boolean
        Get
            Return m_obj.m_controlbar
        End Get
        Set(value As Boolean)
            m_obj.m_controlbar = value
        End Set
    End Property

    ' 0 Low, 1 Medium, 2 High.
    Public Property Quality As Integer
        Get
            ' This is the same index the Flash tab's Quality list uses. A test expects 1 to export
            ' as Medium.
            Return m_obj.m_quality
        End Get
        Set(value As Integer)
            m_obj.m_quality = value
        End Set
    End Property

    ' 0 Show all, 1 No border, 2 Exact fit, 3 No scale.
    Public Property Scale As Integer
        Get
            Return m_obj.m_scale
        End Get
        Set(value As Integer)
            m_obj.m_scale = value
        End Set
    End Property

    ' 0 Window, 1 Opaque, 2 Transparent.
    Public Property WindowMode As Integer
        Get
            Return m_obj.m_wmode
        End Get
        Set(value As Integer)
            m_obj.m_wmode = value
        End Set
    End Property

    Public Property OverwriteBgColor As Boolean
        Get
            Return m_obj.m_overwritebggcolor
        End Get
        Set(value As Boolean)
            m_obj.m_overwritebggcolor = value
        End Set
    End Property

    ' "R,G,B"
    Public Property BgColor As String
        Get
            ' Unlike the other properties, this one goes through the object's BgColorStr
            ' conversion instead of a field.
            Return m_obj.BgColorStr
        End Get
        Set(value As String)
            ' A test sets "255,128,0", expects the stored ARGB to be -32768 (0xFFFF8000) and the
            ' export to be #FF8000. It also expects "1,2" to throw IndexOutOfRangeException.
            m_obj.BgColorStr = value
        End Set
    End Property
End Class
