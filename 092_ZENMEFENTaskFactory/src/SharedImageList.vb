' Stores the indexes of the folder images from the 16x16 list in ControlsHelper, or -1 when a key
' is absent.
Partial Public Class SharedImageList
    Inherits System.Windows.Forms.UserControl

    Sub New()
        InitializeComponent()

        ControlsHelper.ImgIdx_ClosedFolder = Me.ImageList_16x16.Images.IndexOfKey("closedfolder")
        ControlsHelper.ImgIdx_OpenFolder = Me.ImageList_16x16.Images.IndexOfKey("openfolder")
    End Sub

End Class
