Imports System
Imports System.Drawing
Imports System.Windows.Forms
Public Class PictureDispConverter
    Inherits System.Windows.Forms.AxHost
    ''' <summary>
    ''' Crear una nueva instancia de la clase PictureDispConverter
    ''' </summary>
    Sub New()
        MyBase.New("59EE46BA-677D-4d20-BF10-8D8067CB8B32")
    End Sub
    ''' <summary>
    ''' Escala la imagen proporcionada, adecuadamente para mostrarla como un icono
    ''' </summary>
    ''' <param name="pImg">
    ''' Imagen de ser transformado.
    ''' </param>
    ''' <returns>
    ''' IPictureDisp
    ''' </returns>
    Public Shared Function ToIPictureDisp(ByVal pImg As Image) As stdole.IPictureDisp
        Dim aBmp As New Bitmap(16, 16)
        Dim g As Graphics = Graphics.FromImage(aBmp)
        g.FillRectangle(Brushes.White, 0, 0, 16, 16)
        g.DrawImage(pImg, 0, 0, 16, 16)
        g.Dispose()
        Return CType(AxHost.GetIPictureFromPicture(aBmp), stdole.IPictureDisp)
    End Function
    ''' <summary>
    ''' Obtiene el canal alfa de la imagen proporcionada y crea una nueva máscara para ser utilizada como botón.
    ''' </summary>
    ''' <param name="pImg">
    ''' Imagen de ser transformado.
    ''' </param>
    ''' <returns>
    ''' IPictureDisp
    ''' </returns>
    Public Shared Function MaskFromImage(ByVal pImg As Image) As stdole.IPictureDisp
        Dim aBmp As New Bitmap(16, 16)
        Dim g As Graphics = Graphics.FromImage(aBmp)
        g.DrawImage(pImg, 0, 0, 16, 16)
        g.Dispose()
        For x As Integer = 0 To 15
            For y As Integer = 0 To 15
                Dim aPixel As Integer = aBmp.GetPixel(x, y).A
                aBmp.SetPixel(x, y, Color.FromArgb(255 - aPixel, 255 - aPixel, 255 - aPixel))
            Next
        Next
        Return CType(AxHost.GetIPictureFromPicture(aBmp), stdole.IPictureDisp)
    End Function
End Class
