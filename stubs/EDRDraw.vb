' Plain stand-in for the drawing library's drawing class (outside code): it keeps the settings it
' is given and hands out handles for files, pens, brushes and fonts, but draws nothing.

Imports AspenTech.EDR.Drawing

Namespace ATVDrawUtils

    ''' <summary>
    ''' Each call that returns a handle (CreateFile, CloseFile, PenCreate, BrushCreate and CharSize)
    ''' takes the next value of one counter that starts at 1, so the handles are distinct but stand
    ''' for no real object. Selecting, deleting and all drawing and text calls do nothing. DrawLogo
    ''' and the printing and clipboard calls always return 0.
    ''' </summary>
    Public Class EDRDraw

        Public Const PS_DASHDOT As Short = 3

        Private mLastHandle As Integer

        ''' <summary>The library draws onto box; this stand-in draws nothing.</summary>
        Public Sub New(ByVal box As DrawingBox)
        End Sub

        ''' <summary>Non-zero while drawing goes to a DXF file.</summary>
        Public Property DXF As Integer
        Public Property drawingType As Integer
        Public Property TextHeight As Single
        Public Property TextRotation As Single
        Public Property DXFTextHeight As Single
        Public Property DXFTextRot As Single

        Private Function NewHandle() As Integer
            mLastHandle += 1
            Return mLastHandle
        End Function

        ''' <summary>Starts a picture, in memory or in fileName (this stand-in writes none), and returns its handle.</summary>
        Public Function CreateFile(Optional ByVal fileName As String = "") As Integer
            Return NewHandle()
        End Function

        ''' <summary>Ends the picture and returns the handle of the finished picture.</summary>
        Public Function CloseFile() As Integer
            Return NewHandle()
        End Function

        Public Function PenCreate(ByVal style As Integer, ByVal width As Integer, ByVal colour As Integer) As Integer
            Return NewHandle()
        End Function

        Public Function BrushCreate(ByVal colour As Integer) As Integer
            Return NewHandle()
        End Function

        Public Function CharSize(ByVal size As Short, ByVal angle As Short) As Integer
            Return NewHandle()
        End Function

        ''' <summary>Has no logo to draw, so returns 0.</summary>
        Public Function DrawLogo(ByVal left As Single, ByVal top As Single, ByVal right As Single, ByVal bottom As Single) As Integer
            Return 0
        End Function

        Public Sub ObjectSelect(ByVal handle As Integer)
        End Sub

        Public Sub ObjectDelete(ByVal handle As Integer)
        End Sub

        Public Sub DeleteFile(ByVal picture As Integer)
        End Sub

        Public Sub DrawLine(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        End Sub

        Public Sub DashLine(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        End Sub

        Public Sub DrawBox(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        End Sub

        Public Sub DrawBoxFilled(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        End Sub

        Public Sub DrawPolygon(ByVal count As Integer, ByVal xs() As Single, ByVal ys() As Single)
        End Sub

        Public Sub DrawEllipse(ByVal style As Integer, ByVal radiusX As Single, ByVal radiusY As Single, ByVal startAngle As Single, ByVal endAngle As Single, ByVal xCentre As Single, ByVal yCentre As Single)
        End Sub

        Public Sub DrawArc(ByVal style As Integer, ByVal radius As Single, ByVal startAngle As Single, ByVal endAngle As Single, ByVal xCentre As Single, ByVal yCentre As Single, ByVal filled As Boolean)
        End Sub

        Public Sub WriteText(ByVal x As Single, ByVal y As Single, ByVal text As String)
        End Sub

        Public Sub WriteTextAlign(ByVal horizontalAlign As Integer, ByVal verticalAlign As Integer, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal text As String)
        End Sub

        Public Sub Define_Mapping(ByVal left As Single, ByVal bottom As Single, ByVal right As Single, ByVal top As Single)
        End Sub

        Public Sub RecordFullDiagramSize()
        End Sub

        Public Sub PlayRectangularPicture(ByVal box As DrawingBox, ByVal picture As Integer, Optional ByVal width As Single = 0, Optional ByVal height As Single = 0, Optional ByVal left As Single = 0, Optional ByVal top As Single = 0)
        End Sub

        Public Function PlayRectangularPictureToPrinterDeviceContext(ByVal hdcPrint As Integer, ByVal left As Single, ByVal right As Single, ByVal top As Single, ByVal bottom As Single, ByVal picture As Integer, ByVal aspectRatio As Single) As Integer
            Return 0
        End Function

        Public Function PrintToDeviceContext(ByVal hdcPrint As Integer, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single, ByVal picture As Integer, ByVal aspectRatio As Single) As Integer
            Return 0
        End Function

        Public Function ClipboardCopyRectangularPicture(ByVal box As DrawingBox, ByVal picture As Integer, ByVal hWnd As Integer) As Integer
            Return 0
        End Function
    End Class

End Namespace
