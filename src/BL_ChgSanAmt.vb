Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage

''' <summary>
''' Carries only a screen schema string and a caption string, each behind a plain read-write
''' property with no validation.
''' </summary>
Public Class BL_ChgSanAmt
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores the value as given; nothing here checks it for Nothing or empty.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
End Class
