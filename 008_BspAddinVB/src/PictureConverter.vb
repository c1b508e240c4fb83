' Converts between .NET images or icons and the COM IPictureDisp that Office ribbon image
' callbacks need, using AxHost's protected shared helpers, which only a subclass can reach.
Imports stdole
Imports System.Drawing

Class PictureConverter
    Inherits System.Windows.Forms.AxHost

    ''' <summary>
    ''' Private constructor, so the class is used only through its shared methods.
    ''' </summary>
    Private Sub New()
        MyBase.New(String.Empty)
    End Sub

    Public Shared Function ImageToPictureDisp(ByVal image As Image) As stdole.IPictureDisp
        Return CType(System.Windows.Forms.AxHost.GetIPictureDispFromPicture(image), stdole.IPictureDisp)
    End Function

    Public Shared Function IconToPictureDisp(ByVal icon As Icon) As stdole.IPictureDisp
        Return ImageToPictureDisp(icon.ToBitmap())
    End Function

    Public Shared Function PictureDispToImage(ByVal picture As IPictureDisp) As Image
        Return System.Windows.Forms.AxHost.GetPictureFromIPicture(picture)
    End Function
End Class
