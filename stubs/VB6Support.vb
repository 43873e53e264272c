' Stand-in for Microsoft.VisualBasic.Compatibility (VB6.Support), which is neither on this machine
' nor served: the two conversions the add-in calls, with a picture that holds its image.
Imports System.Drawing

Namespace Microsoft.VisualBasic.Compatibility.VB6
Public Module Support
    Public Function IconToIPicture(icon As Icon) As stdole.IPictureDisp
        Return New Picture(icon.ToBitmap())
    End Function

    Public Function IPictureDispToImage(picture As stdole.IPictureDisp) As Image
        Return CType(picture, Picture).Image
    End Function
End Module

Public Class Picture
    Implements stdole.IPictureDisp
    Public ReadOnly Property Image As Image
    Public ReadOnly Property Handle As Integer Implements stdole.IPictureDisp.Handle
    Public Property hPal As Integer Implements stdole.IPictureDisp.hPal
    Public ReadOnly Property Type As Short = 1 Implements stdole.IPictureDisp.Type
    Public ReadOnly Property Width As Integer Implements stdole.IPictureDisp.Width
    Public ReadOnly Property Height As Integer Implements stdole.IPictureDisp.Height

    Public Sub New(image As Image)
        Me.Image = image
        Width = image.Width
        Height = image.Height
    End Sub

    Public Sub Render(hdc As Integer, x As Integer, y As Integer, cx As Integer, cy As Integer,
                      xSrc As Integer, ySrc As Integer, cxSrc As Integer, cySrc As Integer,
                      prcWBounds As IntPtr) Implements stdole.IPictureDisp.Render
        ' Not called by the add-in: Inventor draws its button icons itself.
    End Sub
End Class
End Namespace
