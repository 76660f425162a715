''' <summary>
''' Holds a document's validity record, with every field a string that defaults to empty. It covers
''' volume and document number, creation and keep years, sign type, two dates, a length and
''' algorithm name for each signing part, and a hash algorithm.
''' </summary>
Public Class DocValidity
    Public Volume As String = "" 'App_Volume
    Public DocNo As String = ""
    Public CreateYear As String = ""
    Public KeepYear As String = ""
    Public SignType As String = ""
    Public PdesDate As String = ""
    Public CheckDate As String = ""
    '20120629 '20120703 增加大長度
    Public EnveVer As String = ""
    Public EnvelomentLen As String = ""
    Public OrgSignLen As String = ""
    Public PerSignLen As String = ""
    Public TdesLen As String = ""
    Public EnvelomentAlg As String = ""
    Public OrgSignAlog As String = ""
    Public PerSignAlog As String = ""
    Public TdesAlog As String = ""
    Public HashAlog As String = ""
End Class
