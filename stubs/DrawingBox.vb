' Plain stand-in for the drawing library's canvas (outside code): it keeps the settings it is
' given, zooms by a transform, saves what it shows and draws nothing itself.

Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace AspenTech.EDR.Drawing

    ''' <summary>The picture formats that DrawingBox.Save writes.</summary>
    Public Enum FileType
        BMP
        PNG
        JPEG
        GIF
        TIFF
        WMP
    End Enum

    Public Class DrawingBox
        Inherits System.Windows.Controls.Canvas

        Public Enum DrawScaleModeConstants
            vbTwips = 1
            vbMillimeters = 6
        End Enum

        Public Enum DrawingOrientation
            Landscape
        End Enum

        Private mBackColor As Color

        ''' <summary>The area the diagram has now, from its top left corner.</summary>
        Public ReadOnly Property ClientRectangle As Rect
            Get
                Return New Rect(0, 0, ActualWidth, ActualHeight)
            End Get
        End Property

        Public Property ScaleMode As DrawScaleModeConstants
        Public Property AutoRedraw As Boolean
        Public Property IsPrinting As Boolean
        Public Property PreferredAspectRatio As Single
        Public Property DiagramWidth As Double
        Public Property DiagramHeight As Double
        Public Property CurrentZoomFactor As Double = 1
        Public Property PreviousZoomFactor As Double = 1
        Public Property ScreenCenter As Point

        ''' <summary>The colour behind the drawing, shown as the canvas background.</summary>
        Public Property BackColor As Color
            Get
                Return mBackColor
            End Get
            Set(ByVal value As Color)
                mBackColor = value
                Background = New SolidColorBrush(value)
            End Set
        End Property

        Public Sub Cls()
            Children.Clear()
        End Sub

        ''' <summary>Sets the drawing library's coordinate window; a stand-in that draws nothing has no use for it.</summary>
        Public Sub Scale(ByVal left As Single, ByVal top As Single, ByVal right As Single, ByVal bottom As Single)
        End Sub

        ''' <summary>This stand-in shows no scroll bars.</summary>
        Public Sub EnableScrollBar(ByVal enable As Boolean)
        End Sub

        ''' <summary>A printer is a device: this stand-in sends nothing to one.</summary>
        Public Sub Print(ByVal orientation As DrawingOrientation)
        End Sub

        ''' <summary>Writes what the canvas shows to fileName in the given format.</summary>
        Public Sub Save(ByVal fileName As String, ByVal type As FileType)
            Dim picture As New RenderTargetBitmap(Math.Max(1, CInt(ActualWidth)), Math.Max(1, CInt(ActualHeight)), 96, 96, PixelFormats.Pbgra32)
            picture.Render(Me)
            Dim encoder As BitmapEncoder
            Select Case type
                Case FileType.BMP : encoder = New BmpBitmapEncoder()
                Case FileType.JPEG : encoder = New JpegBitmapEncoder()
                Case FileType.GIF : encoder = New GifBitmapEncoder()
                Case FileType.TIFF : encoder = New TiffBitmapEncoder()
                Case FileType.WMP : encoder = New WmpBitmapEncoder()
                Case Else : encoder = New PngBitmapEncoder()
            End Select
            encoder.Frames.Add(BitmapFrame.Create(picture))
            Using stream As New FileStream(fileName, FileMode.Create)
                encoder.Save(stream)
            End Using
        End Sub

        Public Sub RefreshDiagramOnSizeChanged()
            InvalidateVisual()
        End Sub

        ''' <summary>Shows the canvas at factor times its size, about centre.</summary>
        Public Sub Zoom(ByVal factor As Double, ByVal centre As Point)
            CurrentZoomFactor = factor
            RenderTransform = New ScaleTransform(factor, factor, centre.X, centre.Y)
        End Sub

        Public Sub ResetZoom()
            PreviousZoomFactor = CurrentZoomFactor
            CurrentZoomFactor = 1
            RenderTransform = Transform.Identity
        End Sub

        ''' <summary>This stand-in shows no scroll bars.</summary>
        Public Sub UpdateHorizontalScrollbarInfo()
        End Sub

        ''' <summary>This stand-in shows no scroll bars.</summary>
        Public Sub UpdateVerticalScrollbarInfo()
        End Sub

        ''' <summary>The host's drawing header fields; this stand-in has none, so it leaves them as they are.</summary>
        Public Shared Sub GetDrawingHeaderInformation(ByRef drawingNumber As String, ByRef heading1 As String, ByRef heading2 As String, ByRef heading3 As String, ByRef partNumber As String, ByRef revision1 As String, ByRef revision2 As String, ByRef revisionDash As String, ByRef scale As String)
        End Sub
    End Class

End Namespace
