' Plain stand-in for the host program's zoom interface and its event arguments (outside code):
' the members that ACDrawings implements and raises, in the shapes it uses them.

Namespace AspenTech.EDR.Infrastructure.Interfaces

    ''' <summary>A control whose zoom the host drives and hears about.</summary>
    Public Interface IShellZoomable
        Event ShellZoomChanged(ByVal Sender As Object, ByVal e As Events.ShellZoomChangedEventArgs)
        ReadOnly Property SupportsZoom() As Boolean
        Sub Zoom(ByVal oldValue As Double, ByVal newValue As Double)
        Sub ZoomToFit()
        Function GetCurrentZoomFactor() As Double
    End Interface

End Namespace

Namespace AspenTech.EDR.Infrastructure.Events

    ''' <summary>Tells the host the zoom factor that the control has taken on by itself.</summary>
    Public Class ShellZoomChangedEventArgs
        Inherits System.EventArgs

        Public Sub New(ByVal zoomFactor As Double)
            Me.ZoomFactor = zoomFactor
        End Sub

        Public ReadOnly Property ZoomFactor As Double
    End Class

End Namespace
