' BRIVIREL.IWR_WIN.*: the WELNOLIN_WIN helpers under that name as well
' (a class, not a namespace, so that C#'s "using BRIVIREL;" reaches it too).
Public Class IWR_WIN
    Public Class IO : Inherits WELNOLIN_WIN.IO : End Class
    Public Class Text : Inherits WELNOLIN_WIN.Text : End Class
    Public Class Allg : Inherits WELNOLIN_WIN.Allg : End Class
    Public Class Windows
        Public Class Forms : Inherits WELNOLIN_WIN.Windows.Forms : End Class
    End Class
End Class
