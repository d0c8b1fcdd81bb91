' Stand-in for the shell's infrastructure library (BelneLia.EDR.Infrastructure): the zoom
' interface and its event arguments, as AcolDrawings and ACDrawings use them.

Namespace Interfaces
    Public Interface IShellZoomable
        Property Enabled() As Boolean
        ReadOnly Property SupportsZoom() As Boolean
        Sub Zoom(ByVal oldValue As Double, ByVal newValue As Double)
        Sub ZoomToFit()
    End Interface
End Namespace

Namespace Events
    Public Class ShellZoomChangedEventArgs
        Inherits System.EventArgs

        Public Sub New(ByVal ZoomToSet As Double)
            Me.ZoomToSet = ZoomToSet
        End Sub

        Public ReadOnly Property ZoomToSet() As Double
    End Class
End Namespace
