' Stand-in for the setting-plan renderer ACDrawings (assembly ATVACDrawings). The renderer is not
' rebuilt: this plain WPF control keeps the values that AcolDrawings hands it and, on Display,
' shows them as text in a scrolling area, which it copies, prints, saves as a picture and zooms.

Public Class ACDrawings
    Inherits UserControl
    Implements IShellZoomable

    Public Enum actoUnits
        acEnglish_Ft = 1
        acEnglish_In = 2
        acMetric = 3
    End Enum

    Public Enum eACDisplayType
        acType_Dimensions_Only = 0
        acType_ExchangerOnly = 2
        acType_All = 3
    End Enum

    Public Enum eDrawingType
        EMF
        ACDxf
        BMP
        JPEG
        GIF
        TIFF
        WMF
    End Enum

    Public Class ExcelEnabledEventArgs
        Inherits EventArgs
        Public Property Enabled_Renamed As Boolean
    End Class

    Public Class MouseClickEventArgs
        Inherits EventArgs
    End Class

    Public Event ExcelEnabled(ByVal Sender As Object, ByVal e As ExcelEnabledEventArgs)
    Public Event MouseClick(ByVal Sender As Object, ByVal e As MouseClickEventArgs)
    Public Event ShellZoomChanged(ByVal Sender As Object, ByVal e As ShellZoomChangedEventArgs)

    Private ReadOnly m_Text As New TextBlock With {.Margin = New Thickness(8)}
    Private ReadOnly m_Scale As New ScaleTransform
    Private m_hMf As Integer

    Public ReadOnly Property Diagram As New ACDiagram
    Public ReadOnly Property TitleHeadings As New List(Of String)
    Public ReadOnly Property Notes As New List(Of String)

    ' Every writable property below is a value handed in for the drawing; Display lists them all.
    Public Property DisplayType As eACDisplayType
    Public Property OutputUnits As actoUnits
    Public Property DrawHeaderWalkways As Boolean
    Public Property DrawWalkwaysBetweenBays As Boolean
    Public Property DrawWalkwaysUnderFans As Boolean
    Public Property SharedSupports As Boolean
    Public Property SimplifyDrawingText As String
    Public Property BayAndFanWalkwaysBelowFanRings As Double
    Public Property BayToBayClearance As Double
    Public Property BayWalkwayWidth As Double
    Public Property BottomHeaderToTubeClearance As Double
    Public Property BundleToBundleClearance As Double
    Public Property BundleToFirstTubeRowClearance As Double
    Public Property BundleToLastTubeRowClearance As Double
    Public Property BundleType As Double
    Public Property CornerRadiusRatio0 As Double
    Public Property CornerRadiusRatio1 As Double
    Public Property CornerSupportLegDepth As Double
    Public Property CornerSupportLegWidth As Double
    Public Property DistanceFanShaftFromCentre As Double
    Public Property DistanceHeaderToWalkwayFloor As Double
    Public Property DrainageAngle As Double
    Public Property EquipType As Double
    Public Property FanDiameter As Double
    Public Property FanDiameterRatio As Double
    Public Property FanEntryDiameterRatio As Double
    Public Property FanEntryLipWidth As Double
    Public Property FanEntryType As Double
    Public Property FanMotorAngle0 As Double
    Public Property FanMotorAngle1 As Double
    Public Property FanMotorDiameter As Double
    Public Property FanMotorLength As Double
    Public Property FanMotorOrientation As Double
    Public Property FanMotorShaftDiameter As Double
    Public Property FanMotorShaftLength As Double
    Public Property FanRingToDiameterRatio As Double
    Public Property FanType As Double
    Public Property FanWalkwayWidth As Double
    Public Property FrameType As Double
    Public Property HeaderToBundleClearance As Double
    Public Property HeaderWalkwayWidth As Double
    Public Property HorizontalFanShafts As Double
    Public Property InletHeaderDepth As Double
    Public Property InletHeaderTubesheetThickness As Double
    Public Property InletHeaderWallThickness As Double
    Public Property InletNozzleFlangeDiameter As Double
    Public Property InletNozzleFlangeThickness As Double
    Public Property InletNozzleInsideDiameter As Double
    Public Property InletNozzleLength As Double
    Public Property InletNozzleOffsetToTubes As Double
    Public Property InletNozzleOrientation As Double
    Public Property InletNozzleOutsideDiameter As Double
    Public Property LegsToPlenumClearance As Double
    Public Property LegsToPlenumEndsClearance As Double
    Public Property LengthOfFanWalkwaysBeyondFirstAndLastFan As Double
    Public Property LongitudinalTubePitch As Double
    Public Property MaxRailingPostSpacing As Double
    Public Property MaximumNumberOfTubesPerRow As Double
    Public Property MotorDiameterRatio0 As Double
    Public Property MotorDiameterRatio1 As Double
    Public Property MotorLengthRatio0 As Double
    Public Property MotorLengthRatio1 As Double
    Public Property NumberOfBaysPerUnit As Double
    Public Property NumberOfBundlesPerBay As Double
    Public Property NumberOfFansPerBay As Double
    Public Property NumberOfInletNozzles As Double
    Public Property NumberOfOutletNozzles As Double
    Public Property NumberOfSupportLegs As Double
    Public Property NumberOfTubeRows As Double
    Public Property NumberOfTubesidePasses As Double
    Public Property OffsetHeaderWalkwaysToHeaders As Double
    Public Property OffsetOfBayWalkways As Double
    Public Property OffsetOfFanWalkwaysFromFan As Double
    Public Property OtherHeaderDepth As Double
    Public Property OtherHeaderTubesheetThickness As Double
    Public Property OtherHeaderWallThickness As Double
    Public Property OutletNozzleFlangeDiameter As Double
    Public Property OutletNozzleFlangeThickness As Double
    Public Property OutletNozzleInsideDiameter As Double
    Public Property OutletNozzleLength As Double
    Public Property OutletNozzleOffsetToTubes As Double
    Public Property OutletNozzleOrientation As Double
    Public Property OutletNozzleOutsideDiameter As Double
    Public Property PlenumToBundleClearance As Double
    Public Property PlenumToFanDiameterRatio As Double
    Public Property PlenumToTubesheetClearance As Double
    Public Property PlenumType As Double
    Public Property RailingHeight As Double
    Public Property RatioFanRingToPlenum As Double
    Public Property SideFrameAngle As Double
    Public Property SingleSideFrameWidth As Double
    Public Property TopHeaderToTubeClearance As Double
    Public Property TransverseTubePitch As Double
    Public Property TubeLayoutAngle As Double
    Public Property TubeLength As Double
    Public Property TubePerBund As Double
    Public Property WalkwayThickness As Double
    Public Property XOffsetOfFanFromPlenum As Double

    Public Sub New()
        Diagram.Content = New Border With {.Child = m_Text, .LayoutTransform = m_Scale}
        Diagram.EnableScrollBar(True)
        Content = Diagram
    End Sub

    ' Zero until the first Display, non-zero from then on.
    Public ReadOnly Property hMf As Integer
        Get
            Return m_hMf
        End Get
    End Property

    Public ReadOnly Property PreferredAspectRatio As Double
        Get
            Return ActualHeight / ActualWidth
        End Get
    End Property

    Public Sub Display()
        Dim excel As New ExcelEnabledEventArgs
        RaiseEvent ExcelEnabled(Me, excel)
        Dim listing As New StringBuilder
        For Each handed As PropertyInfo In GetType(ACDrawings).GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            If handed.CanWrite Then listing.AppendLine($"{handed.Name} = {handed.GetValue(Me)}")
        Next
        listing.AppendLine("TitleHeadings = " & String.Join(" | ", TitleHeadings))
        listing.AppendLine("Notes = " & String.Join(" | ", Notes))
        listing.AppendLine("Excel export enabled = " & excel.Enabled_Renamed)
        m_Text.Text = listing.ToString()
        m_hMf = 1
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseButtonEventArgs)
        MyBase.OnMouseUp(e)
        RaiseEvent MouseClick(Me, New MouseClickEventArgs)
    End Sub

    Public Function Copy() As Integer
        Clipboard.SetText(m_Text.Text)
        Return 0
    End Function

    Public Sub PrintPicture()
        Dim dialog As New PrintDialog
        If dialog.ShowDialog() Then dialog.PrintVisual(Me, "Setting plan")
    End Sub

    Public Function SavePictureAs(ByVal DrawingType As eDrawingType, ByVal FileName As String) As Integer
        If DrawingType = eDrawingType.ACDxf Then Throw New NotSupportedException("DXF needs the setting-plan renderer, which this stand-in is not.")
        Dim encoder As BitmapEncoder
        Select Case Path.GetExtension(FileName).ToLowerInvariant()
            Case ".png" : encoder = New PngBitmapEncoder
            Case ".bmp" : encoder = New BmpBitmapEncoder
            Case ".jpg" : encoder = New JpegBitmapEncoder
            Case ".gif" : encoder = New GifBitmapEncoder
            Case ".tif" : encoder = New TiffBitmapEncoder
            Case ".wdp" : encoder = New WmpBitmapEncoder
            Case Else : Throw New NotSupportedException("No picture format for " & FileName)
        End Select
        Dim picture As New RenderTargetBitmap(CInt(ActualWidth), CInt(ActualHeight), 96, 96, PixelFormats.Pbgra32)
        picture.Render(Me)
        encoder.Frames.Add(BitmapFrame.Create(picture))
        Using stream As FileStream = File.Create(FileName)
            encoder.Save(stream)
        End Using
        Return 0
    End Function

    Private Property ShellEnabled As Boolean Implements IShellZoomable.Enabled
        Get
            Return IsEnabled
        End Get
        Set(ByVal Value As Boolean)
            IsEnabled = Value
        End Set
    End Property

    Public ReadOnly Property SupportsZoom As Boolean Implements IShellZoomable.SupportsZoom
        Get
            Return True
        End Get
    End Property

    Public Sub Zoom(ByVal oldValue As Double, ByVal newValue As Double) Implements IShellZoomable.Zoom
        m_Scale.ScaleX = newValue
        m_Scale.ScaleY = newValue
    End Sub

    Public Function GetCurrentZoomFactor() As Double
        Return m_Scale.ScaleX
    End Function

    ' Scales the listing to fit the visible area and tells the shell the new scale.
    Public Sub ZoomToFit() Implements IShellZoomable.ZoomToFit
        m_Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        If m_Text.DesiredSize.Width = 0 OrElse m_Text.DesiredSize.Height = 0 Then Return
        Dim fit As Double = Math.Min(Diagram.ViewportWidth / m_Text.DesiredSize.Width, Diagram.ViewportHeight / m_Text.DesiredSize.Height)
        Zoom(GetCurrentZoomFactor(), fit)
        RaiseEvent ShellZoomChanged(Me, New ShellZoomChangedEventArgs(fit))
    End Sub

End Class

' The scrolling area of the drawing.
Public Class ACDiagram
    Inherits ScrollViewer

    Public Sub EnableScrollBar(ByVal Enable As Boolean)
        Dim visibility As ScrollBarVisibility = If(Enable, ScrollBarVisibility.Auto, ScrollBarVisibility.Hidden)
        HorizontalScrollBarVisibility = visibility
        VerticalScrollBarVisibility = visibility
    End Sub
End Class
