' Stand-in for the host application's interface library (ATVInterfacesVB): the interfaces and
' enums that AcolDrawings calls, and no more. The host application hands in the implementation.

Public Enum ATVStartUpMode
    atvModify
End Enum

Public Enum ATVUOM
    atvUOMEnglish_In
    atvUOMEnglish_Ft
    atvUOMMetric
End Enum

Public Enum ATVDataSource
    atvUser = 1
End Enum

Public Interface IATVScalar
    ReadOnly Property ValuePureSI() As Double
    ReadOnly Property Value() As Double
    Sub SetValue(ByVal Text As String, ByVal Index As Integer)
    Property Source() As ATVDataSource
End Interface

Public Interface IATVArray
    ReadOnly Property ValuesPureSI(ByVal Index As Integer) As Double
    ReadOnly Property szValues(ByVal Index As Integer) As String
    Function GetSize() As Integer
End Interface

Public Interface IATVService
    ReadOnly Property StartUpMode() As ATVStartUpMode
    Property ActiveControl() As Object
    Sub DisplayHtmlHelpLink(ByVal Topic As String)
End Interface

Public Interface IATVApp
    Event RunStarted()
    ReadOnly Property ATVService() As IATVService
    ReadOnly Property Scalars(ByVal Name As String) As IATVScalar
    ReadOnly Property Arrays(ByVal Name As String) As IATVArray
    ReadOnly Property ResultScalars(ByVal Name As String) As IATVScalar
    ReadOnly Property ResultArrays(ByVal Name As String) As IATVArray
    ReadOnly Property HasResults() As Boolean
    ReadOnly Property UomSet() As ATVUOM
    ReadOnly Property EnableExcel() As Boolean
    Sub CheckData(ByVal Verbose As Boolean)
    Function GetLabel(ByVal Name As String) As String
End Interface
