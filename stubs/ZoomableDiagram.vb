' Plain stand-in for the drawing library's zoomable diagram (outside code): a control that holds
' the DrawingBox it creates and zooms it when the mouse wheel turns over it.

Imports System.Windows.Input

Namespace AspenTech.EDR.Drawing

    Public Class ZoomableDiagram
        Inherits System.Windows.Controls.UserControl

        Private Const WheelStep As Double = 1.1

        ''' <summary>Raised after the diagram has zoomed its DrawingBox by itself.</summary>
        Public Event ZoomChangedEvent(ByVal oldZoomFactor As Double, ByVal newZoomFactor As Double)

        Public Sub New()
            Drawing_Box = New DrawingBox()
            Content = Drawing_Box
        End Sub

        Public ReadOnly Property Drawing_Box As DrawingBox

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseWheelEventArgs)
            MyBase.OnMouseWheel(e)
            Dim oldZoomFactor As Double = Drawing_Box.CurrentZoomFactor
            Dim newZoomFactor As Double = If(e.Delta > 0, oldZoomFactor * WheelStep, oldZoomFactor / WheelStep)
            Drawing_Box.PreviousZoomFactor = oldZoomFactor
            Drawing_Box.Zoom(newZoomFactor, e.GetPosition(Drawing_Box))
            RaiseEvent ZoomChangedEvent(oldZoomFactor, newZoomFactor)
        End Sub
    End Class

End Namespace
