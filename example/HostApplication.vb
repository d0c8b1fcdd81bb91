' Stands in for the host application: it keeps input and result values by name in memory and
' hands them to AcolDrawings through IATVApp. A name not yet given reads as the application's own
' default: a scalar of 0, or an array whose every element is 0 or an empty string.

Public Class HostApplication
    Implements IATVApp

    Public Event RunStarted() Implements IATVApp.RunStarted

    Private ReadOnly m_Scalars As New Dictionary(Of String, IATVScalar)
    Private ReadOnly m_ResultScalars As New Dictionary(Of String, IATVScalar)
    Private ReadOnly m_Arrays As New Dictionary(Of String, IATVArray)
    Private ReadOnly m_ResultArrays As New Dictionary(Of String, IATVArray)
    Public ReadOnly Labels As New Dictionary(Of String, String)

    Public ReadOnly Property ATVService As IATVService = New HostService Implements IATVApp.ATVService
    Public Property HasResults As Boolean Implements IATVApp.HasResults
    Public Property UomSet As ATVUOM Implements IATVApp.UomSet
    Public Property EnableExcel As Boolean Implements IATVApp.EnableExcel

    Public ReadOnly Property Scalars(ByVal Name As String) As IATVScalar Implements IATVApp.Scalars
        Get
            Return Scalar(m_Scalars, Name)
        End Get
    End Property

    Public ReadOnly Property ResultScalars(ByVal Name As String) As IATVScalar Implements IATVApp.ResultScalars
        Get
            Return Scalar(m_ResultScalars, Name)
        End Get
    End Property

    Public Property Arrays(ByVal Name As String) As IATVArray Implements IATVApp.Arrays
        Get
            Return m_Arrays.GetValueOrDefault(Name, New HostArray)
        End Get
        Set(ByVal Value As IATVArray)
            m_Arrays(Name) = Value
        End Set
    End Property

    Public Property ResultArrays(ByVal Name As String) As IATVArray Implements IATVApp.ResultArrays
        Get
            Return m_ResultArrays.GetValueOrDefault(Name, New HostArray)
        End Get
        Set(ByVal Value As IATVArray)
            m_ResultArrays(Name) = Value
        End Set
    End Property

    ' A scalar is kept from its first read, so that a value set through it stays.
    Private Shared Function Scalar(ByVal Values As Dictionary(Of String, IATVScalar), ByVal Name As String) As IATVScalar
        If Not Values.ContainsKey(Name) Then Values(Name) = New HostScalar
        Return Values(Name)
    End Function

    ' The example has no input rules of its own to check.
    Public Sub CheckData(ByVal Verbose As Boolean) Implements IATVApp.CheckData
    End Sub

    Public Function GetLabel(ByVal Name As String) As String Implements IATVApp.GetLabel
        Return Labels.GetValueOrDefault(Name, "")
    End Function
End Class

Public Class HostScalar
    Implements IATVScalar

    Public Property ValuePureSI As Double Implements IATVScalar.ValuePureSI, IATVScalar.Value
    Public Property Source As ATVDataSource Implements IATVScalar.Source

    Public Sub SetValue(ByVal Text As String, ByVal Index As Integer) Implements IATVScalar.SetValue
        ValuePureSI = Val(Text)
    End Sub
End Class

Public Class HostArray
    Implements IATVArray

    Private ReadOnly m_Values() As String

    Public Sub New(ByVal ParamArray Values() As String)
        m_Values = Values
    End Sub

    ' Elements are numbered from 1.
    Public ReadOnly Property szValues(ByVal Index As Integer) As String Implements IATVArray.szValues
        Get
            If Index < 1 OrElse Index > m_Values.Length Then Return ""
            Return m_Values(Index - 1)
        End Get
    End Property

    Public ReadOnly Property ValuesPureSI(ByVal Index As Integer) As Double Implements IATVArray.ValuesPureSI
        Get
            Return Val(szValues(Index))
        End Get
    End Property

    Public Function GetSize() As Integer Implements IATVArray.GetSize
        Return m_Values.Length
    End Function
End Class

Public Class HostService
    Implements IATVService

    Public Property StartUpMode As ATVStartUpMode Implements IATVService.StartUpMode
    Public Property ActiveControl As Object Implements IATVService.ActiveControl

    Public Sub DisplayHtmlHelpLink(ByVal Topic As String) Implements IATVService.DisplayHtmlHelpLink
        MessageBox.Show(Topic, "Help")
    End Sub
End Class
