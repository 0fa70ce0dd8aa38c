' Exposes the protected AxHost helper that converts a System.Drawing image into an OLE picture
' object, usable for Office ribbon images.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Addin
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class ImageAxHost
    Inherits System.Windows.Forms.AxHost

    Public Sub New()
        MyBase.New(vbNullString)
    End Sub

    Public Shared Function Image_Convert(ByVal image As System.Drawing.Image) As Object
        Return System.Windows.Forms.AxHost.GetIPictureDispFromPicture(image)
    End Function
End Class
End Namespace
