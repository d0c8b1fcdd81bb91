' Feeds a drawing control, ACDrawings1, with tube, bundle, fan, header, nozzle and walkway
' dimensions taken from the host application, and offers a right-click menu to save, print, copy
' and change what is drawn. The shell hands the application over through SetApp, which calls
' SetData and so Refresh. Refresh uses DrawingName to choose between a mapping from input data and
' a mapping from result data, and each mapping ends with Display. The walkway items write their
' choice back to application scalars and then call Refresh, which reads those scalars again and
' re-syncs the menu checks, so menu and data stay in step. Zoom requests pass through to the
' drawing control, and that control's own zoom changes are raised again as this control's
' ShellZoomChanged.
Option Explicit On

Imports System.IO
Imports System.Windows
Imports BelneLia.EDR.Infrastructure.Events
Imports BelneLia.EDR.Infrastructure.Interfaces
Imports Microsoft.Win32


Partial Public Class AcolDrawings
    Inherits System.Windows.Controls.UserControl
    Implements IShellZoomable, IDisposable


    ''' <summary>
    ''' One dialog is reused for every Save As; mnuSaveAs_Click sets its default extension, filter
    ''' and file name again before each showing.
    ''' </summary>
    Public CommonDialog1Save As SaveFileDialog
    ''' <summary>
    ''' The menu items are declared WithEvents so the Handles clauses below attach their Click
    ''' handlers when InitializeComponents assigns these fields; Dispose detaches the same handlers
    ''' with RemoveHandler.
    ''' </summary>
    Friend WithEvents mnuSaveAs As System.Windows.Controls.MenuItem
    Friend WithEvents mnuPrint As System.Windows.Controls.MenuItem
    Friend WithEvents mnuCopy As System.Windows.Controls.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' The four view items carry Tag values 0 to 3. optVw_Click reads that Tag to tell which view
    ''' was picked, and optVw maps the same numbers back to these fields.
    ''' </summary>
    Friend WithEvents _optVw_0 As System.Windows.Controls.MenuItem
    Friend WithEvents _optVw_1 As System.Windows.Controls.MenuItem
    Friend WithEvents _optVw_2 As System.Windows.Controls.MenuItem
    Friend WithEvents _optVw_3 As System.Windows.Controls.MenuItem
    Friend WithEvents mnuView As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' The walkway index order is fixed: 0 is header walkways, 1 is walkways between bays and 2 is
    ''' walkways under fans. Refresh, mnuWalkways_Click and its scalar-name array all depend on this
    ''' order, so renumbering a Tag means changing all three.
    ''' </summary>
    Friend WithEvents _mnuWalkways_0 As System.Windows.Controls.MenuItem
    Friend WithEvents _mnuWalkways_1 As System.Windows.Controls.MenuItem
    Friend WithEvents _mnuWalkways_2 As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' Its Name is "mnuDrawExchanger", without the leading underscore. Refresh reads its checked
    ''' state on every redraw, so the exchanger-only choice survives a refresh.
    ''' </summary>
    Friend WithEvents _mnuDrawExchanger As System.Windows.Controls.MenuItem
    Friend WithEvents mnuOptions As System.Windows.Controls.MenuItem
    Friend WithEvents mnuPopup As System.Windows.Controls.ContextMenu
    ''' <summary>
    ''' Raised with the drawing control's own sender whenever that control reports a zoom change, so
    ''' the shell can follow zooms that start inside the drawing.
    ''' </summary>
    Public Event ShellZoomChanged(ByVal Sender As Object, ByVal e As ShellZoomChangedEventArgs)

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponents()
        CommonDialog1Save = New SaveFileDialog

        'Initialize Menus
        mnuPopup = New System.Windows.Controls.ContextMenu

        mnuSaveAs = New System.Windows.Controls.MenuItem
        mnuPrint = New System.Windows.Controls.MenuItem
        mnuCopy = New System.Windows.Controls.MenuItem
        mnuHelp = New System.Windows.Controls.MenuItem
        mnuView = New System.Windows.Controls.MenuItem
        _optVw_0 = New System.Windows.Controls.MenuItem
        _optVw_1 = New System.Windows.Controls.MenuItem
        _optVw_2 = New System.Windows.Controls.MenuItem
        _optVw_3 = New System.Windows.Controls.MenuItem
        mnuOptions = New System.Windows.Controls.MenuItem
        _mnuWalkways_0 = New System.Windows.Controls.MenuItem
        _mnuWalkways_1 = New System.Windows.Controls.MenuItem
        _mnuWalkways_2 = New System.Windows.Controls.MenuItem
        _mnuDrawExchanger = New System.Windows.Controls.MenuItem

        mnuSaveAs.Name = "mnuSaveAs"
        mnuSaveAs.Header = "_Save As..."
        mnuSaveAs.IsChecked = False
        mnuSaveAs.IsEnabled = True
        mnuSaveAs.Visibility = Visibility.Visible
        mnuPrint.Name = "mnuPrint"
        mnuPrint.Header = "_Print"
        mnuPrint.IsChecked = False
        mnuPrint.IsEnabled = True
        mnuPrint.Visibility = Visibility.Visible
        mnuCopy.Name = "mnuCopy"
        mnuCopy.Header = "_Copy"
        mnuCopy.IsChecked = False
        mnuCopy.IsEnabled = True
        mnuCopy.Visibility = Visibility.Visible
        mnuHelp.Name = "mnuHelp"
        mnuHelp.Header = "_Help"
        mnuHelp.IsChecked = False
        mnuHelp.IsEnabled = True
        mnuHelp.Visibility = Visibility.Visible
        mnuView.Name = "mnuView"
        mnuView.Header = "_View"
        mnuView.IsChecked = False
        mnuView.IsEnabled = True
        mnuView.Visibility = Visibility.Visible
        _optVw_0.Name = "_optVw_0"
        _optVw_0.Tag = 0
        _optVw_0.Header = "_Unit"
        _optVw_0.IsChecked = False
        _optVw_0.IsEnabled = True
        _optVw_0.Visibility = Visibility.Visible
        _optVw_1.Name = "_optVw_1"
        _optVw_1.Tag = 1
        _optVw_1.Header = "_Front"
        _optVw_1.IsChecked = False
        _optVw_1.IsEnabled = True
        _optVw_1.Visibility = Visibility.Visible
        _optVw_2.Name = "_optVw_2"
        _optVw_2.Tag = 2
        _optVw_2.Header = "_Side"
        _optVw_2.IsChecked = False
        _optVw_2.IsEnabled = True
        _optVw_2.Visibility = Visibility.Visible
        _optVw_3.Name = "_optVw_3"
        _optVw_3.Tag = 3
        _optVw_3.Header = "_Plan"
        _optVw_3.IsChecked = False
        _optVw_3.IsEnabled = True
        _optVw_3.Visibility = Visibility.Visible
        mnuOptions.Name = "mnuOptions"
        mnuOptions.Header = "_Options"
        mnuOptions.IsChecked = False
        mnuOptions.IsEnabled = True
        mnuOptions.Visibility = Visibility.Visible
        _mnuWalkways_0.Name = "_mnuWalkways_0"
        _mnuWalkways_0.Tag = 0
        _mnuWalkways_0.Header = "Draw header walkways"
        _mnuWalkways_0.IsChecked = True
        _mnuWalkways_0.IsEnabled = True
        _mnuWalkways_0.Visibility = Visibility.Visible
        _mnuWalkways_1.Name = "_mnuWalkways_1"
        _mnuWalkways_1.Tag = 1
        _mnuWalkways_1.Header = "Draw walkways between bays"
        _mnuWalkways_1.IsChecked = True
        _mnuWalkways_1.IsEnabled = True
        _mnuWalkways_1.Visibility = Visibility.Visible
        _mnuWalkways_2.Name = "_mnuWalkways_2"
        _mnuWalkways_2.Tag = 2
        _mnuWalkways_2.Header = "Draw walkways under fans"
        _mnuWalkways_2.IsChecked = True
        _mnuWalkways_2.IsEnabled = True
        _mnuWalkways_2.Visibility = Visibility.Visible
        _mnuDrawExchanger.Name = "mnuDrawExchanger"
        _mnuDrawExchanger.Header = "Draw Exchanger Only"
        _mnuDrawExchanger.IsChecked = False
        _mnuDrawExchanger.IsEnabled = True
        _mnuDrawExchanger.Visibility = Visibility.Visible

        Me.mnuView.Items.Add(Me._optVw_0)
        Me.mnuView.Items.Add(Me._optVw_1)
        Me.mnuView.Items.Add(Me._optVw_2)
        Me.mnuView.Items.Add(Me._optVw_3)

        Me.mnuOptions.Items.Add(Me._mnuDrawExchanger)
        Me.mnuOptions.Items.Add(Me._mnuWalkways_0)
        Me.mnuOptions.Items.Add(Me._mnuWalkways_1)
        Me.mnuOptions.Items.Add(Me._mnuWalkways_2)

        Me.mnuPopup.Items.Add(Me.mnuSaveAs)
        Me.mnuPopup.Items.Add(Me.mnuPrint)
        Me.mnuPopup.Items.Add(Me.mnuCopy)
        Me.mnuPopup.Items.Add(Me.mnuView)
        Me.mnuPopup.Items.Add(Me.mnuOptions)
        Me.mnuPopup.Items.Add(Me.mnuHelp)

        Return
    End Sub

    ''' <summary>
    ''' Turns a walkway index back into its menu item. Only 0, 1 and 2 match the Tags set in
    ''' InitializeComponents; any other index yields Nothing, so callers must stay within 0 to 2
    ''' before using the result.
    ''' </summary>
    Private Function mnuWalkways(ByVal Index As Short) As System.Windows.Controls.MenuItem
        Select Case Index
            Case 0
                mnuWalkways = _mnuWalkways_0
            Case 1
                mnuWalkways = _mnuWalkways_1
            Case 2
                mnuWalkways = _mnuWalkways_2
            Case Else
                mnuWalkways = Nothing
        End Select

    End Function

    ''' <summary>
    ''' Does the same for the four view items, indices 0 to 3; any other index returns Nothing.
    ''' </summary>
    Private Function optVw(ByVal Index As Short) As System.Windows.Controls.MenuItem
        Select Case Index
            Case 0
                optVw = _optVw_0
            Case 1
                optVw = _optVw_1
            Case 2
                optVw = _optVw_2
            Case 3
                optVw = _optVw_3
            Case Else
                optVw = Nothing
        End Select

    End Function

    ''' <summary>
    ''' Because the field is WithEvents, assigning it in SetApp attaches mApp_RunStarted and setting
    ''' it to Nothing in UnloadControl detaches it.
    ''' </summary>
    Private WithEvents mApp As ATVInterfacesVB.IATVApp   ' Reference to application

    '  Called by application following creation of control.
    Public Sub Assign(ByRef vName As String, Optional ByVal element As Integer = 0)

    End Sub

    '   Load component with current language resources
    Public Sub LoadLanguage()
    End Sub

    '  Update display of component
    Public Sub Refresh()

        ' Disable Save picture if in view mode
        If mApp.ATVService.StartUpMode > ATVInterfacesVB.ATVStartUpMode.atvModify Then
            ' Nothing in Refresh turns this item back on. Once a start-up mode above atvModify has
            ' been seen, Save As stays disabled for the life of this control.
            mnuSaveAs.IsEnabled = False
        End If

        ' The program mode and path index are read only in the result-based case. Refresh as a
        ' whole must not run before SetApp, because its first statement already goes through mApp,
        ' which is Nothing until then and again after UnloadControl.
        Dim iAcolProgMode As Short
        Dim i As Short

        ' The array has six slots. The title block fills indices 0 to 4 from heading entries 1 to
        ' 5, and all six slots are handed to TitleHeadings.
        Dim myHeading(5) As String
        ' The array has eight slots, indices 0 to 7. Because it is local, any slot not filled from
        ' the Notes array is Nothing on every call.
        Dim myNotes(7) As String
        Dim sName As String
        Dim mainArray As ATVInterfacesVB.IATVArray

        ' If no results then do not draw

        If mApp.ResultScalars("TubeRowsDpPerBundle").ValuePureSI = 0 _
        Or mApp.ResultArrays("arTubesInBundle").ValuesPureSI(1) = 0 Then
            ' Leaves the drawing untouched when the tube-rows result or the first tubes-in-bundle
            ' result is zero. VB's Or evaluates both lookups even when the first is already zero,
            ' and this guard also applies to the input-based drawing.
            Exit Sub
        End If

        sName = m_DrawingName
        ' The stored drawing name picks the data source. The input setting plan reads mostly input
        ' Scalars and Arrays, the two setting plan names read mostly ResultScalars and
        ' ResultArrays, and any other name, including the empty default, draws nothing.
        Select Case sName
            Case "ACOL_Input_Setting Plan"

                ' Properties are set on ACDrawings1 one at a time and only show when Display runs
                ' at the end of this block, so any new property must be assigned before that call.
                With ACDrawings1
                    ' A zero or negative layout angle leaves the angle the control already holds.
                    ' The same keep-the-old-value rule applies to fans per bay, tubes per bundle
                    ' and tube rows below.
                    If mApp.Scalars("AngTubeLayOut").ValuePureSI > 0 Then .TubeLayoutAngle = mApp.Scalars("AngTubeLayOut").ValuePureSI
                    .BundleType = mApp.Scalars("TypeBundle").ValuePureSI
                    .TubeLength = mApp.Scalars("TubeLng").ValuePureSI
                    .LongitudinalTubePitch = mApp.Scalars("TubePitRD").ValuePureSI
                    .TransverseTubePitch = mApp.Scalars("TubePitFR").ValuePureSI
                    .NumberOfTubesidePasses = mApp.Scalars("TubePassPerBund").ValuePureSI
                    ' The nozzle arrays are read 1-based, with element 1 feeding the inlet and
                    ' element 2 the outlet. This input drawing always shows one nozzle of each.
                    .InletNozzleInsideDiameter = mApp.Arrays("NozActualIDTS").ValuesPureSI(1)
                    .NumberOfInletNozzles = 1
                    .OutletNozzleInsideDiameter = mApp.Arrays("NozActualIDTS").ValuesPureSI(2)
                    .NumberOfOutletNozzles = 1
                    .InletHeaderDepth = mApp.Scalars("DepthInletHeader").ValuePureSI
                    .OtherHeaderDepth = mApp.Scalars("DepthOtherHeader").ValuePureSI
                    .FanType = mApp.Scalars("DraftType").ValuePureSI
                    .FanEntryType = mApp.Scalars("TypeFanInlet").ValuePureSI
                    If mApp.Scalars("FanPerBay").ValuePureSI > 0 Then .NumberOfFansPerBay = mApp.Scalars("FanPerBay").ValuePureSI
                    If mApp.Scalars("TubePerBund").ValuePureSI > 0 Then .TubePerBund = mApp.Scalars("TubePerBund").ValuePureSI
                    ' If TubeRowDeep is not positive, NumberOfTubeRows keeps its previous value,
                    ' and that value becomes the divisor in the tubes-per-row formula below.
                    If mApp.Scalars("TubeRowDeep").ValuePureSI > 0 Then .NumberOfTubeRows = mApp.Scalars("TubeRowDeep").ValuePureSI

                    .NumberOfBundlesPerBay = mApp.Scalars("BundPar").ValuePureSI
                    .NumberOfBaysPerUnit = mApp.Scalars("BayPar").ValuePureSI
                    .FanDiameter = mApp.Scalars("FanOD").ValuePureSI
                    ' Scales the per-pass limit up to a whole row. For example, 10 tubes per row
                    ' per pass, 2 passes and 2 rows per pass over 4 tube rows gives 10*2*2/4 = 10
                    ' tubes per row.
                    .MaximumNumberOfTubesPerRow = _
                            (mApp.Scalars("MaxTubesPerRowPerPass").ValuePureSI _
                            * .NumberOfTubesidePasses _
                            * mApp.Scalars("RowsPerPass").ValuePureSI) _
                            / .NumberOfTubeRows
                    .SideFrameAngle = mApp.Scalars("FlowDirXSide").ValuePureSI
                    .FanDiameterRatio = mApp.Scalars("TransPlenumClrToFanDiaRatio").ValuePureSI
                    .PlenumToFanDiameterRatio = mApp.Scalars("PlenumDepthToFanDiaRatio").ValuePureSI
                    .FanRingToDiameterRatio = mApp.Scalars("FanRingLengthToFanDiaRatio").ValuePureSI
                    .RatioFanRingToPlenum = mApp.Scalars("PosFanRingInPlenumToFanRingLengthRatio").ValuePureSI
                    .PlenumToBundleClearance = mApp.Scalars("PlenumChambSideToBundFrameClr").ValuePureSI
                    .PlenumToTubesheetClearance = mApp.Scalars("PlenumChambSideToTubeSheetClr").ValuePureSI
                    .FanEntryLipWidth = mApp.Scalars("FanEntryLipWidthInRadialDir").ValuePureSI
                    .XOffsetOfFanFromPlenum = mApp.Scalars("FanCntrOffsetToPlenumCntr").ValuePureSI
                    .InletHeaderWallThickness = mApp.Scalars("HeaderWallTksInlet").ValuePureSI
                    .OtherHeaderWallThickness = mApp.Scalars("HeaderWallTksOther").ValuePureSI
                    .InletHeaderTubesheetThickness = mApp.Scalars("TubesheetTksInlet").ValuePureSI
                    .OtherHeaderTubesheetThickness = mApp.Scalars("TubesheetTksOther").ValuePureSI
                    .HeaderToBundleClearance = mApp.Scalars("HeaderSideWallToTubeClr").ValuePureSI
                    .TopHeaderToTubeClearance = mApp.Scalars("HeaderTopWallToTubeClr").ValuePureSI
                    .BottomHeaderToTubeClearance = mApp.Scalars("HeaderBotWallToTubeClr").ValuePureSI
                    .SingleSideFrameWidth = mApp.Scalars("SideFrameToNearTubeRowFinEdge").ValuePureSI
                    .BundleToFirstTubeRowClearance = mApp.Scalars("SideFrameBotTo1stTubeRowFinEdge").ValuePureSI
                    .BundleToLastTubeRowClearance = mApp.Scalars("SideFrameTopToLastTubeRowFinEdge").ValuePureSI
                    .BundleToBundleClearance = mApp.Scalars("BundlesWithinBayClr").ValuePureSI
                    .BayToBayClearance = mApp.Scalars("BundleDistBetweenAdjBays").ValuePureSI
                    ' This second assignment replaces the FlowDirXSide value set earlier, so
                    ' SideFrameAngletoHor is the angle the drawing receives.
                    .SideFrameAngle = mApp.Scalars("SideFrameAngletoHor").ValuePureSI
                    .DrainageAngle = mApp.Scalars("BundleDrainageAngle").ValuePureSI
                    .DistanceFanShaftFromCentre = mApp.Scalars("FanMtrShaftEndToFanCenterVerDist").ValuePureSI
                    .HorizontalFanShafts = mApp.Scalars("FanMtrShaftEndToFanCenterRadialDist").ValuePureSI
                    .FanMotorLength = mApp.Scalars("FanMtrBodyLength").ValuePureSI
                    .FanMotorDiameter = mApp.Scalars("FanMtrBodyDiam").ValuePureSI
                    .FanMotorShaftLength = mApp.Scalars("FanMtrShaftLength").ValuePureSI
                    .FanMotorShaftDiameter = mApp.Scalars("FanMtrShaftDiam").ValuePureSI
                    .MotorLengthRatio0 = mApp.Scalars("FanMtrSectLengthNearShaftToMtrLengthRatio").ValuePureSI
                    .MotorDiameterRatio0 = mApp.Scalars("FanMtrSectDiaNearShaftToMtrDiaRatio").ValuePureSI
                    .CornerRadiusRatio0 = mApp.Scalars("FanMtrNearCornRadToMtrLengthRatio").ValuePureSI
                    .MotorLengthRatio1 = mApp.Scalars("FanMtrFarCornRadToMtrLengthRatio").ValuePureSI
                    .MotorDiameterRatio1 = mApp.Scalars("FanMtrSectLengthFarShaftToMtrLengthRatio").ValuePureSI
                    .CornerRadiusRatio1 = mApp.Scalars("FanMtrSectDiaFarShaftToMtrDiaRatio").ValuePureSI
                    .FanMotorAngle0 = mApp.Scalars("FanMtrAngleInXZPlane").ValuePureSI
                    .FanMotorAngle1 = mApp.Scalars("FanMtrAngleInXZPlaneLast").ValuePureSI
                    .NumberOfSupportLegs = mApp.Scalars("SuppLegNoInZDir").ValuePureSI
                    ' Only the exact value 1 counts as shared; 0, 2 or any other value gives
                    ' separate supports.
                    If mApp.Scalars("SuppLegsSharedByBays").ValuePureSI = 1 Then
                        .SharedSupports = True
                    Else
                        .SharedSupports = False
                    End If
                    .CornerSupportLegWidth = mApp.Scalars("SuppLegWidthXdir").ValuePureSI
                    .CornerSupportLegDepth = mApp.Scalars("SuppLegDepthZdir").ValuePureSI
                    .FanEntryDiameterRatio = mApp.Scalars("FanEntryHtAbvGrndToFanDiaRatio").ValuePureSI
                    .LegsToPlenumClearance = mApp.Scalars("TubesheetOrPlenumEndToSuppLegClr").ValuePureSI
                    .LegsToPlenumEndsClearance = mApp.Scalars("SideframeOrPlenumSideToSuppLegClr").ValuePureSI
                    .WalkwayThickness = mApp.Scalars("WalkwayFloorTks").ValuePureSI
                    .HeaderWalkwayWidth = mApp.Scalars("WalkwayHeaderWidth").ValuePureSI
                    .DistanceHeaderToWalkwayFloor = mApp.Scalars("WalkwayFloorToHeaderBottomDist").ValuePureSI
                    .OffsetHeaderWalkwaysToHeaders = mApp.Scalars("WalkwayatHeaderOffsetDist").ValuePureSI
                    .BayWalkwayWidth = mApp.Scalars("WalkwayWidthBetweenBays").ValuePureSI
                    .OffsetOfBayWalkways = mApp.Scalars("WalkwayOffsetFromExpectedPosition").ValuePureSI
                    .FanWalkwayWidth = mApp.Scalars("WalkwayWidthforFans").ValuePureSI
                    .OffsetOfFanWalkwaysFromFan = mApp.Scalars("WalkwayforFansOffsetfromFanCntr").ValuePureSI
                    .LengthOfFanWalkwaysBeyondFirstAndLastFan = mApp.Scalars("WalkwayLengthBeyondCenterofEndFans").ValuePureSI
                    .RailingHeight = mApp.Scalars("WalkwayRailingHt").ValuePureSI
                    .MaxRailingPostSpacing = mApp.Scalars("WalkwayRailingPostSpacing").ValuePureSI
                    .BayAndFanWalkwaysBelowFanRings = mApp.Scalars("WalkwayDistBelowFanRings").ValuePureSI
                    .FanMotorOrientation = mApp.Scalars("FanMtrOrientation").ValuePureSI
                    .InletNozzleOutsideDiameter = mApp.Arrays("NozActualODTS").ValuesPureSI(1)
                    .OutletNozzleOutsideDiameter = mApp.Arrays("NozActualODTS").ValuesPureSI(2)
                    .InletNozzleLength = mApp.Arrays("NozLengthTS").ValuesPureSI(1)
                    .OutletNozzleLength = mApp.Arrays("NozLengthTS").ValuesPureSI(2)
                    .InletNozzleOrientation = mApp.Arrays("NozOrientationTS").ValuesPureSI(1)
                    .OutletNozzleOrientation = mApp.Arrays("NozOrientationTS").ValuesPureSI(2)
                    .InletNozzleFlangeThickness = mApp.Arrays("NozFlangeTksTS").ValuesPureSI(1)
                    .OutletNozzleFlangeThickness = mApp.Arrays("NozFlangeTksTS").ValuesPureSI(2)
                    .InletNozzleFlangeDiameter = mApp.Arrays("NozFlangeDiamTS").ValuesPureSI(1)
                    .OutletNozzleFlangeDiameter = mApp.Arrays("NozFlangeDiamTS").ValuesPureSI(2)
                    .InletNozzleOffsetToTubes = mApp.Arrays("NozOffsetInTubeDirTS").ValuesPureSI(1)
                    .OutletNozzleOffsetToTubes = mApp.Arrays("NozOffsetInTubeDirTS").ValuesPureSI(2)

                    ' Each walkway scalar drives both the drawing flag and the matching menu
                    ' check: 0 or 1 draws, 2 hides. Any other value changes neither, leaving the
                    ' state from an earlier refresh or the checked default from
                    ' InitializeComponents.
                    Select Case mApp.Scalars("WalkwayForBay").ValuePureSI
                        Case 0, 1
                            .DrawWalkwaysBetweenBays = True
                            mnuWalkways(1).IsChecked = True
                        Case 2
                            .DrawWalkwaysBetweenBays = False
                            mnuWalkways(1).IsChecked = False
                    End Select
                    Select Case mApp.Scalars("WalkwayForHeader").ValuePureSI
                        Case 0, 1
                            .DrawHeaderWalkways = True
                            mnuWalkways(0).IsChecked = True
                        Case 2
                            .DrawHeaderWalkways = False
                            mnuWalkways(0).IsChecked = False
                    End Select
                    Select Case mApp.Scalars("WalkwayForFan").ValuePureSI
                        Case 0, 1
                            .DrawWalkwaysUnderFans = True
                            mnuWalkways(2).IsChecked = True
                        Case 2
                            .DrawWalkwaysUnderFans = False
                            mnuWalkways(2).IsChecked = False
                    End Select

                    ' Picks the drawing units from the application's unit set. An unrecognised set
                    ' falls back to metric here, while the result-based case falls back to feet.
                    Select Case mApp.UomSet
                        Case ATVInterfacesVB.ATVUOM.atvUOMEnglish_In
                            .OutputUnits = ATVACDrawings.ACDrawings.actoUnits.acEnglish_In
                        Case ATVInterfacesVB.ATVUOM.atvUOMEnglish_Ft
                            .OutputUnits = ATVACDrawings.ACDrawings.actoUnits.acEnglish_Ft
                        Case ATVInterfacesVB.ATVUOM.atvUOMMetric
                            .OutputUnits = ATVACDrawings.ACDrawings.actoUnits.acMetric
                        Case Else
                            .OutputUnits = ATVACDrawings.ACDrawings.actoUnits.acMetric
                    End Select
                    .DisplayType = ATVACDrawings.ACDrawings.eACDisplayType.acType_All
                    ' The exchanger-only check overrides the full display chosen on the line
                    ' above, so that menu choice carries across refreshes.
                    If _mnuDrawExchanger.IsChecked Then .DisplayType = ATVACDrawings.ACDrawings.eACDisplayType.acType_ExchangerOnly
                    .Display()

                End With

            ' Result-based drawing serves both setting plan names. The PlanView name differs only
            ' in asking for a dimensions-only display further down.
            Case "ACOL_Setting Plan", "ACOL_Setting Plan PlanView"


                ' In this branch, drawing stops before any further result lookup when the
                ' application reports no results.
                If Not mApp.HasResults Then
                    Exit Sub
                End If

                If mApp.ResultScalars("TubeRowsDpPerBundle").ValuePureSI = 0 Then Exit Sub


                iAcolProgMode = mApp.Scalars("AcolProgMode").ValuePureSI
                ' Builds the path index into the per-path result arrays from the path offset plus
                ' the selected path item number, using Value rather than ValuePureSI. For example,
                ' offset 2 and item 3 read element 5 of each array.
                i = mApp.Scalars("OptPathOffset").Value + mApp.ResultScalars("OptPathItemNum").Value

                With ACDrawings1
                    If mApp.ResultScalars("AngTubeLayout").ValuePureSI > 0 Then .TubeLayoutAngle = mApp.ResultScalars("AngTubeLayout").ValuePureSI
                    .BundleType = mApp.ResultScalars("BundleType").ValuePureSI
                    ' Program modes 0, 1 and 4 take tube and bundle counts from the per-path
                    ' result arrays at index i. Every other mode uses the single result scalars,
                    ' with bundles per bay and bays per unit taken from the inputs.
                    If (iAcolProgMode = 0 Or iAcolProgMode = 1 Or iAcolProgMode = 4) Then
                        .TubeLength = mApp.ResultArrays("arTubeLen").ValuesPureSI(i)
                        .NumberOfTubesidePasses = mApp.ResultArrays("arTubePass").ValuesPureSI(i)
                        .TubePerBund = mApp.ResultArrays("arTubesInBundle").ValuesPureSI(i)
                        .NumberOfTubeRows = mApp.ResultArrays("arRowsDeep").ValuesPureSI(i)
                        .NumberOfBundlesPerBay = mApp.ResultArrays("arBundlP").ValuesPureSI(i)
                        .NumberOfBaysPerUnit = mApp.ResultArrays("arBayP").ValuesPureSI(i)
                    Else
                        .TubeLength = mApp.ResultScalars("TubeLngAct").ValuePureSI
                        .NumberOfTubesidePasses = mApp.ResultScalars("TubePassesPerBundle").ValuePureSI
                        .TubePerBund = mApp.ResultScalars("TubesPerBundle").ValuePureSI
                        .NumberOfTubeRows = mApp.ResultScalars("TubeRowsDpPerBundle").ValuePureSI
                        .NumberOfBundlesPerBay = mApp.Scalars("BundPar").ValuePureSI
                        .NumberOfBaysPerUnit = mApp.Scalars("BayPar").ValuePureSI
                    End If
                    .LongitudinalTubePitch = mApp.ResultScalars("TubePitRD").ValuePureSI
                    .TransverseTubePitch = mApp.ResultScalars("TubePitFR").ValuePureSI
                    .InletNozzleInsideDiameter = mApp.ResultScalars("NozIDInlet").ValuePureSI
                    ' Caps the drawn inlet nozzle count at five, so a result of 8 is drawn as 5
                    ' while 3 is drawn as 3. The outlet count below follows the same rule.
                    If mApp.ResultScalars("NumInletNoz").ValuePureSI > 5 Then
                        .NumberOfInletNozzles = 5
                    Else : .NumberOfInletNozzles = mApp.ResultScalars("NumInletNoz").ValuePureSI
                    End If
                    .OutletNozzleInsideDiameter = mApp.ResultScalars("NozIDOutlet").ValuePureSI
                    If mApp.ResultScalars("NumOutletNoz").ValuePureSI > 5 Then
                        .NumberOfOutletNozzles = 5
                    Else : .NumberOfOutletNozzles = mApp.ResultScalars("NumOutletNoz").ValuePureSI
                    End If
                    .InletHeaderDepth = mApp.ResultScalars("HeaderDepthInlet").ValuePureSI
                    .OtherHeaderDepth = mApp.ResultScalars("HeaderDepthOther").ValuePureSI
                    .EquipType = mApp.Scalars("EquipType").ValuePureSI
                    .FrameType = mApp.Scalars("FrameType").ValuePureSI
                    .FanType = mApp.Scalars("DraftType").ValuePureSI
                    .FanEntryType = mApp.Scalars("TypeFanInlet").ValuePureSI
                    If mApp.ResultScalars("FansPerBay").ValuePureSI > 0 Then .NumberOfFansPerBay = mApp.ResultScalars("FansPerBay").ValuePureSI
                    .FanDiameter = mApp.ResultScalars("FanDiam").ValuePureSI
                    ' A non-zero NumberOfTubeRows counts as True, so the division is skipped when
                    ' the row count is zero. The value left on the control is the one assigned on
                    ' the next line from TubesPerRowPerBundle.
                    If (.NumberOfTubeRows) Then .MaximumNumberOfTubesPerRow = (mApp.Scalars("MaxTubesPerRowPerPass").ValuePureSI _
                                                * .NumberOfTubesidePasses _
                                                * mApp.ResultScalars("RowsPerPass").ValuePureSI) / .NumberOfTubeRows
                    .MaximumNumberOfTubesPerRow = mApp.ResultScalars("TubesPerRowPerBundle").ValuePureSI
                    .SideFrameAngle = mApp.ResultScalars("AngOutSideFlow").ValuePureSI


                    .PlenumType = mApp.Scalars("PlenumType").ValuePureSI
                    ' Prefers an absolute input dimension when both it and the fan diameter are
                    ' positive, turning it into a ratio; for example, a clearance of 0.6 with a
                    ' 3.0 fan diameter gives 0.2. Otherwise the stored ratio input is used
                    ' directly, and the next two checks work the same way.
                    If mApp.Scalars("TransPlenumClr").ValuePureSI > 0 And mApp.ResultScalars("FanDiam").ValuePureSI > 0 Then
                        .FanDiameterRatio = mApp.Scalars("TransPlenumClr").ValuePureSI / mApp.ResultScalars("FanDiam").ValuePureSI
                    Else
                        .FanDiameterRatio = mApp.Scalars("TransPlenumClrToFanDiaRatio").ValuePureSI
                    End If
                    If mApp.Scalars("PlenumDepth").ValuePureSI > 0 And mApp.ResultScalars("FanDiam").ValuePureSI > 0 Then
                        .PlenumToFanDiameterRatio = mApp.Scalars("PlenumDepth").ValuePureSI / mApp.ResultScalars("FanDiam").ValuePureSI
                    Else
                        .PlenumToFanDiameterRatio = mApp.Scalars("PlenumDepthToFanDiaRatio").ValuePureSI
                    End If
                    If mApp.Scalars("FanRingLength").ValuePureSI > 0 And mApp.ResultScalars("FanDiam").ValuePureSI > 0 Then
                        .FanRingToDiameterRatio = mApp.Scalars("FanRingLength").ValuePureSI / mApp.ResultScalars("FanDiam").ValuePureSI
                    Else
                        .FanRingToDiameterRatio = mApp.Scalars("FanRingLengthToFanDiaRatio").ValuePureSI
                    End If
                    ' This ratio is taken against the fan ring length rather than the fan
                    ' diameter; for example, a ring position of 0.1 in a 0.4 ring gives 0.25.
                    If mApp.Scalars("PosFanRingInPlenum").ValuePureSI > 0 And mApp.Scalars("FanRingLength").ValuePureSI > 0 Then
                        .RatioFanRingToPlenum = mApp.Scalars("PosFanRingInPlenum").ValuePureSI / mApp.Scalars("FanRingLength").ValuePureSI
                    Else
                        .RatioFanRingToPlenum = mApp.Scalars("PosFanRingInPlenumToFanRingLengthRatio").ValuePureSI
                    End If
                    .PlenumToBundleClearance = mApp.Scalars("PlenumChambSideToBundFrameClr").ValuePureSI
                    .PlenumToTubesheetClearance = mApp.Scalars("PlenumChambSideToTubeSheetClr").ValuePureSI
                    .FanEntryLipWidth = mApp.Scalars("FanEntryLipWidthInRadialDir").ValuePureSI
                    .XOffsetOfFanFromPlenum = mApp.Scalars("FanCntrOffsetToPlenumCntr").ValuePureSI
                    .InletHeaderWallThickness = mApp.ResultScalars("HeaderTksInletShrt").ValuePureSI
                    .OtherHeaderWallThickness = mApp.ResultScalars("HeaderTksOtherShrt").ValuePureSI
                    .InletHeaderTubesheetThickness = mApp.ResultScalars("TubesheetTksInlet").ValuePureSI
                    .OtherHeaderTubesheetThickness = mApp.ResultScalars("TubesheetTksOther").ValuePureSI
                    .HeaderToBundleClearance = mApp.Scalars("HeaderSideWallToTubeClr").ValuePureSI
                    .TopHeaderToTubeClearance = mApp.Scalars("HeaderTopWallToTubeClr").ValuePureSI
                    .BottomHeaderToTubeClearance = mApp.Scalars("HeaderBotWallToTubeClr").ValuePureSI
                    .SingleSideFrameWidth = mApp.Scalars("SideFrameToNearTubeRowFinEdge").ValuePureSI
                    .BundleToFirstTubeRowClearance = mApp.Scalars("SideFrameBotTo1stTubeRowFinEdge").ValuePureSI
                    .BundleToLastTubeRowClearance = mApp.Scalars("SideFrameTopToLastTubeRowFinEdge").ValuePureSI
                    .BundleToBundleClearance = mApp.Scalars("BundlesWithinBayClr").ValuePureSI
                    .BayToBayClearance = mApp.Scalars("BundleDistBetweenAdjBays").ValuePureSI
                    ' Replaces the AngOutSideFlow result assigned earlier with the input side
                    ' frame angle.
                    .SideFrameAngle = mApp.Scalars("SideFrameAngletoHor").ValuePureSI
                    .DrainageAngle = mApp.Scalars("BundleDrainageAngle").ValuePureSI
                    .DistanceFanShaftFromCentre = mApp.Scalars("FanMtrShaftEndToFanCenterVerDist").ValuePureSI
                    .HorizontalFanShafts = mApp.Scalars("FanMtrShaftEndToFanCenterRadialDist").ValuePureSI
                    .FanMotorLength = mApp.Scalars("FanMtrBodyLength").ValuePureSI
                    .FanMotorDiameter = mApp.Scalars("FanMtrBodyDiam").ValuePureSI
                    .FanMotorShaftLength = mApp.Scalars("FanMtrShaftLength").ValuePureSI
                    .FanMotorShaftDiameter = mApp.Scalars("FanMtrShaftDiam").ValuePureSI
                    ' The motor shape ratios follow the same prefer-absolute rule, dividing by
                    ' body length or body diameter; for example, a near-shaft section of 0.3 on a
                    ' 1.2 body length gives 0.25. Each ratio feeds the same property as in the
                    ' input-based case.
                    If (mApp.Scalars("FanMtrSectLengthNearShaft").ValuePureSI > 0 And mApp.Scalars("FanMtrBodyLength").ValuePureSI > 0) Then
                        .MotorLengthRatio0 = mApp.Scalars("FanMtrSectLengthNearShaft").ValuePureSI / mApp.Scalars("FanMtrBodyLength").ValuePureSI
                    Else : .MotorLengthRatio0 = mApp.Scalars("FanMtrSectLengthNearShaftToMtrLengthRatio").ValuePureSI
                    End If

                    If (mApp.Scalars("FanMtrSectDiaNearShaft").ValuePureSI > 0 And mApp.Scalars("FanMtrBodyDiam").ValuePureSI > 0) Then
                        .MotorDiameterRatio0 = mApp.Scalars("FanMtrSectDiaNearShaft").ValuePureSI / mApp.Scalars("FanMtrBodyDiam").ValuePureSI
                    Else : .MotorDiameterRatio0 = mApp.Scalars("FanMtrSectDiaNearShaftToMtrDiaRatio").ValuePureSI
                    End If
                    If (mApp.Scalars("FanMtrNearCornRad").ValuePureSI > 0 And mApp.Scalars("FanMtrBodyLength").ValuePureSI > 0) Then
                        .CornerRadiusRatio0 = mApp.Scalars("FanMtrNearCornRad").ValuePureSI / mApp.Scalars("FanMtrBodyLength").ValuePureSI
                    Else : .CornerRadiusRatio0 = mApp.Scalars("FanMtrNearCornRadToMtrLengthRatio").ValuePureSI
                    End If
                    If (mApp.Scalars("FanMtrFarCornRad").ValuePureSI > 0 And mApp.Scalars("FanMtrBodyLength").ValuePureSI > 0) Then
                        .MotorLengthRatio1 = mApp.Scalars("FanMtrFarCornRad").ValuePureSI / mApp.Scalars("FanMtrBodyLength").ValuePureSI
                    Else : .MotorLengthRatio1 = mApp.Scalars("FanMtrFarCornRadToMtrLengthRatio").ValuePureSI
                    End If
                    If (mApp.Scalars("FanMtrSectLengthFarShaft").ValuePureSI > 0 And mApp.Scalars("FanMtrBodyLength").ValuePureSI > 0) Then
                        .MotorDiameterRatio1 = mApp.Scalars("FanMtrSectLengthFarShaft").ValuePureSI / mApp.Scalars("FanMtrBodyLength").ValuePureSI
                    Else : .MotorDiameterRatio1 = mApp.Scalars("FanMtrSectLengthFarShaftToMtrLengthRatio").ValuePureSI
                    End If
                    If (mApp.Scalars("FanMtrSectDiaFarShaft").ValuePureSI > 0 And mApp.Scalars("FanMtrBodyDiam").ValuePureSI > 0) Then
                        .CornerRadiusRatio1 = mApp.Scalars("FanMtrSectDiaFarShaft").ValuePureSI / mApp.Scalars("FanMtrBodyDiam").ValuePureSI
                    Else : .CornerRadiusRatio1 = mApp.Scalars("FanMtrSectDiaFarShaftToMtrDiaRatio").ValuePureSI
                    End If
                    .FanMotorAngle0 = mApp.Scalars("FanMtrAngleInXZPlane").ValuePureSI
                    .FanMotorAngle1 = mApp.Scalars("FanMtrAngleInXZPlaneLast").ValuePureSI
                    .NumberOfSupportLegs = mApp.Scalars("SuppLegNoInZDir").ValuePureSI
                    If mApp.Scalars("SuppLegsSharedByBays").ValuePureSI = 1 Then
                        .SharedSupports = True
                    Else
                        .SharedSupports = False
                    End If
                    .CornerSupportLegWidth = mApp.Scalars("SuppLegWidthXdir").ValuePureSI
                    .CornerSupportLegDepth = mApp.Scalars("SuppLegDepthZdir").ValuePureSI
                    .FanEntryDiameterRatio = mApp.Scalars("FanEntryHtAbvGrndToFanDiaRatio").ValuePureSI
                    .LegsToPlenumClearance = mApp.Scalars("TubesheetOrPlenumEndToSuppLegClr").ValuePureSI
                    .LegsToPlenumEndsClearance = mApp.Scalars("SideframeOrPlenumSideToSuppLegClr").ValuePureSI
                    .WalkwayThickness = mApp.Scalars("WalkwayFloorTks").ValuePureSI
                    .HeaderWalkwayWidth = mApp.Scalars("WalkwayHeaderWidth").ValuePureSI
                    .DistanceHeaderToWalkwayFloor = mApp.Scalars("WalkwayFloorToHeaderBottomDist").ValuePureSI
                    .OffsetHeaderWalkwaysToHeaders = mApp.Scalars("WalkwayatHeaderOffsetDist").ValuePureSI
                    .BayWalkwayWidth = mApp.Scalars("WalkwayWidthBetweenBays").ValuePureSI
                    .OffsetOfBayWalkways = mApp.Scalars("WalkwayOffsetFromExpectedPosition").ValuePureSI
                    .FanWalkwayWidth = mApp.Scalars("WalkwayWidthforFans").ValuePureSI
                    .OffsetOfFanWalkwaysFromFan = mApp.Scalars("WalkwayforFansOffsetfromFanCntr").ValuePureSI
                    .LengthOfFanWalkwaysBeyondFirstAndLastFan = mApp.Scalars("WalkwayLengthBeyondCenterofEndFans").ValuePureSI
                    .RailingHeight = mApp.Scalars("WalkwayRailingHt").ValuePureSI
                    .MaxRailingPostSpacing = mApp.Scalars("WalkwayRailingPostSpacing").ValuePureSI
                    .BayAndFanWalkwaysBelowFanRings = mApp.Scalars("WalkwayDistBelowFanRings").ValuePureSI
                    .FanMotorOrientation = mApp.Scalars("FanMtrOrientation").ValuePureSI
                    ' Nozzle outside diameters, orientations and flanges come from results, but
                    ' nozzle length and offset still come from input array elements 1 (inlet) and
                    ' 2 (outlet).
                    .InletNozzleOutsideDiameter = mApp.ResultScalars("NozODInlet").ValuePureSI
                    .OutletNozzleOutsideDiameter = mApp.ResultScalars("NozODOutlet").ValuePureSI
                    .InletNozzleLength = mApp.Arrays("NozLengthTS").ValuesPureSI(1)
                    .OutletNozzleLength = mApp.Arrays("NozLengthTS").ValuesPureSI(2)
                    .InletNozzleOrientation = mApp.ResultScalars("NozOrientationInlet").ValuePureSI
                    .OutletNozzleOrientation = mApp.ResultScalars("NozOrientationOutlet").ValuePureSI
                    .InletNozzleFlangeThickness = mApp.ResultScalars("NozFlangeTksInlet").ValuePureSI
                    .OutletNozzleFlangeThickness = mApp.ResultScalars("NozFlangeTksOutlet").ValuePureSI
                    .InletNozzleFlangeDiameter = mApp.ResultScalars("NozFlangeDiamInlet").ValuePureSI
                    .OutletNozzleFlangeDiameter = mApp.ResultScalars("NozFlangeDiamOutlet").ValuePureSI
                    .InletNozzleOffsetToTubes = mApp.Arrays("NozOffsetInTubeDirTS").ValuesPureSI(1)
                    .OutletNozzleOffsetToTubes = mApp.Arrays("NozOffsetInTubeDirTS").ValuesPureSI(2)

                    ' Uses the same walkway mapping as the input-based case: 0 or 1 draws and
                    ' checks, 2 hides and unchecks, and other values change nothing.
                    Select Case mApp.Scalars("WalkwayForBay").ValuePureSI
                        Case 0, 1
                            .DrawWalkwaysBetweenBays = True
                            mnuWalkways(1).IsChecked = True
                        Case 2
                            .DrawWalkwaysBetweenBays = False
                            mnuWalkways(1).IsChecked = False
                    End Select
                    Select Case mApp.Scalars("WalkwayForHeader").ValuePureSI
                        Case 0, 1
                            .DrawHeaderWalkways = True
                            mnuWalkways(0).IsChecked = True
                        Case 2
                            .DrawHeaderWalkways = False
                            mnuWalkways(0).IsChecked = False
                    End Select
                    Select Case mApp.Scalars("WalkwayForFan").ValuePureSI
                        Case 0, 1
                            .DrawWalkwaysUnderFans = True
                            mnuWalkways(2).IsChecked = True
                        Case 2
                            .DrawWalkwaysUnderFans = False
                            mnuWalkways(2).IsChecked = False
                    End Select
                    ' Unlike the input-based case, an unrecognised unit set falls back to feet
                    ' here.
                    Select Case mApp.UomSet
                        Case ATVInterfacesVB.ATVUOM.atvUOMEnglish_In
                            .OutputUnits = ATVACDrawings.ACDrawings.actoUnits.acEnglish_In
                        Case ATVInterfacesVB.ATVUOM.atvUOMEnglish_Ft
                            .OutputUnits = ATVACDrawings.ACDrawings.actoUnits.acEnglish_Ft
                        Case ATVInterfacesVB.ATVUOM.atvUOMMetric
                            .OutputUnits = ATVACDrawings.ACDrawings.actoUnits.acMetric
                        Case Else
                            .OutputUnits = ATVACDrawings.ACDrawings.actoUnits.acEnglish_Ft
                    End Select

                    'Title block
                    myHeading(0) = mApp.Arrays("heading").szValues(1)
                    ' Heading entries are read 1-based, entries 1 to 5, into the 0-based local
                    ' array.
                    myHeading(1) = mApp.Arrays("heading").szValues(2)
                    myHeading(2) = mApp.Arrays("heading").szValues(3)
                    myHeading(3) = mApp.Arrays("heading").szValues(4)
                    myHeading(4) = mApp.Arrays("heading").szValues(5)

                    ' Clearing before AddRange replaces the previous headings instead of appending
                    ' to them, so repeated refreshes do not pile up titles.
                    Me.ACDrawings1.TitleHeadings.Clear()
                    Me.ACDrawings1.TitleHeadings.AddRange(myHeading)


                    'Notes
                    mainArray = mApp.Arrays("Notes")
                    ' When the Notes array is absent, all eight note slots stay Nothing and are
                    ' still added below.
                    If mainArray IsNot Nothing Then
                        Dim myIndex As Integer
                        Dim myArrayIndex As Integer
                        Dim iSize As Integer = mainArray.GetSize()
                        ' Copies at most eight notes, because the loop ends at the smaller of the
                        ' array size and myNotes.Count. A size of 3 fills slots 0 to 2, a size of
                        ' 12 is cut to the first 8, and a size of 0 skips the loop.
                        For myArrayIndex = 1 To Math.Min(iSize, myNotes.Count())
                            myIndex = myArrayIndex - 1
                            myNotes(myIndex) = mainArray.szValues(myArrayIndex)
                        Next
                    End If
                    ' Notes are cleared and refilled just like the headings, so each refresh shows
                    ' only the current set.
                    Me.ACDrawings1.Notes.Clear()
                    Me.ACDrawings1.Notes.AddRange(myNotes)

                    ' The text for the drawing's simplify option comes from an application label,
                    ' not from a literal in this control.
                    .SimplifyDrawingText = mApp.GetLabel("SimplifyDrawing")

                    ' Compares the stored name rather than sName; both hold the same value during
                    ' this call.
                    If m_DrawingName = "ACOL_Setting Plan PlanView" Then
                        .DisplayType = ATVACDrawings.ACDrawings.eACDisplayType.acType_Dimensions_Only
                    Else
                        .DisplayType = ATVACDrawings.ACDrawings.eACDisplayType.acType_All
                    End If

                    If _mnuDrawExchanger.IsChecked Then .DisplayType = ATVACDrawings.ACDrawings.eACDisplayType.acType_ExchangerOnly

                    .Display()

                End With

            ' Unknown names leave the drawing control as it was.
            Case Else
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' The setter accepts a value and keeps nothing, so setting it has no effect on the control.
    ''' </summary>
    Public WriteOnly Property Required() As Boolean

        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Status is reported as 1 on every call.
    ''' </summary>
    Public ReadOnly Property Status() As Short

        Get
            Return 1

        End Get

    End Property

    ''' <summary>
    ''' The setter discards the unit name; unit changes reach the drawing through SetUnit instead.
    ''' </summary>
    Public WriteOnly Property Unit() As String

        Set(ByVal Value As String)
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the WPF IsEnabled of this control, while the setter required by the
    ''' interface ignores the value.
    ''' </summary>
    Public Property Enabled() As Boolean Implements BelneLia.EDR.Infrastructure.Interfaces.IShellZoomable.Enabled
        Get
            Return MyBase.IsEnabled
        End Get

        Set(ByVal Value As Boolean)

        End Set
    End Property

    Private Const m_def_DrawingName As String = ""
    ''' <summary>
    ''' Selects which branch Refresh draws. It is set through DrawingName or read from the property
    ''' bag, and is empty by default.
    ''' </summary>
    Private m_DrawingName As String

    Public Property DrawingName() As String
        Get
            Return m_DrawingName
        End Get

        Set(ByVal Value As String)
            ' Changing the name does not redraw; the new drawing appears on the next Refresh, for
            ' example through SetData or SetUnit.
            m_DrawingName = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills the parent's width and its height less 360; for example, a parent of 800 by 600 gives
    ''' 800 by 240. The ByRef arguments are not written back.
    ''' </summary>
    Public Sub Resize(ByRef wParent As Single, ByRef hParent As Single)
        Me.Width = wParent
        Me.Height = hParent - 360
    End Sub

    '   Called by shell to expose the application interface to the control.
    Public Sub SetApp(ByVal pApp As ATVInterfacesVB.IATVApp)
        ' Assigning the WithEvents field hooks RunStarted, and SetData then draws immediately, so
        ' DrawingName should be set before this call for anything to appear.
        mApp = pApp
        SetData()

    End Sub

    '   This routine is called as part of the information viewing.
    Public Sub SetData()
        Refresh()
    End Sub

    '  Called by shell to set monitor information
    Public Sub SetMonitor(ByRef Monitor As Object, ByRef ParentName As String)

    End Sub

    '   Called by object when changes or unit change occurs
    Public Sub SetUnit()
        ' Redraws fully so that a new unit set is picked up by the OutputUnits selection in
        ' Refresh.
        Refresh()
    End Sub

    Public Sub UnloadControl()
        ' Clears the service's active control before letting go of the application. Because mApp
        ' is Nothing afterwards, this must run at most once after each SetApp.
        mApp.ATVService.ActiveControl = Nothing
        mApp = Nothing
    End Sub

    Private Sub ACDrawings1_ExcelEnabled(ByVal eventSender As System.Object, ByVal eventArgs As ATVACDrawings.ACDrawings.ExcelEnabledEventArgs) Handles ACDrawings1.ExcelEnabled
        ' Lets the application decide whether the drawing control offers its Excel feature.
        eventArgs.Enabled_Renamed = mApp.EnableExcel
    End Sub

    Private Sub ACDrawings1_MouseClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As ATVACDrawings.ACDrawings.MouseClickEventArgs) Handles ACDrawings1.MouseClick
        ' Any mouse click reported by the drawing opens the popup menu; the menu is attached as
        ' this control's ContextMenu on each click and opened in code.
        Me.ContextMenu = Me.mnuPopup
        Me.ContextMenu.IsOpen = True
    End Sub

    Private Sub mApp_RunStarted() Handles mApp.RunStarted
        ' On each run start the application is asked to check its data, with False passed through.
        mApp.CheckData(False)

    End Sub

    Public Sub mnuCopy_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuCopy.Click
        With Me.ACDrawings1

            ' The result of Copy is discarded here; CopyDrawingToClipboard returns it to its
            ' caller instead.
            .Copy()
        End With
    End Sub

    Public Sub mnuHelp_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuHelp.Click
        Dim sHelpTopic As String
        sHelpTopic = ""
        ' The control's own Tag serves as the help topic; with no tag, an empty topic string is
        ' passed.
        If Not String.IsNullOrEmpty(Me.Tag) Then sHelpTopic = Me.Tag
        mApp.ATVService.DisplayHtmlHelpLink(sHelpTopic)

    End Sub

    Public Sub mnuPrint_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuPrint.Click
        With Me.ACDrawings1
            .PrintPicture()
        End With
    End Sub

    Public Sub mnuSaveAs_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuSaveAs.Click
        Dim aACDrawingType As ATVACDrawings.ACDrawings.eDrawingType
        ' The extension, filter and file name are set again on every click, so the dialog always
        ' opens with PNG selected and no file name.
        CommonDialog1Save.DefaultExt = "png"
        CommonDialog1Save.Filter = "PNG Files (*.png)|*.png|DXF File (*.dxf)|*.dxf|Bitmap Files (*.bmp)|*.bmp|JPEG Files (*.jpg)|*.jpg|GIF Files (*.gif)|*.gif|TIFF Files (*.tif)|*.tif|Windows Media Photo Files (*.wdp)|*.wdp"
        CommonDialog1Save.FileName = ""
        ' ShowDialog returns a nullable Boolean, and only an explicit True, meaning the user
        ' confirmed a file, leads to a save.
        If CommonDialog1Save.ShowDialog() Then
            ' FilterIndex is 1-based and follows the order of the entries in the filter string;
            ' each position selects one drawing type for SavePictureAs.
            Select Case CommonDialog1Save.FilterIndex
                Case 1
                    aACDrawingType = ATVACDrawings.ACDrawings.eDrawingType.EMF
                Case 2
                    aACDrawingType = ATVACDrawings.ACDrawings.eDrawingType.ACDxf
                Case 3
                    aACDrawingType = ATVACDrawings.ACDrawings.eDrawingType.BMP
                Case 4
                    aACDrawingType = ATVACDrawings.ACDrawings.eDrawingType.JPEG
                Case 5
                    aACDrawingType = ATVACDrawings.ACDrawings.eDrawingType.GIF
                Case 6
                    aACDrawingType = ATVACDrawings.ACDrawings.eDrawingType.TIFF
                Case 7
                    aACDrawingType = ATVACDrawings.ACDrawings.eDrawingType.WMF
            End Select

            Try
                ' Any existing file at the chosen path is removed first; File.Delete does nothing
                ' when no file exists. A failure in deleting or saving is shown in a message box
                ' and ends the save.
                File.Delete(CommonDialog1Save.FileName)
                ACDrawings1.SavePictureAs(aACDrawingType, CommonDialog1Save.FileName)
            Catch eX As Exception
                MessageBox.Show(eX.Message)
            End Try
        End If

    End Sub

    Public Function GetBottom(ByRef nTop As Integer) As Integer
        ' When hMf tests as true, the result is nTop plus PreferredAspectRatio times 10757,
        ' rounded by CInt. For example, a ratio of 0.5 gives 5378, by banker's rounding of 5378.5,
        ' and with nTop 100 returns 5478; otherwise the result is -1.
        If ACDrawings1.hMf Then

            Dim lHeight As Integer = CInt(ACDrawings1.PreferredAspectRatio * 10757)
            Return nTop + lHeight
        End If
        Return -1
    End Function

    Public Sub mnuWalkways_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles _mnuWalkways_0.Click, _mnuWalkways_1.Click, _mnuWalkways_2.Click
        ' The clicked item's Tag, 0 to 2, identifies which walkway option changed.
        Dim Index As Short = CShort(DirectCast(eventSender, System.Windows.Controls.MenuItem).Tag)
        ' These menu items are not set as checkable, so WPF does not toggle them on click; the
        ' check is flipped here before it is read back.
        mnuWalkways(Index).IsChecked = Not mnuWalkways(Index).IsChecked
        ' Four slots are declared and three are used, indexed the same way as the menu Tags.
        Dim strScalarNames(3) As String

        With Me.ACDrawings1
            Select Case Index
                Case 0
                    .DrawHeaderWalkways = mnuWalkways(Index).IsChecked
                Case 1
                    .DrawWalkwaysBetweenBays = mnuWalkways(Index).IsChecked
                Case 2
                    .DrawWalkwaysUnderFans = mnuWalkways(Index).IsChecked
            End Select
            strScalarNames(0) = "WalkwayForHeader"
            strScalarNames(1) = "WalkwayForBay"
            strScalarNames(2) = "WalkwayForFan"

            If mnuWalkways(Index).IsChecked Then
                ' "1" stores the option as drawn and "2" as hidden, the values Refresh maps back
                ' to a checked or unchecked item. The data source is set to value 1 in both
                ' branches.
                mApp.Scalars(strScalarNames(Index)).SetValue("1", 0)

                mApp.Scalars(strScalarNames(Index)).Source = CType(1, ATVInterfacesVB.ATVDataSource)
            Else
                mApp.Scalars(strScalarNames(Index)).SetValue("2", 0)
                mApp.Scalars(strScalarNames(Index)).Source = CType(1, ATVInterfacesVB.ATVDataSource)
            End If
            ' CheckData runs before Refresh so the redraw reads the updated scalars; Refresh then
            ' sets the drawing flag and menu check again from those scalars.
            mApp.CheckData(False)
            Refresh()
        End With

    End Sub

    Public Sub mnuDrawExchanger_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles _mnuDrawExchanger.Click
        With Me.ACDrawings1
            ' Toggles exchanger-only mode and redraws at once. Refresh reads the same check later,
            ' so the mode persists.
            If Not _mnuDrawExchanger.IsChecked Then
                _mnuDrawExchanger.IsChecked = True
                .DisplayType = ATVACDrawings.ACDrawings.eACDisplayType.acType_ExchangerOnly
            Else
                _mnuDrawExchanger.IsChecked = False
                .DisplayType = ATVACDrawings.ACDrawings.eACDisplayType.acType_All
            End If
            .Display()
        End With

    End Sub

    Public Sub optVw_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles _optVw_0.Click, _optVw_1.Click, _optVw_2.Click, _optVw_3.Click
        ' The clicked item's Tag, 0 to 3, selects the view.
        Dim Index As Short = CShort(DirectCast(eventSender, System.Windows.Controls.MenuItem).Tag)
        With Me.ACDrawings1
            ' Picking a view clears exchanger-only mode so a later Refresh does not force it. The
            ' chosen view itself lasts only until Refresh sets a display type again.
            _mnuDrawExchanger.IsChecked = False
            Select Case Index
                Case 0
                    ' Each view maps to a fixed display type value: Unit 3, Front 1, Side 2 and
                    ' Plan 0.
                    .DisplayType = CType(3, ATVACDrawings.ACDrawings.eACDisplayType)
                Case 1
                    .DisplayType = CType(1, ATVACDrawings.ACDrawings.eACDisplayType)
                Case 2
                    .DisplayType = CType(2, ATVACDrawings.ACDrawings.eACDisplayType)
                Case 3
                    .DisplayType = CType(0, ATVACDrawings.ACDrawings.eACDisplayType)
            End Select
            .Display()

        End With
    End Sub

    Private Sub UserControl_InitProperties()
        ' Resets the name to empty, so Refresh draws nothing until a name is given.
        m_DrawingName = ""
    End Sub

    Private Sub UserControl_ReadProperties(ByRef PropBag As Object)
        ' Reads the name saved under "DrawingName", defaulting to empty.
        m_DrawingName = PropBag.ReadProperty("DrawingName", "")
    End Sub

    Private Sub AcolDrawings_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    Private Sub UserControl_WriteProperties(ByRef PropBag As Object)
        ' Saves the name under the same key and empty default that ReadProperties uses.
        PropBag.WriteProperty("DrawingName", m_DrawingName, "")
    End Sub

    Public Function CopyDrawingToClipboard() As Integer
        ' Returns whatever Copy returns, unlike the Copy menu handler, which discards it.
        Return ACDrawings1.Copy()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Detaches the handlers that the Handles clauses attached, so the drawing control and
        ' menus no longer call into this instance.
        RemoveHandler ACDrawings1.ExcelEnabled, AddressOf ACDrawings1_ExcelEnabled
        RemoveHandler ACDrawings1.MouseClick, AddressOf ACDrawings1_MouseClickEvent
        RemoveHandler mnuCopy.Click, AddressOf mnuCopy_Click
        RemoveHandler mnuHelp.Click, AddressOf mnuHelp_Click
        RemoveHandler mnuPrint.Click, AddressOf mnuPrint_Click
        RemoveHandler mnuSaveAs.Click, AddressOf mnuSaveAs_Click
        RemoveHandler _mnuWalkways_0.Click, AddressOf mnuWalkways_Click
        RemoveHandler _mnuWalkways_1.Click, AddressOf mnuWalkways_Click
        RemoveHandler _mnuWalkways_2.Click, AddressOf mnuWalkways_Click
        RemoveHandler _mnuDrawExchanger.Click, AddressOf mnuDrawExchanger_Click
        RemoveHandler _optVw_0.Click, AddressOf optVw_Click
        RemoveHandler _optVw_1.Click, AddressOf optVw_Click
        RemoveHandler _optVw_2.Click, AddressOf optVw_Click
        RemoveHandler _optVw_3.Click, AddressOf optVw_Click
        RemoveHandler Me.SizeChanged, AddressOf AcolDrawings_Resize
        RemoveHandler ACDrawings1.ShellZoomChanged, AddressOf AcolDrawing_ShellZoomChanged

        ' mApp may already be Nothing after UnloadControl, in which case there is nothing to
        ' detach.
        If mApp IsNot Nothing Then RemoveHandler mApp.RunStarted, AddressOf mApp_RunStarted
    End Sub

    Public Sub New()

        ' InitializeComponent runs first, then InitializeComponents builds the context menu and
        ' save dialog; the menus' Handles wiring takes effect as those fields are assigned.
        MyBase.New()
        ' This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        InitializeComponents()


    End Sub

    Private Sub AcolDrawing_ShellZoomChanged(ByVal eventSender As System.Object, ByVal eventArgs As BelneLia.EDR.Infrastructure.Events.ShellZoomChangedEventArgs) Handles ACDrawings1.ShellZoomChanged
        ' Re-raises the change with a new event args object that carries only the zoom value,
        ' keeping the original sender.
        RaiseEvent ShellZoomChanged(eventSender, New ShellZoomChangedEventArgs(eventArgs.ZoomToSet))
    End Sub

    Public Sub SetEnableScrollBar(ByVal Enable As Boolean)
        ' Passes the scroll bar setting on to the drawing's Diagram.
        Me.ACDrawings1.Diagram.EnableScrollBar(Enable)
    End Sub


    Public ReadOnly Property SupportsZoom() As Boolean Implements IShellZoomable.SupportsZoom
        Get
            ' Without a drawing control, zoom is reported as unsupported; otherwise the answer
            ' comes from the drawing control through its IShellZoomable interface.
            Return If(Me.ACDrawings1 Is Nothing, False, DirectCast(Me.ACDrawings1, IShellZoomable).SupportsZoom)

        End Get
    End Property

    Public Sub Zoom(ByVal oldValue As Double, ByVal newValue As Double) Implements IShellZoomable.Zoom
        ' With no drawing control the request is ignored; ZoomToFit below follows the same rule.
        If Me.ACDrawings1 Is Nothing Then Return
        DirectCast(Me.ACDrawings1, IShellZoomable).Zoom(oldValue, newValue)
    End Sub

    Public Sub ZoomToFit() Implements IShellZoomable.ZoomToFit
        If Me.ACDrawings1 Is Nothing Then Return
        DirectCast(Me.ACDrawings1, IShellZoomable).ZoomToFit()
    End Sub

    Public ReadOnly Property CurrentZoomFactor() As Double
        Get
            ' The zoom factor is read straight from the drawing control each time.
            Return Me.ACDrawings1.GetCurrentZoomFactor()
        End Get
    End Property

End Class
