' My.Resources of this project: the images of frmMessageBox, as blank placeholders.
Namespace My.Resources
    Friend Module Resources
        Friend ReadOnly Property ic_warning_black_24dp_2x As Bitmap = New Bitmap(48, 48)
        Friend ReadOnly Property ic_info_outline_black_24dp_2x As Bitmap = New Bitmap(48, 48)
        Friend ReadOnly Property ic_close_black_24dp_1x As Bitmap = New Bitmap(24, 24)
        Friend ReadOnly Property printer As Bitmap = New Bitmap(24, 24)
    End Module
End Namespace
